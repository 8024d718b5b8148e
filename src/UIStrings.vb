''' <summary>
''' Keeps the plugin's user-interface messages as a table of message IDs by language, filled by
''' LoadSAFStrings and read by SStr. LoadSAFStrings must run before any SStr call. SStr picks the
''' column for gSAFLanguage and falls back to English when that entry is empty or the language is
''' out of range. It then fills %s placeholders from its arguments.
''' </summary>
Friend Module UIStrings

''' <summary>
''' CreatePlugin sets this and SStr reads it at each call.
''' </summary>
Public gSAFLanguage As SAFTypeLib.SAFLanguageEnum

''' <summary>
''' Values are row indices into strArray; str_First and str_Last only bound the valid range.
''' </summary>
Public Enum safStrings
    str_First = 0

    str_ImpMessages
    str_ReplaceRate
    str_ErrDates
    str_ErrOpenUrl
    str_ErrImport
    str_AskForOverwrite
    str_AskForLargeFile
    str_CurrenciesImported
    str_Loading
    str_Importing
    str_ErrCurrNotImported
    str_ErrInitCurrency
    str_SAFRate
    str_Last
End Enum

''' <summary>
''' Rows are safStrings values and columns the numeric values of SAFLanguageEnum, so any language
''' column used must lie within 0 to 5.
''' </summary>
Dim strArray(,) As String
Public Sub LoadSAFStrings()
    ReDim strArray(safStrings.str_Last, 5)

    'Imported Currencies
    Map_Str(safStrings.str_ImpMessages, "Import messages", "Impordi tulemused")
    Map_Str(safStrings.str_ReplaceRate, "Do You want to replace fixed rates?", "Kas asendada kontrollkursid?")
    Map_Str(safStrings.str_ErrCurrNotImported, "These rates were not imported, because their allowed fluctuation is 0:", "Järgmised kursid jäid importimata, sest nende hälve ei ole lubatud:")
    Map_Str(safStrings.str_ErrDates, "Invalid dates", "Kuupäevade vahemik on vale")
    Map_Str(safStrings.str_ErrOpenUrl, "Failed to open URL", "Viga aadressi avamisel")

    Map_Str(safStrings.str_AskForOverwrite, "Overwrite existing rates?", "Kas kirjutada üle olemasolevad kursid?")
    Map_Str(safStrings.str_ErrImport, "Failed to import", "Viga andmete impordil")

    Map_Str(safStrings.str_AskForLargeFile, "Import of currency rates older than 90 days can take more time than usual. Continue?", "Valuutakursside arhiivi import, mis on vanem kui 90 päeva võib võtta kaua aega. Kas jätkata?")
    Map_Str(safStrings.str_CurrenciesImported, "Currency rates imported", "Valuutakursid imporditud")
    Map_Str(safStrings.str_Loading, "Loading...", "Laetakse andmed...")
    Map_Str(safStrings.str_Importing, "Importing rates...", "Imporditakse andmeid...")
    Map_Str(safStrings.str_ErrInitCurrency, "Error initializing currency rates import!", "Viga valuutakursside impordi initsialiseerimisel!")
    Map_Str(safStrings.str_SAFRate, "SAF rate", "SAFis")

End Sub

'BASIC-itavare juurde jäävad ainult need funktisoonid, mis tegelikult genereerivad stringi
Public Function SStr(ByVal sID As safStrings, ParamArray Params() As Object) As String
    Dim pa() As String, i As Integer, j As Integer
    SStr = ""

    If sID > safStrings.str_First AndAlso sID < safStrings.str_Last Then
        If gSAFLanguage >= SAFTypeLib.SAFLanguageEnum.SAFLangEng And gSAFLanguage <= SAFTypeLib.SAFLanguageEnum.SAFLangRus Then SStr = strArray(sID, gSAFLanguage)
        If Len(SStr) = 0 Then SStr = strArray(sID, SAFTypeLib.SAFLanguageEnum.SAFLangEng)

        ' Text is split at each %s, ignoring case, and the pieces are interleaved with the
        ' arguments. "A %s B %s" with the one argument "x" gives pieces "A ", " B ", "" and the
        ' result "A x B ". Surplus arguments are appended at the end, and with no arguments the %s
        ' marks stay.
        If UBound(Params) >= 0 Then
            pa = Split(SStr, "%s", -1, vbTextCompare)
            SStr = ""
            j = UBound(Params)
            If UBound(pa) > j Then j = UBound(pa)
            For i = 0 To j
                If i <= UBound(pa) Then SStr = SStr & pa(i)
                If i <= UBound(Params) Then SStr = SStr & Convert.ToString(Params(i))
            Next
        End If

    Else
        SStr = ""
    End If

End Function

Private Sub Map_Str(ByRef sID As safStrings, ByRef s_Eng As String, ByRef s_Est As String, Optional ByRef s_Rus As String = "")
    strArray(sID, SAFTypeLib.SAFLanguageEnum.SAFLangEng) = s_Eng 'Inglise
    ' Empty Estonian or Russian text falls back to English; LoadSAFStrings never passes Russian,
    ' so that column always repeats English.
    strArray(sID, SAFTypeLib.SAFLanguageEnum.SAFLangEst) = If(Len(s_Est) > 0, s_Est, s_Eng) 'Eesti
    strArray(sID, SAFTypeLib.SAFLanguageEnum.SAFLangRus) = If(Len(s_Rus) > 0, s_Rus, s_Eng) 'Vene

End Sub

End Module
