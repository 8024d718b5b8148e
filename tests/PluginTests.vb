''' <summary>
''' Checks how the plug-in describes and creates its importer, and the polling contract of
''' SAFWebClient. With SAFWebClient, a caller starts a download, spins on DownloadCompleted, then
''' reads LastError, the result and Cancelled. The downloads use local temp files through file URIs.
''' </summary>
Public Class PluginTests

    <Fact>
    Public Sub PluginTypesGiveTheOneImporterForGRCurrency()
        ' Assert.Single also requires that exactly one type info is offered.
        Dim info As IPluginTypeInfoNET = Assert.Single(CType(New DefaultPlugin, ISAFPluginNET).PluginTypes())
        Assert.Equal("SAFCurrImpNET.CurrAutImp", info.ClassName)
        Assert.Equal("SAFTelebank.CurrAutImp", info.ClassToReplace)
        Assert.Equal(SAFPluginTypeEnum.SAFTAutImport, info.PluginType)
        ' The HashSet is compared with the array as a sequence of its elements.
        Assert.Equal({"GRCurrency"}, info.SupportedSAFTypes)
        Assert.Equal("Euroopa keskpanga kursside import", info.Description(SAFLanguageEnum.SAFLangEst))
        Assert.Equal("ECB currency import", info.Description(SAFLanguageEnum.SAFLangEng))
    End Sub

    <Fact>
    Public Sub CreatePluginGivesTheImporterByNameInAnyCase()
        Dim plugin As ISAFPluginNET = New DefaultPlugin
        ' The name matches whatever its case, and the omitted Language takes its default,
        ' SAFLangCombo.
        Dim importer As ISAFImportExportNET = plugin.CreatePlugin("cURRaUTiMP")
        Assert.IsType(Of CurrAutImp)(importer)
        ' A new importer already carries NoFileDialog True in its Properties.
        Assert.Equal(True, SAFServFunctions.get_ParamsValue(importer.Properties, {"NoFileDialog"}))
        ' An unknown name gives Nothing rather than an exception.
        Assert.Null(plugin.CreatePlugin("CurrExport"))
    End Sub

    <Fact>
    Public Sub DownloadsAreReadByPolling()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "rates")
        Dim wc As New SAFWebClient

        wc.DownloadFileAsync(New Uri(file), file & ".copy")
        WaitFor(wc)
        ' An empty LastError marks success.
        Assert.Equal("", wc.LastError)
        Assert.Equal("rates", IO.File.ReadAllText(file & ".copy"))

        ' The same client is reused for a second download, this time into a string.
        wc.DownloadStringAsync(New Uri(file))
        WaitFor(wc)
        Assert.Equal("rates", wc.DownloadStringResult)

        ' A failed download leaves its message, and no result.
        wc.DownloadStringAsync(New Uri(file & ".missing"))
        WaitFor(wc)
        Assert.NotEqual("", wc.LastError)
        ' A failed download leaves DownloadStringResult as "", not Nothing, and Cancelled stays
        ' False: a failure does not count as a cancellation.
        Assert.Equal("", wc.DownloadStringResult)
        Assert.False(wc.Cancelled)
    End Sub

    Private Shared Sub WaitFor(wc As SAFWebClient)
        ' SpinUntil returns False after 10000 ms, so a download that never completes fails the
        ' test instead of hanging it.
        Assert.True(Threading.SpinWait.SpinUntil(Function() wc.DownloadCompleted, 10000))
    End Sub
End Class
