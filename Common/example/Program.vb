''' <summary>
''' Calls Common.Funcoes as a caller would: settings saved and loaded, a log line, and an HTML
''' page turned into a PDF, all in the folder given as the first argument (the current one if none).
''' </summary>
Module Program
    Sub Main(args As String())
        Dim app_path As String = If(args.Length > 0, args(0), Environment.CurrentDirectory)
        Dim Common As New Common.Funcoes

        Console.WriteLine(Common.SaveParameters("[SQL]|SQLDB§priempre|SQLPASSWORD§" & Common.rot13("secret"), "\", "example.ini", app_path))
        Console.WriteLine("SQLDB: " & Common.LoadParameters("SQLDB", "", "\", "example.ini", False, app_path))
        Console.WriteLine("SQLPASSWORD: " & Common.rot13(Common.LoadParameters("SQLPASSWORD", "", "\", "example.ini", False, app_path)))

        Common.SaveLog("Example ran", "Example", "I", 1, "example", app_path)
        Console.WriteLine("Log: " & Directory.GetFiles(Path.Combine(app_path, "log"), "example_Log*.LOG")(0))

        Dim pdf As String = Common.GetPdfName(app_path & "\", "example")
        Common.Html2Pdf("<h1>Example</h1><p>" & Common.AccentsRemove("Relatório") & "</p>", pdf)
        Console.WriteLine("PDF: " & pdf)
    End Sub
End Module
