' The start: does the host's part and no more. Loads the host's data from the file named on the
' command line, creates the plug-in, lists its types, runs the import in the language given (a
' SAFLanguageEnum name, SAFLangCombo when none is) and prints the currency table.
Module Program
    Sub Main(args As String())
        Dim host As SAFHost = SAFHost.Load(args(0))
        Dim plugin As ISAFPluginNET = New Mellaria.SAF.SAFCurrImpNET.DefaultPlugin
        For Each info As IPluginTypeInfoNET In plugin.PluginTypes()
            Console.WriteLine(info.ClassName & " (replaces " & info.ClassToReplace & "): " & info.Description(SAFLanguageEnum.SAFLangEng))
        Next

        Dim language As SAFLanguageEnum = SAFLanguageEnum.SAFLangCombo
        If args.Length > 1 Then language = [Enum].Parse(GetType(SAFLanguageEnum), args(1))
        Dim importer As ISAFImportExportNET = plugin.CreatePlugin("CurrAutImp", language)
        importer.Callback = New ConsoleCallback
        importer.ImportData(host, "")

        For Each row As Dictionary(Of String, Object) In host.Tables("GRCurrency").Rows
            Console.WriteLine(row("Code") & " FixedRate " & row("FixedRate") & If(row.ContainsKey("RFixedRate"), " RFixedRate " & row("RFixedRate"), ""))
            For Each rate As Dictionary(Of String, Object) In CType(row("GRCurValue"), SAFTable).Rows
                Console.WriteLine("  " & Format(rate("ChangeDate"), "yyyy-MM-dd") & " " & rate("ConversionRate") & " " & rate("RConversionRate"))
            Next
        Next
    End Sub
End Module
