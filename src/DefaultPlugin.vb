' Exposes one currency import plugin to the host: PluginTypes describes it and CreatePlugin builds
' it by name. The constructor fills the UIStrings table, and CreatePlugin sets the shared
' gSAFLanguage that later SStr lookups read. Under Option Compare Text the name match ignores
' case.
Option Compare Text
Imports Mellaria.SAF.SAFPluginNET

Public Class DefaultPlugin
    Implements SAFPluginNET.ISAFPluginNET
    Public Sub New()
        Mellaria.SAF.SAFCurrImpNET.UIStrings.LoadSAFStrings()
    End Sub
    Private Function CreatePlugin(Name As String, Optional Language As SAFTypeLib.SAFLanguageEnum = SAFTypeLib.SAFLanguageEnum.SAFLangCombo) As SAFPluginNET.ISAFImportExportNET Implements SAFPluginNET.ISAFPluginNET.CreatePlugin
        ' SAFLangC_Est is stored as SAFLangCombo; other values are stored unchanged.
        If Language = SAFTypeLib.SAFLanguageEnum.SAFLangC_Est Then
            UIStrings.gSAFLanguage = SAFTypeLib.SAFLanguageEnum.SAFLangCombo
        Else
            UIStrings.gSAFLanguage = Language
        End If
        ' Unknown names return Nothing.
        CreatePlugin = Nothing
        Select Case Name
            Case "CurrAutImp" : CreatePlugin = New CurrAutImp


        End Select
    End Function

    ''' <summary>
    ''' Each call builds a new set with one entry naming the class to create, the class it replaces
    ''' and its single supported SAF type.
    ''' </summary>
    Private Function PluginTypes() As HashSet(Of SAFPluginNET.IPluginTypeInfoNET) Implements ISAFPluginNET.PluginTypes
        PluginTypes = New HashSet(Of IPluginTypeInfoNET)
        Dim ptypeinfo As IPluginTypeInfoNET = New PluginTypeInfoNET

        With ptypeinfo
            .ClassName = "SAFCurrImpNET.CurrAutImp"
            .ClassToReplace = "SAFTelebank.CurrAutImp"
            .PluginType = SAFTypeLib.SAFPluginTypeEnum.SAFTAutImport
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("GRCurrency")
            .Description = New Dictionary(Of SAFTypeLib.SAFLanguageEnum, String)
            .Description.Add(SAFTypeLib.SAFLanguageEnum.SAFLangCombo, "ECB currency import")
            .Description.Add(SAFTypeLib.SAFLanguageEnum.SAFLangEst, "Euroopa keskpanga kursside import")
            .Description.Add(SAFTypeLib.SAFLanguageEnum.SAFLangEng, "ECB currency import")
        End With
        PluginTypes.Add(ptypeinfo)
    End Function

End Class
