''' <summary>
''' Runs the currency importer end to end against an in-memory host and local ECB XML files, and
''' checks the rates it writes and the prompts it shows. Each test builds host data with LoadHost
''' and writes the ECB file with Publish. It then calls Import with a Dialogs that answers the
''' period and the yes/no questions in order, and Rates reads back one currency's GRCurValue rows as
''' "day rate reverse". Days are offsets from today, so expected texts come from DayText. Publish
''' overwrites files in one shared folder, so TestHost turns off parallel test runs.
''' </summary>
Public Class ImportTests
    ''' <summary>
    ''' EUR (ID 1) is the base and USD allows a fluctuation of 0.01. There is no RFixedRate line, so
    ''' the tests using this data expect the reverse rate to stay empty, as in "0.8 ".
    ''' </summary>
    Private Shared ReadOnly EuroBase() As String = {"BaseCurrency 1", "Currency 1 EUR 0 0", "Currency 2 USD 0 0.01"}

    <Fact>
    Public Sub RatesFromAEuroBaseAreWrittenADayEach()
        ' RFixedRate True adds that field to GRCurrency, and with it the import also fills
        ' RConversionRate.
        Dim host As SAFHost = LoadHost("BaseCurrency 1", "RFixedRate True", "Currency 1 EUR 0 0", "Currency 2 USD 0 0.01", "Currency 3 GBP 0 0.01")
        ' JPY, which GRCurrency lacks, is passed over; a comma stands for the decimal point.
        Publish("eurofxref-hist-90d.xml", "-3 USD 1.25 JPY 150 GBP 0.8", "-2 JPY 151 USD 1,6")
        ' InputBox takes the first two answers as the period: begin three days back, end two days
        ' back.
        Dim dialogs As New Dialogs("-3", "-2")
        Import(host, dialogs)
        ' An OK-style MsgBox records its prompt without taking an answer from the queue, so this
        ' is the only prompt seen.
        Assert.Equal({"Currency rates imported"}, dialogs.Prompts)
        ' From a euro base, ConversionRate is 1 over the ECB rate and RConversionRate is the ECB
        ' rate itself: 1/1.25 = 0.8 on day -3, and 1/1.6 = 0.625 on day -2, where the text "1,6"
        ' was read as 1.6.
        Assert.Equal({DayText(-3) & " 0.8 1.25", DayText(-2) & " 0.625 1.6"}, Rates(host, "USD"))
        ' GBP is published on day -3 only, giving 1/0.8 = 1.25. Day -2 gets no row because this
        ' host does not set ImportMissingRates.
        Assert.Equal({DayText(-3) & " 1.25 0.8"}, Rates(host, "GBP"))

        ' The same days again: asked once, "n" keeps the rows and "y" overwrites them.
        Publish("eurofxref-hist-90d.xml", "-3 USD 2", "-2 USD 2")
        ' The "n" answers the overwrite question, the only YesNo prompt in this run.
        dialogs = New Dialogs("-3", "-2", "n")
        Import(host, dialogs)
        ' There is one question for the whole run, although both days already have rows.
        Assert.Equal({"Overwrite existing rates?", "Currency rates imported"}, dialogs.Prompts)
        Assert.Equal({DayText(-3) & " 0.8 1.25", DayText(-2) & " 0.625 1.6"}, Rates(host, "USD"))
        Import(host, New Dialogs("-3", "-2", "y"))
        ' "y" replaces the two rows rather than adding two more: 1/2 = 0.5, with RConversionRate
        ' 2.
        Assert.Equal({DayText(-3) & " 0.5 2", DayText(-2) & " 0.5 2"}, Rates(host, "USD"))

        ' Without a callback, today alone: the row there is kept and the next currency written.
        host = LoadHost("BaseCurrency 1", "Currency 1 EUR 0 0", "Currency 2 USD 0 0.01", "Currency 3 GBP 0 0.01", "Rate USD " & DayText(0) & " 0.95 1.05")
        Publish("eurofxref-hist-90d.xml", "0 USD 2 GBP 0.8")
        Import(host, Nothing)
        ' The row stored for today keeps its 0.95, although the ECB rate of 2 would give 0.5.
        Assert.Equal({DayText(0) & " 0.95 1.05"}, Rates(host, "USD"))
        ' GBP gets 1/0.8 = 1.25. Its reverse rate stays empty because this host's GRCurrency has
        ' no RFixedRate field.
        Assert.Equal({DayText(0) & " 1.25 "}, Rates(host, "GBP"))
    End Sub

    <Fact>
    Public Sub RatesFromAnotherBaseAreItsRateOverTheRate()
        ' Without the field RFixedRate no reverse rate is written.
        Dim host As SAFHost = LoadHost("BaseCurrency 2", "Currency 1 EUR 0 0", "Currency 2 GBP 0 0", "Currency 3 USD 0 0.01")
        Publish("eurofxref-hist-90d.xml", "-2 USD 1.25 GBP 0.8")
        Import(host, New Dialogs("-2", "-2"))
        ' GBP (ID 2) is the base, so USD's rate is GBP's ECB rate over USD's: 0.8 / 1.25 = 0.64.
        Assert.Equal({DayText(-2) & " 0.64 "}, Rates(host, "USD"))
    End Sub

    <Fact>
    Public Sub FixedRatesAreReplacedOnlyWhenTheUserSaysSo()
        ' Both DKK and USD allow a fluctuation of 0. The ECB rates give DKK 1/8 = 0.125, which is
        ' off its fixed 0.13, and USD 1/1.25 = 0.8, which equals its fixed rate.
        Dim data() As String = {"BaseCurrency 1", "RFixedRate True", "Currency 1 EUR 0 0", "Currency 2 DKK 0.13 0", "Currency 3 USD 0.8 0"}
        Publish("eurofxref-hist-90d.xml", "-3 DKK 8 USD 1.25", "-2 DKK 8 USD 1.25")
        Dim host As SAFHost = LoadHost(data)
        Dim dialogs As New Dialogs("-3", "-2", "y")
        ' When the user agrees to replace the fixed rates, the messages dialog shows nothing.
        Assert.Equal("", Import(host, dialogs))
        Assert.Equal({"Do You want to replace fixed rates?", "Currency rates imported"}, dialogs.Prompts)
        ' InitObject's view holds the host's own row dictionaries, so reading a field here shows
        ' what the import wrote.
        Dim dkk As ISAFObject = host.InitObject("GRCurrency", "", "Code = 'DKK'", "", SAFRecordSetType.SAFRSSelection)
        Assert.Equal(0.125, dkk.Field("FixedRate"))
        ' RFixedRate receives the ECB rate itself, 8, beside FixedRate 1/8.
        Assert.Equal(8.0, dkk.Field("RFixedRate"))

        ' "n": those that differ from their FixedRate are listed in the messages dialog, or, from a
        ' script, in the error message.
        Dim notImported As String = "These rates were not imported, because their allowed fluctuation is 0:" & vbCrLf &
            "DKK - 0.125 (SAF rate - 0.13)" & vbCrLf & "DKK - 0.125 (SAF rate - 0.13)"
        ' This is a fresh host, because the run above already replaced DKK's fixed rate.
        host = LoadHost(data)
        ' Only DKK is listed, once for each imported day; USD is left out because its 0.8 matches.
        ' The trailing NewLine comes from the dialog stub writing Messages with Console.WriteLine.
        Assert.Equal(notImported & Environment.NewLine, Import(host, New Dialogs("-3", "-2", "n")))
        Assert.Equal(0.13, host.InitObject("GRCurrency", "", "Code = 'DKK'", "", SAFRecordSetType.SAFRSSelection).Field("FixedRate"))
        dialogs = New Dialogs("-3", "-2", "n")
        ' A fresh host again; this run shows no messages dialog and returns "".
        Assert.Equal("", Import(LoadHost(data), dialogs, FromScript:=True))
        Assert.Equal({"Do You want to replace fixed rates?", notImported & vbCrLf}, dialogs.Prompts)
    End Sub

    <Fact>
    Public Sub MissingDaysReuseThePreviousRatesOnlyWithTheOption()
        ' The day before the period gives the rates for its first day.
        Publish("eurofxref-hist-90d.xml", "-6 USD 1.25", "-3 USD 2")
        ' Append builds a new array, so EuroBase itself stays without the option for the second
        ' host.
        Dim host As SAFHost = LoadHost(EuroBase.Append("ImportMissingRates True").ToArray())
        Import(host, New Dialogs("-5", "-3"))
        ' Days -5 and -4 have no ECB entry. With the option, each reuses the latest earlier rate,
        ' day -6's 1.25, giving 0.8; day -3 gets 1/2 = 0.5.
        Assert.Equal({DayText(-5) & " 0.8 ", DayText(-4) & " 0.8 ", DayText(-3) & " 0.5 "}, Rates(host, "USD"))
        host = LoadHost(EuroBase)
        Import(host, New Dialogs("-5", "-3"))
        ' Without the option, the days with no entry get no row at all.
        Assert.Equal({DayText(-3) & " 0.5 "}, Rates(host, "USD"))
    End Sub

    <Fact>
    Public Sub APeriodOverNinetyDaysBackAsksBeforeTheFullHistory()
        ' Only the full-history file is published here, for a day 100 days back.
        Publish("eurofxref-hist.xml", "-100 USD 1.25")
        Dim host As SAFHost = LoadHost(EuroBase)
        Dim dialogs As New Dialogs("-100", "-100", "n")
        Import(host, dialogs)
        ' Declining ends the run: there is no completion message and no rows.
        Assert.Equal({"Import of currency rates older than 90 days can take more time than usual. Continue?"}, dialogs.Prompts)
        Assert.Empty(Rates(host, "USD"))
        Import(host, New Dialogs("-100", "-100", "y"))
        ' Accepting imports the day at 1/1.25 = 0.8.
        Assert.Equal({DayText(-100) & " 0.8 "}, Rates(host, "USD"))
    End Sub

    <Fact>
    Public Sub ErrorsAreShownInTheLanguageChosen()
        ' An end before the beginning asks again.
        Publish("eurofxref-hist-90d.xml", "-2 USD 1.25")
        ' The first period runs from -2 to -3, so its end falls before its beginning; the next two
        ' answers give the valid single day -2.
        Dim dialogs As New Dialogs("-2", "-3", "-2", "-2")
        Import(LoadHost(EuroBase), dialogs, SAFLanguageEnum.SAFLangEst)
        Assert.Equal({"Kuupäevade vahemik on vale", "Valuutakursid imporditud"}, dialogs.Prompts)

        ' An unreadable file, then a missing one.
        Dim link As String = New Uri(Path.Combine(EcbFiles, "eurofxref-hist-90d.xml")).AbsoluteUri
        ' An unclosed root element makes the file unreadable as XML.
        File.WriteAllText(Path.Combine(EcbFiles, "eurofxref-hist-90d.xml"), "<Envelope>")
        dialogs = New Dialogs("-2", "-2")
        Import(LoadHost(EuroBase), dialogs)
        ' The failure is the only prompt, with no completion message. Only the prefix and the file
        ' URI are checked; the text after them is not.
        Assert.StartsWith("Failed to open URL" & vbCrLf & link & vbCrLf, Assert.Single(dialogs.Prompts))
        File.Delete(Path.Combine(EcbFiles, "eurofxref-hist-90d.xml"))
        dialogs = New Dialogs("-2", "-2")
        Import(LoadHost(EuroBase), dialogs)
        Assert.StartsWith("Failed to open URL" & vbCrLf & link & vbCrLf, Assert.Single(dialogs.Prompts))

        ' No base currency; SAFLangC_Est shows the combined language's texts, English.
        dialogs = New Dialogs("-2", "-2")
        ' Without a BaseCurrency line, the host's GetOption returns "" for the base currency.
        Import(LoadHost("Currency 1 EUR 0 0"), dialogs, SAFLanguageEnum.SAFLangC_Est)
        Assert.Equal({"Error initializing currency rates import!" & vbCrLf}, dialogs.Prompts)
    End Sub
End Class
