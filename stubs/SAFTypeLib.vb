' Stand-in for the host program's type library SAFTypeLib: the interfaces and enums that the
' plug-in calls, and the host's parameter list behind ISAFParams.
Namespace SAFTypeLib

    Public Enum SAFLanguageEnum
        SAFLangCombo = 0
        SAFLangEng = 1
        SAFLangEst = 2
        SAFLangRus = 3
        SAFLangC_Est = 6
    End Enum

    Public Enum SAFPluginTypeEnum
        SAFTAutImport = 1
    End Enum

    Public Enum enuSAFNotifies
        SAFNumber
        SAFAdd
        SAFIncrement
        SAFTitle
        SAFHideGroups
    End Enum

    Public Enum SAFMsgBoxStyle
        OKCancel = 1
        YesNo = 4
    End Enum

    Public Enum SAFRecordSetType
        SAFServerRecordSet
        SAFRSSelection
    End Enum

    Public Enum SAFFindDirectionEnum
        SAFFindFirst
    End Enum

    Public Interface ISAFCallback
        Function Notify(ID As Integer, Action As enuSAFNotifies, Optional Text As String = "", Optional Value As Integer = 0) As Boolean
        Function MsgBox(ID As Integer, Prompt As String, Buttons As SAFMsgBoxStyle) As MsgBoxResult
        Function InputBox(ID As Integer, Params As ISAFParams, Buttons As SAFMsgBoxStyle) As Boolean
    End Interface

    ''' <summary>
    ''' A named parameter with a value and parameters of its own under it.
    ''' </summary>
    Public Interface ISAFParams
        Function Exists(Name As String) As Boolean
        Property Value As Object
        ''' <summary>The parameter under this one, added when missing.</summary>
        ReadOnly Property Item(Name As String) As ISAFParams
        ReadOnly Property Names As IEnumerable(Of String)
    End Interface

    Public Interface ISAFConnect
        ReadOnly Property UserID As Integer
        ReadOnly Property Parent As ISAFApplication
        Function GetUserOption(UserID As Integer, Section As String, Name As String, DefaultValue As Object) As Object
        Function GetOption(ID As Integer, Section As String, Name As String) As Object
        Function Execute(Command As String, Params As ISAFParams) As Object
    End Interface

    Public Interface ISAFApplication
        Function newISAFParams() As ISAFParams
        Function InitObject(ObjectName As String, OrderBy As String, Filter As String, FieldList As String, RecordSetType As SAFRecordSetType) As ISAFObject
    End Interface

    ''' <summary>
    ''' A table positioned on one row at a time.
    ''' </summary>
    Public Interface ISAFObject
        Function Find(Criteria As String, Direction As SAFFindDirectionEnum) As Boolean
        Property Field(Name As String) As Object
        Sub let_Field(Name As String, Value As Object)
        Sub AddNew()
        Sub Update()
        ReadOnly Property EOF As Boolean
    End Interface

    Public Class SAFParams
        Implements ISAFParams

        Private ReadOnly mItems As New Dictionary(Of String, ISAFParams)(StringComparer.OrdinalIgnoreCase)

        Public Property Value As Object Implements ISAFParams.Value

        Public Function Exists(Name As String) As Boolean Implements ISAFParams.Exists
            Return mItems.ContainsKey(Name)
        End Function

        Public ReadOnly Property Item(Name As String) As ISAFParams Implements ISAFParams.Item
            Get
                If Not mItems.ContainsKey(Name) Then mItems.Add(Name, New SAFParams)
                Return mItems(Name)
            End Get
        End Property

        Public ReadOnly Property Names As IEnumerable(Of String) Implements ISAFParams.Names
            Get
                Return mItems.Keys
            End Get
        End Property
    End Class

End Namespace
