<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The host's part in the tests: its data, the ECB's files in a folder that ECB_ADDRESS points
''' at, and an import run as the host runs it.
''' </summary>
Module TestHost
    ReadOnly EcbFolder As String = Directory.CreateTempSubdirectory().FullName
    Public ReadOnly EcbFiles As String = Path.Combine(EcbFolder, "stats", "eurofxref")

    Function LoadHost(ParamArray lines() As String) As SAFHost
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllLines(file, lines)
        Return SAFHost.Load(file)
    End Function

    ''' <summary>
    ''' Writes the ECB's file Name with a day a text: "-3 USD 1.25" is USD at 1.25 three days back.
    ''' </summary>
    Sub Publish(Name As String, ParamArray days() As String)
        Dim xml As String = "<gesmes:Envelope xmlns:gesmes=""http://www.gesmes.org/xml/2002-08-01"" xmlns=""http://www.ecb.int/vocabulary/2002-08-01/eurofxref""><Cube>"
        For Each day As String In days
            Dim w() As String = day.Split(" "c)
            xml &= "<Cube time=""" & DayText(CInt(w(0))) & """>"
            For i As Integer = 1 To w.Length - 1 Step 2
                xml &= "<Cube currency=""" & w(i) & """ rate=""" & w(i + 1) & """/>"
            Next
            xml &= "</Cube>"
        Next
        Directory.CreateDirectory(EcbFiles)
        File.WriteAllText(Path.Combine(EcbFiles, Name), xml & "</Cube></gesmes:Envelope>")
    End Sub

    Function DayText(Offset As Integer) As String
        Return Today.AddDays(Offset).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The currency's dated rows, each as "day ConversionRate RConversionRate".
    ''' </summary>
    Function Rates(Host As SAFHost, Code As String) As String()
        Dim currencies As ISAFObject = Host.InitObject("GRCurrency", "", "Code = '" & Code & "'", "", SAFRecordSetType.SAFRSSelection)
        Return CType(currencies.Field("GRCurValue"), SAFTable).Rows.Select(Function(row) String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} {1} {2}", row("ChangeDate"), row("ConversionRate"), row("RConversionRate"))).ToArray()
    End Function

    ''' <summary>
    ''' Creates the importer as the host does and runs its import, with Dialogs answering.
    ''' Returns what the messages dialog showed.
    ''' </summary>
    Function Import(Host As SAFHost, Dialogs As Dialogs, Optional Language As SAFLanguageEnum = SAFLanguageEnum.SAFLangCombo, Optional FromScript As Boolean = False) As String
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        Environment.SetEnvironmentVariable("ECB_ADDRESS", New Uri(EcbFolder).AbsoluteUri)
        Dim importer As ISAFImportExportNET = CType(New DefaultPlugin, ISAFPluginNET).CreatePlugin("CurrAutImp", Language)
        If FromScript Then SAFServFunctions.set_ParamsValue(importer.Properties, {"FromScript"}, True)
        importer.Callback = Dialogs
        Dim stdout As TextWriter = Console.Out
        Dim shown As New StringWriter
        Console.SetOut(shown)
        importer.ImportData(Host, "")
        Console.SetOut(stdout)
        Return shown.ToString()
    End Function
End Module

''' <summary>
''' The host's dialogs, answered in turn from the texts given: a period as two days from today
''' ("-3", "-2"), and "y" or "n" to a question. When they run out, the dialogs cancel.
''' </summary>
Class Dialogs
    Implements ISAFCallback

    Public ReadOnly Prompts As New List(Of String)
    Private ReadOnly mAnswers As Queue(Of String)

    Sub New(ParamArray Answers() As String)
        mAnswers = New Queue(Of String)(Answers)
    End Sub

    Function Notify(ID As Integer, Action As enuSAFNotifies, Optional Text As String = "", Optional Value As Integer = 0) As Boolean Implements ISAFCallback.Notify
        Return True
    End Function

    Function MsgBox(ID As Integer, Prompt As String, Buttons As SAFMsgBoxStyle) As MsgBoxResult Implements ISAFCallback.MsgBox
        Prompts.Add(Prompt)
        If (Buttons And 7) <> SAFMsgBoxStyle.YesNo Then Return MsgBoxResult.Ok
        Return If(mAnswers.Count > 0 AndAlso mAnswers.Dequeue() = "y", MsgBoxResult.Yes, MsgBoxResult.No)
    End Function

    Function InputBox(ID As Integer, Params As ISAFParams, Buttons As SAFMsgBoxStyle) As Boolean Implements ISAFCallback.InputBox
        If mAnswers.Count < 2 Then Return False
        SAFServFunctions.set_ParamsValue(Params, {"BeginDate"}, Today.AddDays(CInt(mAnswers.Dequeue())))
        SAFServFunctions.set_ParamsValue(Params, {"EndDate"}, Today.AddDays(CInt(mAnswers.Dequeue())))
        Return True
    End Function
End Class
