Option Compare Text
Imports SAFTypeLib
''' <summary>
'''Used to automatically download e.c.b currencies.
'''Based on code from the old gdi component "CurrAutImp"
''' </summary>
''' <remarks></remarks>
Public Class CurrAutImp
    Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET

    Private mCallback As ISAFCallback
    Private mProperties As ISAFParams

    Private mSAFConnect As ISAFConnect
    Private mCurOB As ISAFObject


    Private mUpdateControlRate As String
    Private mNotImported As String

    Const ECBLink As String = "https://www.ecb.europa.eu/stats/eurofxref/eurofxref-daily.xml"
    Const ECB90Link As String = "https://www.ecb.europa.eu/stats/eurofxref/eurofxref-hist-90d.xml"
    Const ECBAllLink As String = "https://www.ecb.europa.eu/stats/eurofxref/eurofxref-hist.xml"
    Const ECBRoot As String = "https://www.ecb.europa.eu"

    Private domOB As System.Xml.XmlDocument
    Private mNode As System.Xml.XmlNode
    Private tNode As System.Xml.XmlNode
    Private mPrevNode As System.Xml.XmlNode

    Private g_BaseCurrencyID As Integer
    Private g_RevRatePresent As Boolean
    Private g_BaseCurrency As String
    Private g_useReverseRate As Boolean

    Private WriteOnly Property Callback As ISAFCallback Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.Callback
        Set(value As ISAFCallback)
            mCallback = value
        End Set
    End Property

    Private ReadOnly Property ImportFileMask As String Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.ImportFileMask
        Get
            Return ""
        End Get
    End Property

    Private Property Properties() As ISAFParams Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.Properties
        Get
            Return mProperties
        End Get
        Set(value As ISAFParams)
            mProperties = value
        End Set
    End Property

    Private Sub Class_Initialize_Renamed()
        mProperties = SAF.VB6Helper.VB6Helper.CreateParams6()
        ' ImportData never reads FileName. The rates come only from the download.
        ServFunctions.SAFServFunctions.set_ParamsValue(mProperties, New String() {"NoFileDialog"}, True)
    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        mProperties = Nothing
    End Sub

    Private Function ImportData(SAFConnect As ISAFConnect, FileName As String) As Object Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.ImportData
        Dim ImportMissingCurrRate As Boolean
        Dim errMsg As String
        Dim wMsg As String
        Dim IsReadOnly As Boolean
        Dim globalOverwrite As Boolean

        '
        Dim lastErr As String
        Dim XmlLink As String

        Dim EndDate As Date
        Dim BeginDate As Date
        Dim CurrDate As Date

        Dim tCode As String

        ' The list of rates not imported is this run's alone.
        mNotImported = ""
        wMsg = UIStrings.SStr(UIStrings.safStrings.str_ImpMessages)
        'Must Disable gdiWrapper
        If Not mCallback Is Nothing Then
            mCallback.Notify(124, enuSAFNotifies.SAFNumber, vbNullString, 12)
            mCallback.Notify(124, enuSAFNotifies.SAFAdd, vbNullString)
        End If
        mSAFConnect = SAFConnect
        If mSAFConnect Is Nothing Then
            ImportData = Nothing
            Exit Function
        End If
        'get user option on Import missing rate
        ImportMissingCurrRate = mSAFConnect.GetUserOption(mSAFConnect.UserID, "Import", "GRCurrency.ImportMissingRates", False)
        errMsg = UIStrings.SStr(UIStrings.safStrings.str_ErrInitCurrency)
        If InitCurrency(SAFConnect) = False Then
            GoTo OnFailure
        Else
            errMsg = ""
        End If
        'Msg box should ask to enter the period of time for which rates should be imported
        'set initial value to today
        BeginDate = Today
        EndDate = BeginDate
        If Not mCallback Is Nothing Then
            Dim mParams As ISAFParams
            'Open to request a date
            Do
                mParams = SAFConnect.Parent.newISAFParams()
                ServFunctions.SAFServFunctions.set_ParamsValue(mParams, New String() {"BeginDate"}, BeginDate)
                ServFunctions.SAFServFunctions.set_ParamsValue(mParams, New String() {"BeginDate", "DateFormat"}, True)
                ServFunctions.SAFServFunctions.set_ParamsValue(mParams, New String() {"EndDate"}, EndDate)
                ServFunctions.SAFServFunctions.set_ParamsValue(mParams, New String() {"EndDate", "DateFormat"}, True)
                If mCallback.InputBox(1, mParams, SAFMsgBoxStyle.OKCancel) = False Then GoTo ExitObject
                'a period that ends before it begins would make the system go back in time.
                BeginDate = ServFunctions.SAFServFunctions.get_ParamsValue(mParams, New String() {"BeginDate"})
                EndDate = ServFunctions.SAFServFunctions.get_ParamsValue(mParams, New String() {"EndDate"})
                mParams = Nothing
                ' The dialog repeats until the period is in order or the user cancels.
                If BeginDate <= EndDate Then
                    Exit Do
                Else
                    'Display message entered period is incorrect
                    Call mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_ErrDates), 48)
                End If
            Loop
            ' Both dates are clamped to today. Without a callback they both stay today.
            If BeginDate > Today Then
                BeginDate = Today
            End If
            If EndDate > Today Then
                EndDate = Today
            End If
        End If

        Dim unknownCurrencies As HashSet(Of String)
        unknownCurrencies = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)


        ' Periods starting more than 90 days back need the full history file. Shorter ones use the
        ' 90-day file.
        If (Today.Subtract(BeginDate).Days > 90) Then
            XmlLink = ECBAllLink
            'Add cheking if we want to Import all (up to 1999) or only last 90 days
            If Not (mCallback Is Nothing) Then
                If mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_AskForLargeFile), 36) = MsgBoxResult.No Then
                    GoTo ExitObject
                End If
            End If
        Else
            XmlLink = ECB90Link
        End If

        domOB = New System.Xml.XmlDocument
        ' With no resolver, external DTDs or entities referenced by the downloaded file are not
        ' fetched.
        domOB.XmlResolver = Nothing
        ''Test Whether to Show Progress Bar
        If XmlLink = ECBAllLink Then
            If Not mCallback Is Nothing Then
                ' The progress range is an estimate of years since 1999 times 365. In 2024 that is
                ' 25 * 365 = 9125.
                mCallback.Notify(1, enuSAFNotifies.SAFNumber, , (Year(Today) - 1999) * 365)
            End If
        End If

        ' The setting ECB_ADDRESS, where set, stands for the ECB's root in the link.
        If Environ("ECB_ADDRESS") <> "" Then XmlLink = Replace(XmlLink, ECBRoot, Environ("ECB_ADDRESS"))
        Dim wc As New SAFWebClient

        ''Create Temp Path.
        Dim tmpXmlPath As String
        tmpXmlPath = System.IO.Path.GetTempFileName
        ' Only the name is used, with .xml added, so the empty file it creates goes.
        System.IO.File.Delete(tmpXmlPath)
        tmpXmlPath = tmpXmlPath + ".xml"


        wc.DownloadFileAsync(New Uri(XmlLink), tmpXmlPath)

        ' The download is polled until it completes. Notify returning False ends the import.
        While wc.DownloadCompleted = False
            If Not mCallback Is Nothing Then
                If mCallback.Notify(1, enuSAFNotifies.SAFAdd, UIStrings.SStr(UIStrings.safStrings.str_Loading), 1) = False Then
                    GoTo ExitObject
                End If
            End If
        End While

        'Exit function after user clicks cancel.
        If wc.Cancelled = True Then
            GoTo ExitObject
        End If

        If wc.LastError <> "" Then
            'An error occured, message and exit. A failed download leaves its file behind.
            System.IO.File.Delete(tmpXmlPath)
            If Not mCallback Is Nothing Then
                mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_ErrOpenUrl) + vbCrLf + XmlLink + vbCrLf + wc.LastError, 48)
            End If
            GoTo ExitObject
        End If
        Dim mNsMgr As Xml.XmlNamespaceManager
        Try
            domOB.Load(tmpXmlPath)
            'Set Namespace
            mNsMgr = New Xml.XmlNamespaceManager(domOB.NameTable)
            ' The prefix is only a local alias. The Cube elements live in this namespace, so
            ' unprefixed XPath names would not match them.
            mNsMgr.AddNamespace("gesmes", "http://www.ecb.int/vocabulary/2002-08-01/eurofxref")
        Catch ex As System.Xml.XmlException
            'An error occured, message and exit
            If Not mCallback Is Nothing Then
                mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_ErrOpenUrl) + vbCrLf + XmlLink + vbCrLf + ex.Message, 48)
            End If
            GoTo ExitObject
        Finally
            ' The downloaded file is deleted whether or not parsing succeeded, including on the
            ' jump to ExitObject.
            System.IO.File.Delete(tmpXmlPath)
        End Try


        '----------------------------------------------------------------------------
        'SET MAIN NODE'S SUBCOLLECTION TO ALL CURR ENTRIES FROM THE IMPORT FILE AND
        'IMPORT ALL RECORDS FROM THE SUBCOLLECTION
        '

        'get the currencies subcollection from the import file
        Try
            mNode = domOB.DocumentElement.SelectSingleNode("//gesmes:Cube", mNsMgr)

            If mNode Is Nothing Then
                If Not mCallback Is Nothing Then mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_ErrImport), 48)
                GoTo ExitObject
            End If

            g_useReverseRate = True
            lastErr = ""
            errMsg = UIStrings.SStr(UIStrings.safStrings.str_ErrImport)
            '
            'open the currency object and initialize the subcollection
            mCurOB = mSAFConnect.Parent.InitObject("GRCurrency", "Code", "", "", SAFTypeLib.SAFRecordSetType.SAFServerRecordSet)
            If mCurOB Is Nothing Then GoTo OnFailure


            ' Starting five days before BeginDate lets the loop pick up the latest published rates
            ' before the period. Days before BeginDate only fill mPrevNode, so a period that opens
            ' on a Monday or after a holiday still has a previous rate to reuse. For example,
            ' BeginDate Monday starts the loop on the Wednesday before.
            CurrDate = BeginDate.AddDays(-5)

            Dim daysCount As Integer
            ' The count runs to today, not to EndDate. A BeginDate ten days back gives 15.
            daysCount = (Date.Today.Subtract(CurrDate).Days)

            If mCallback Is Nothing = False Then
                mCallback.Notify(1, SAFTypeLib.enuSAFNotifies.SAFAdd, "", 0)
                mCallback.Notify(124, SAFTypeLib.enuSAFNotifies.SAFNumber, "", daysCount)
            End If

            Do While CurrDate <= EndDate
                'get a hold of the node corresponding to the currency
                tNode = mNode.SelectSingleNode("//gesmes:Cube[@time='" + SAF.VB6Helper.VB6Helper.Vb6Format(CurrDate, "YYYY-MM-DD") + "']", mNsMgr)

                If tNode Is Nothing Then
                    ' With no published node, a day is skipped when no earlier rates exist, when
                    ' the missing-rate option is off, or when it is today and not a holiday. Only
                    ' then does the previous day's node stand in for it.
                    If mPrevNode Is Nothing OrElse (CurrDate = Today AndAlso IsHoliday(CurrDate) = False) OrElse ImportMissingCurrRate = False Then GoTo NextIteration
                    tNode = mPrevNode
                Else
                    ' A deep copy is kept, so the currency child nodes remain available for every
                    ' following unpublished day.
                    mPrevNode = tNode.CloneNode(True)
                End If

                'the days before the requested period only provide the previous rates
                If CurrDate >= BeginDate Then

                    For Each currNode As System.Xml.XmlNode In tNode.ChildNodes

                        tCode = currNode.Attributes.GetNamedItem("currency").Value

                        ' Codes not found in GRCurrency are remembered in this case-insensitive
                        ' set, so Find is not repeated for them on every day.
                        If unknownCurrencies.Contains(tCode) = False Then
                            ' Single quotes are doubled so the code can sit inside the quoted
                            ' filter.
                            If mCurOB.Find("Code = '" + Replace(tCode, "'", "''") + "'", SAFFindDirectionEnum.SAFFindFirst) = False Then
                                If (unknownCurrencies.Contains(tCode) = False) Then
                                    'Add Currency to hashSet
                                    unknownCurrencies.Add(tCode)
                                End If
                                Continue For
                            End If
                            Dim ecbRate As String
                            Dim currRate As Double
                            Dim RConversionrate As Double

                            ecbRate = currNode.Attributes.GetNamedItem("rate").Value

                            'In case the server decimal and thousand separators are reversed
                            ecbRate = Replace(ecbRate, ",", Right(SAF.VB6Helper.VB6Helper.Vb6Format("0", "0."), 1))
                            ecbRate = Replace(ecbRate, ".", Right(SAF.VB6Helper.VB6Helper.Vb6Format("0", "0."), 1))
                            currRate = CDbl(ecbRate)

                            'Based on the base currency, set the value of the NEWRATE variable
                            If g_BaseCurrency = "EUR" Then
                                RConversionrate = currRate
                                currRate = ServFunctions.SAFServFunctions.Round((1 / (currRate)), 10)

                            Else 'other base currencies
                                ' For any other base currency, its own rate on that day divided by
                                ' the rate becomes the stored rate, and its inverse becomes the
                                ' reverse rate. Both are rounded to 10 decimals.
                                ecbRate = tNode.SelectSingleNode("gesmes:Cube[@currency='" + g_BaseCurrency + "']", mNsMgr).Attributes.GetNamedItem("rate").Value
                                ecbRate = Replace(ecbRate, ",", Right(SAF.VB6Helper.VB6Helper.Vb6Format("0", "0."), 1))
                                ecbRate = Replace(ecbRate, ".", Right(SAF.VB6Helper.VB6Helper.Vb6Format("0", "0."), 1))
                                currRate = ServFunctions.SAFServFunctions.Round((CDbl(ecbRate) / (currRate)), 10)
                                RConversionrate = ServFunctions.SAFServFunctions.Round((1 / (currRate)), 10)
                            End If


                            'now do the actual updating
                            If CDbl(mCurOB.Field("FixedRate")) <> 0 Then
                                'Update FixedRate If needed
                                If mUpdateControlRate = "" Then
                                    mUpdateControlRate = "N"
                                    If Not mCallback Is Nothing Then
                                        If (mCallback.MsgBox(124, UIStrings.SStr(UIStrings.safStrings.str_ReplaceRate), 36) = MsgBoxResult.Yes) Then
                                            mUpdateControlRate = "Y"
                                        End If
                                    End If
                                End If

                                If (mUpdateControlRate = "Y") Then

                                    mCurOB.let_Field("FixedRate", currRate)
                                    If g_RevRatePresent Then
                                        mCurOB.let_Field("RFixedRate", RConversionrate)
                                    End If
                                    mCurOB.Update()
                                End If
                            End If

                            ' A nonzero DivThreshold stores the rate as a dated row in GRCurValue.
                            ' Otherwise the new rate is only compared with FixedRate.
                            If CDbl(mCurOB.Field("DivThreshold")) <> 0 Then
                                '
                                Dim adjTable As ISAFObject
                                adjTable = mCurOB.Field("GRCurValue")

                                Dim bOK As Boolean
                                With adjTable
                                    'open or find the adjustment record corresponding to the current expdate
                                    If .Find("ChangeDate = " + ServFunctions.SAFServFunctions.SQLDate(CurrDate, False, False), SAFFindDirectionEnum.SAFFindFirst) = False Then
                                        .AddNew()
                                        .Field("ChangeDate") = CurrDate
                                        bOK = True
                                    Else
                                        bOK = False

                                        'before modifying an adjustment record, ask the user wether or not its values should be overwritten
                                        If globalOverwrite = False Then
                                            If Not mCallback Is Nothing AndAlso mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_AskForOverwrite), 36) = MsgBoxResult.Yes Then IsReadOnly = True
                                            globalOverwrite = True
                                        End If
                                    End If

                                    If (bOK = True) OrElse (IsReadOnly = True) Then
                                        'save the value and update the record

                                        .Field("ConversionRate") = currRate
                                        If g_RevRatePresent Then
                                            .Field("RConversionRate") = RConversionrate
                                        End If
                                        .Update()
                                    End If
                                End With

                                'disconnect pointers
                                adjTable = Nothing
                            Else
                                ' Without dated rows, a rate that differs from FixedRate and was
                                ' not written is listed as "code - new rate (label - FixedRate)".
                                If mUpdateControlRate <> "Y" And currRate <> CDbl(mCurOB.Field("FixedRate")) Then
                                    mNotImported = mNotImported + If(mNotImported = "", "", vbCrLf) + tCode + " - " + CStr(currRate) + " (" + UIStrings.SStr(UIStrings.safStrings.str_SAFRate) + " - " + CStr(mCurOB.Field("FixedRate")) + ")"
                                End If
                            End If
                        End If
                    Next
                End If

NextIteration:
                If Not mCallback Is Nothing Then
                    If Not mCallback.Notify(1, enuSAFNotifies.SAFIncrement, UIStrings.SStr(UIStrings.safStrings.str_Importing)) Then
                        GoTo ExitObject
                    End If
                End If

                CurrDate = CurrDate.AddDays(1)
            Loop

            If mNotImported <> "" Then
                mNotImported = UIStrings.SStr(UIStrings.safStrings.str_ErrCurrNotImported) + vbCrLf + mNotImported
                If Not mCallback Is Nothing Then
                    mCallback.Notify(124, enuSAFNotifies.SAFTitle, " ")
                    mCallback.Notify(124, enuSAFNotifies.SAFHideGroups)
                    ' When run from a script, the list of rates that were not imported is returned
                    ' as the error text through OnFailure instead of a dialog.
                    If mProperties.Exists("FromScript") Then
                        If ServFunctions.SAFServFunctions.get_ParamsValue(mProperties, New String() {"FromScript"}) Then
                            errMsg = mNotImported
                            GoTo OnFailure
                        End If
                    End If
                    Dim messg As Mellaria.SAF.SAFCompNET.frmImpMessagesBase
                    messg = New Mellaria.SAF.SAFCompNET.frmImpMessagesBase()
                    'Set the Message to be displayed
                    messg.Messages = mNotImported
                    'show the form
                    messg.ShowDialog()
                    'now dispose off the message box
                    messg.Dispose()
                    messg = Nothing
                End If
            ElseIf Not mCallback Is Nothing Then
                mCallback.MsgBox(1, UIStrings.SStr(UIStrings.safStrings.str_CurrenciesImported), 64)
            End If

            errMsg = ""
        Catch ex As Exception
            errMsg = ex.Message
        End Try

' This is also reached after a successful run with errMsg empty, in which case nothing is shown.
OnFailure:
        If errMsg <> "" Then
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.SAFTitle, " ")
                mCallback.MsgBox(124, errMsg + vbCrLf + Err.Description, 48)
            End If
        End If

ExitObject:
        mCurOB = Nothing
        ' Clearing Err keeps error state left by the On Error Resume Next routines from outlasting
        ' this call.
        Err.Clear()
        Return Nothing
    End Function

    Private Function IsHoliday(ByVal DateValue As Date) As Boolean
        ' On any error the function returns the default True, which blocks reusing the previous
        ' rate for that day.
        On Error GoTo EndFunc
        Dim EasterDate As Date
        Dim CalendarYear As Integer

        'set the default value to true to limit the possibility of users forcing
        'rates to be imported on days when no rate was published at the ecb.
        '
        IsHoliday = True
        ' The zero date is treated as today.
        If DateValue = #12/30/1899# Then DateValue = Today
        CalendarYear = DateValue.Year
        EasterDate = EasterSunday(CalendarYear)

        ' With Monday as the first day, 6 is Saturday and 7 is Sunday.
        If Weekday(DateValue, FirstDayOfWeek.Monday) = 7 OrElse Weekday(DateValue, FirstDayOfWeek.Monday) = 6 Then
            'these cases are accounted for in the parent function
            IsHoliday = True
        Else
            ' Matching cases have empty bodies, so they keep the default True. Only Case Else
            ' clears it.
            Select Case DateValue
                Case DateSerial(CalendarYear, 1, 1) 'New Year's Day
                Case EasterDate.AddDays(-2) 'Good Friday
                Case EasterDate.AddDays(-1) 'Holy Saturday
                Case EasterDate 'Easter Sunday
                Case EasterDate.AddDays(1) 'Easter Monday
                Case DateSerial(CalendarYear, 5, 1) 'Labour Day
                Case DateSerial(CalendarYear, 12, 25) 'Christmas Day
                Case DateSerial(CalendarYear, 12, 26) 'Boxing Day
                Case Else : IsHoliday = False
            End Select
        End If
EndFunc:
    End Function


    ''' <summary>
    ''' Gauss's method returns a day counted from March 1. Values above 31 fall in April. The two
    ''' exceptions give April 19 (50) and April 18 (49). For 2024: M=20, A=2, B=0, C=2, GaussM=24,
    ''' GaussN=5, D=2, E=4, day 28, so March 31.
    ''' </summary>
    Private Function EasterSunday(ByRef CalendarYear As Integer) As Date
        On Error Resume Next
        Dim M, N, A, B, C, D, E, GaussM, GaussN, DayOfTheMonth As Integer

        'following is Gauss's algorithm for calculating easter sunday
        '
        M = CalendarYear \ 100
        N = CalendarYear Mod 100
        A = CalendarYear Mod 19
        B = CalendarYear Mod 4
        C = CalendarYear Mod 7
        GaussM = ((15 + M - (M \ 3) - (M \ 4)) Mod 30)
        GaussN = ((M - (M \ 4) + 4) Mod 7)
        D = ((19 * A) + GaussM) Mod 30
        E = ((2 * B) + (4 * C) + (6 * D) + GaussN) Mod 7
        DayOfTheMonth = 22 + D + E

        If D = 29 And E = 6 Then DayOfTheMonth = 50
        If D = 28 And E = 6 And A > 10 Then DayOfTheMonth = 49

        If DayOfTheMonth <= 31 Then
            ' 100 * M + N rebuilds CalendarYear.
            EasterSunday = DateSerial(100 * M + N, 3, DayOfTheMonth)
        Else
            EasterSunday = DateSerial(100 * M + N, 4, DayOfTheMonth - 31)
        End If
    End Function
    Public Function ExportData(SAFObject As ISAFObject, Selection As Object, FileName As String) As Object Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.ExportData
        ExportData = Nothing
    End Function

    Public Property IsNETPlugin As Boolean Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.IsNETPlugin

    Public Property Mode As String

    Public Function SetOptions(SAFObject As ISAFObject, Selection As Object) As Boolean Implements Mellaria.SAF.SAFPluginNET.ISAFImportExportNET.SetOptions
        Return Nothing
    End Function

    Public Function InitCurrency(ByRef SAFConnect As ISAFConnect) As Boolean
        'after a successful instanciation, BaseCurrencyID will be
        'greater than zero.

        On Error Resume Next
        Dim params As ISAFParams
        Dim tmp As String
        Dim rsBase As ISAFObject

        ' The base currency is looked up once per instance. A non-numeric option leaves the ID at
        ' zero, so the function returns False and the import stops.
        If g_BaseCurrencyID = 0 Then
            tmp = SAFConnect.GetOption(0, "GRCurrency", "BaseCurrency")

            If IsNumeric(tmp) Then
                g_BaseCurrencyID = CInt(tmp)
            Else
                g_BaseCurrencyID = 0
            End If

            rsBase = SAFConnect.Parent.InitObject("GRCurrency", "", "ID=" + CStr(g_BaseCurrencyID), "", SAFTypeLib.SAFRecordSetType.SAFRSSelection)

            If Not rsBase.EOF Then
                g_BaseCurrency = rsBase.Field("Code")
            End If

            params = SAFConnect.Parent.newISAFParams()
            ServFunctions.SAFServFunctions.set_ParamsValue(params, New String() {"TableName"}, "GRCurrency")
            ServFunctions.SAFServFunctions.set_ParamsValue(params, New String() {"fieldName"}, "RFixedRate")
            ' The RFixedRate field's existence decides whether reverse rates are written, both to
            ' FixedRate and to dated rows.
            If SAFConnect.Execute("FieldExists", params) Then
                g_RevRatePresent = True
            End If
        End If

        If g_BaseCurrencyID <> 0 Then InitCurrency = True
    End Function
End Class
