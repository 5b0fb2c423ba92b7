<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FuncoesTests
    Private ReadOnly funcoes As New Common.Funcoes
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each test gets its own empty
    ''' random folder under the temp directory.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Polls every 50 ms for up to 10 seconds, then waits another 100 ms so the other process can
    ''' finish writing. If the file never appears, ReadAllText throws and the test fails.
    ''' </summary>
    Private Function WaitFor(file As String) As String
        Dim clock = Stopwatch.StartNew()
        While Not IO.File.Exists(file) AndAlso clock.Elapsed.TotalSeconds < 10
            Threading.Thread.Sleep(50)
        End While
        Threading.Thread.Sleep(100)
        Return IO.File.ReadAllText(file).Trim()
    End Function

    <Fact>
    Public Sub SettingsFilesAreSavedAndLoaded()
        Assert.Equal("Saved successfully!", funcoes.SaveParameters("[GERAL]|NOME§Empresa|NOTA§linha 1|linha 2|FIM§linha 3|linha 4", "\conf\", "app.ini", folder))
        ' The key lookup ignores case: "nome" finds NOME.
        Assert.Equal("Empresa", funcoes.LoadParameters("nome", "", "\conf\", "app.ini", False, folder))
        Assert.Equal("linha 1", funcoes.LoadParameters("NOTA", "", "\conf\", "app.ini", False, folder))
        ' With the flag True, the lines after the key that have no "§" are joined with vbNewLine,
        ' up to the next key. With False, only the first line is returned.
        Assert.Equal("linha 1" & vbNewLine & "linha 2", funcoes.LoadParameters("NOTA", "", "\conf\", "app.ini", True, folder))
        Assert.Equal("linha 3" & vbNewLine & "linha 4", funcoes.LoadParameters("FIM", "", "\conf\", "app.ini", True, folder))
        funcoes.SaveParameters("NOTA§velha|linha|NOTA§nova", "\conf\", "repetida.ini", folder)
        ' When a key is repeated, the last occurrence wins. "linha" belongs to the first NOTA and
        ' is dropped with it.
        Assert.Equal("nova", funcoes.LoadParameters("NOTA", "", "\conf\", "repetida.ini", True, folder))
        ' A section header is not a key, so the default is returned. The same happens for a file
        ' that does not exist.
        Assert.Equal("defeito", funcoes.LoadParameters("GERAL", "defeito", "\conf\", "app.ini", False, folder))
        Assert.Equal("defeito", funcoes.LoadParameters("NOME", "defeito", "\conf\", "outro.ini", False, folder))
        Assert.StartsWith("[GERAL]" & Environment.NewLine & "NOME§Empresa", funcoes.LoadTextFx("\conf\", "app.ini", folder))
        Assert.Equal("", funcoes.LoadTextFx("\conf\", "outro.ini", folder))
    End Sub

    <Fact>
    Public Sub HtmlSettingsJoinTheirLines()
        ' HTML settings use "=" rather than "§". Continuation lines are joined with no separator,
        ' and the blank line adds nothing.
        File.WriteAllLines(Path.Combine(folder, "html.ini"), {"[HTML]", "CABECALHO=<h1>", "Titulo</h1>", "", "RODAPE=<p>fim</p>"})
        Assert.Equal("<h1>Titulo</h1>", funcoes.LoadParametersHTML("cabecalho", "", "\", "html.ini", folder))
        Assert.Equal("<p>fim</p>", funcoes.LoadParametersHTML("RODAPE", "", "\", "html.ini", folder))
        Assert.Equal("nada", funcoes.LoadParametersHTML("CORPO", "nada", "\", "html.ini", folder))
        File.WriteAllLines(Path.Combine(folder, "repetida.ini"), {"CORPO=<p>velho</p>", "CORPO=<p>novo</p>"})
        Assert.Equal("<p>novo</p>", funcoes.LoadParametersHTML("CORPO", "", "\", "repetida.ini", folder))
    End Sub

    <Fact>
    Public Sub Rot13RotatesLettersByThirteenAndDigitsByFive()
        ' Letters move 13 places and keep their case (S→F, A→N, z→m). Digits move 5 places modulo
        ' 10 (2→7, 0→5, 6→1). Other characters are unchanged.
        Assert.Equal("Frperg 7571-Nm!", funcoes.rot13("Secret 2026-Az!"))
        ' Both shifts are half their cycle (13 of 26, 5 of 10), so applying the function twice
        ' gives back the input.
        Assert.Equal("Secret 2026-Az!", funcoes.rot13(funcoes.rot13("Secret 2026-Az!")))
    End Sub

    <Fact>
    Public Sub AccentsBecomeHtmlEntities()
        ' Accented letters become named HTML entities; plain letters and spaces pass through.
        Assert.Equal("a&ccedil;&atilde;o &Eacute; &uuml;", funcoes.AccentsRemove("ação É ü"))
    End Sub

    <Fact>
    Public Sub SaveLogAppendsLabelledLinesToTheDayFile()
        ' The type letter picks the label: I, A and E give "INFO:", "ALERTA:" and "ERRO:", and any
        ' other letter gives "(INFO)" without the colon.
        funcoes.SaveLog("um", "Origem", "I", 1, "app", folder)
        funcoes.SaveLog("dois", "Origem", "A", 2, "app", folder)
        funcoes.SaveLog("tres", "Origem", "E", 3, "app", folder)
        funcoes.SaveLog("quatro", "Origem", "X", 4, "app", folder)
        ' The day file is log\<name>_Log<ddMMyyyy>.LOG under the folder, and each call appends one
        ' line.
        Dim lines = File.ReadAllLines(Path.Combine(folder, "log", "app_Log" & Date.Today.ToString("ddMMyyyy") & ".LOG"))
        ' Everything before the first "(" on each line is cut off before comparing, so only the
        ' label, source and message are checked.
        Assert.Equal({"(INFO:) Origem - um", "(ALERTA:) Origem - dois", "(ERRO:) Origem - tres", "(INFO) Origem - quatro"}, lines.Select(Function(l) l.Substring(l.IndexOf("("c))))
    End Sub

    <Fact>
    Public Sub SaveEventViewerWritesToTheEventLog()
        ' Under Mono, this variable makes EventLog keep its entries as files below the folder,
        ' which the last assertion searches.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & folder)
        ' Wrapping the call in Answer checks that writing the event shows no message box.
        Assert.Empty(Answer(Sub() funcoes.SaveEventViewer("Mensagem do teste", "CommonTests", "A", 7, "Application")))
        Assert.Contains(Directory.GetFiles(folder, "*", SearchOption.AllDirectories), Function(f) File.ReadAllText(f).Contains("Mensagem do teste"))
    End Sub

    <Fact>
    Public Sub ReadRegistryFallsBackToTheCurrentDirectory()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\CommonTests", "Pasta", "/dados")
        Assert.Equal("/dados", funcoes.Read_Registry("HKEY_CURRENT_USER\Software\CommonTests", "Pasta"))
        ' A value that does not exist makes Read_Registry return the current directory instead.
        Assert.Equal(Environment.CurrentDirectory, funcoes.Read_Registry("HKEY_CURRENT_USER\Software\CommonTests", "Nada"))
    End Sub

    <Fact>
    Public Sub PauseWaitsTheSeconds()
        Dim clock = Stopwatch.StartNew()
        funcoes.Pause(1)
        ' The upper bound of 2 seconds allows for scheduling delay.
        Assert.InRange(clock.Elapsed.TotalSeconds, 1, 2)
    End Sub

    <Fact>
    Public Sub MessagesAndQuestionShowBoxes()
        ' The "X" type shows no box, so only three texts are captured.
        Assert.Equal({"Olá", "Cuidado", "Falhou"}, Answer(Sub()
                                                              funcoes.Messages("Olá", "I")
                                                              funcoes.Messages("Cuidado", "A")
                                                              funcoes.Messages("Falhou", "E")
                                                              funcoes.Messages("Nada", "X")
                                                          End Sub))
        Dim reply As Boolean
        Assert.Equal({"Continuar?"}, Answer(Sub() reply = funcoes.Question("Continuar?", "1"), DialogResult.Yes))
        Assert.True(reply)
        Answer(Sub() reply = funcoes.Question("Continuar?", "1"), DialogResult.No)
        Assert.False(reply)
    End Sub

    <Fact>
    Public Sub CallKeybAndRunCommandComStartPrograms()
        ' The script writes a marker file. chmod makes it executable so it can be started
        ' directly.
        File.WriteAllText(Path.Combine(folder, "keyb"), "#!/bin/sh" & vbLf & "echo teclado > " & Path.Combine(folder, "keyb.txt") & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(folder, "keyb")).WaitForExit()
        funcoes.CallKeyb(Path.Combine(folder, "keyb"))
        Assert.Equal("teclado", WaitFor(Path.Combine(folder, "keyb.txt")))
        ' A program that does not exist shows exactly one error box rather than throwing.
        Assert.StartsWith("Error in function CallKeyb", Answer(Sub() funcoes.CallKeyb(Path.Combine(folder, "nada"))).Single())

        ' The test expects cmd.txt to contain "comando", so the "> file" redirection in the
        ' arguments must be interpreted by a shell. No box may appear.
        Assert.Empty(Answer(Sub() funcoes.RunCommandCom("echo", "comando > " & Path.Combine(folder, "cmd.txt"), False)))
        Assert.Equal("comando", WaitFor(Path.Combine(folder, "cmd.txt")))
    End Sub

    <Fact>
    Public Sub HaveInternetConnectionPingsTheHost()
        Assert.True(funcoes.HaveInternetConnection("localhost"))
        ' Names under .invalid never resolve, so the ping must fail.
        Assert.False(funcoes.HaveInternetConnection("nada.invalid"))
    End Sub

    <Fact>
    Public Sub HtmlBecomesPdf()
        File.WriteAllText(Path.Combine(folder, "relatorio.html"), "<p>Relatorio</p>")
        Dim html = funcoes.Report2Html(Path.Combine(folder, "relatorio.html"))
        Assert.Equal("<p>Relatorio</p>", html)
        Dim pdf = funcoes.GetPdfName(folder & "/", "rel")
        Assert.Equal(Path.Combine(folder, "rel_1.pdf"), pdf)
        Assert.Equal(1, funcoes.Html2Pdf(html, pdf))
        Assert.Equal(Path.Combine(folder, "rel_2.pdf"), funcoes.GetPdfName(folder & "/", "rel"))
        ' Text in a PDF content stream appears as "(…)" string operands, so words are searched
        ' inside parentheses.
        Assert.Contains("(Relatorio)", PdfText(pdf, 1))
    End Sub

    <Fact>
    Public Sub AHtml2PdfWritesTheFirstPagesInOrder()
        Dim pdf = Path.Combine(folder, "paginas.pdf")
        Assert.Equal("1", funcoes.AHtml2Pdf({"<p>Um</p>", "<p>Dois</p>", "<p>Tres</p>"}, 2, pdf))
        Dim text = PdfText(pdf, 1)
        Assert.True(text.IndexOf("(Um)") < text.IndexOf("(Dois)") And text.IndexOf("(Um)") >= 0)
        Assert.DoesNotContain("(Tres)", text)
        funcoes.AHtml2Pdf({"<p>Um</p>"}, 0, Path.Combine(folder, "nenhuma.pdf"))
        Assert.False(File.Exists(Path.Combine(folder, "nenhuma.pdf")))
    End Sub

    Private Function PdfText(pdf As String, page As Integer) As String
        ' GetPageContent returns the raw content stream. ASCII decoding is enough for the plain
        ' ASCII test text.
        Return Text.Encoding.ASCII.GetString(New iTextSharp.text.pdf.PdfReader(pdf).GetPageContent(page))
    End Function

    <Fact>
    Public Sub SendEmailSendsOnlyWithASenderAndARecipient()
        ' Port 0 lets the system pick a free port. The probe is stopped so the SMTP server can
        ' bind that port.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' "-u" keeps Python's output unbuffered, so the server's printout of each message can be
        ' read line by line as it arrives.
        Using server = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Waits until the port accepts connections, or stops waiting if the server process
            ' exits.
            Do Until Listening(port) OrElse server.HasExited
                Threading.Thread.Sleep(100)
            Loop
            ' Neither this call (no sender) nor the next (no recipient) may send. The read loop
            ' stops at the first END MESSAGE, so a stray message would make the assertions below
            ' fail.
            funcoes.SendEmail("", "Eu", "a@x.pt", "", "", "Sem remetente", "", "corpo", "", "", False, "127.0.0.1", port, "", "", False, False, 1)
            funcoes.SendEmail("eu@x.pt", "Eu", "", "", "", "Sem destino", "", "corpo", "", "", False, "127.0.0.1", port, "", "", False, False, 1)
            ' Recipients separated by ";" must become a comma list in To. The CSS goes in a
            ' commented style tag, followed by the header, body and footer.
            funcoes.SendEmail("eu@x.pt", "Eu", "a@x.pt;b@x.pt", "c@x.pt", "", "Assunto", "<h1>Topo</h1>", "<p>Corpo</p>", "<p>Fim</p>", "p{color:red}", True, "127.0.0.1", port, "", "", False, False, 1)
            Dim message As New List(Of String)
            Do
                message.Add(server.StandardOutput.ReadLine())
            Loop Until message.Last().Contains("END MESSAGE")
            server.Kill()
            Assert.Contains("Subject: Assunto", message)
            Assert.Contains("To: a@x.pt, b@x.pt", message)
            Assert.Contains("Cc: c@x.pt", message)
            Assert.Contains("<style type='text/css'><!--p{color:red}--></style><h1>Topo</h1><p>Corpo</p><p>Fim</p>", message)
        End Using
    End Sub

    ''' <summary>
    ''' The port counts as listening once a connection succeeds; a refused connection raises
    ''' SocketException.
    ''' </summary>
    Private Function Listening(port As Integer) As Boolean
        Try
            Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub IsValidLicenseRefusesWithoutWmi()
        ' Starting at True proves that IsValidLicense itself returned False, after showing exactly
        ' one error box.
        Dim valid = True
        Assert.StartsWith("Error in function IsValidLicense", Answer(Sub() valid = funcoes.IsValidLicense("ABC", "31/12/2099", "Cliente", "XlsAccount")).Single())
        Assert.False(valid)
    End Sub
End Class
