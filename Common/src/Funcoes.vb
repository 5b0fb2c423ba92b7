Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html

''' <summary>
''' Gathers general-purpose helpers for a Windows desktop program: Event Viewer and dated text-file
''' logging, registry and parameter-file reading, shell and process launching, a rot13-style text
''' transform, a license check, e-mail sending, and HTML-to-PDF conversion with iTextSharp. Most
''' methods wrap their work in Try, report failures as a modal error dialog through Messages, and
''' then return a neutral value ("", False or 0). This means callers get no exception and must check
''' the return value instead. rot13 is shared by IsValidLicense, which compares against a stored
''' serial, and by SendEmail, which turns the stored SMTP password into the one actually used. File
''' helpers join app_path, pasta and ficheiro by plain concatenation, so the caller must supply the
''' path separators.
''' </summary>
Public Class Funcoes

    Public Sub SaveEventViewer(ByVal Msg As String, ByVal Origem As String, ByVal tipo As String, ByVal eventid As Integer, ByVal key As String)
        Try
            ' Creating an event source writes to the registry and normally needs administrator
            ' rights. key names the log that the new source is registered under.
            If Not System.Diagnostics.EventLog.SourceExists(Origem) Then
                System.Diagnostics.EventLog.CreateEventSource(Origem, key)
            End If
            Using appLog As New System.Diagnostics.EventLog()
                appLog.Source = Origem
                Dim elevent As EventLogEntryType = Nothing
                ' "I", "E" and "A" map to Information, Error and Warning. Any other code leaves
                ' elevent at the enum's zero value.
                Select Case tipo
                    Case "I"
                        elevent = EventLogEntryType.Information
                    Case "E"
                        elevent = EventLogEntryType.Error
                    Case "A"
                        elevent = EventLogEntryType.Warning
                End Select
                appLog.WriteEntry(Msg, elevent, eventid)
            End Using
        Catch ex As Exception
            Messages("Error in function SaveEventViewer:  " & ex.Message, "E")
        End Try
    End Sub

    Public Function Read_Registry(ByVal regpath As String, ByVal regkey As String) As String
        Dim regvalue As String = ""
        Try
            ' GetValue expects regpath to start with a hive name. With Nothing as the default,
            ' both a missing key and a missing value name come back as Nothing.
            Dim value As Object = My.Computer.Registry.GetValue(regpath, regkey, Nothing)
            If (value Is Nothing) Then
                My.Computer.Registry.GetValue(regpath, regkey, Environment.CurrentDirectory)
                ' When the value is absent, the process's current directory is returned instead,
                ' so callers always receive a usable path string.
                regvalue = Environment.CurrentDirectory
            Else
                ' The Object value is converted to String implicitly, so non-string registry types
                ' are turned into their string form.
                regvalue = value
            End If
        Catch ex As Exception
            Messages("Error in function Read_Registry:  " & ex.Message, "E")

        End Try
        Return regvalue
    End Function

    Public Sub Pause(ByVal intSecs As Integer)

        Try
            Dim dtCurrent As DateTime
            Dim dtFuture As DateTime

            dtCurrent = Now
            ' The deadline is intSecs seconds after the start time. The loop below spins on the
            ' clock, keeping the calling thread busy and unable to process window messages until
            ' then.
            dtCurrent = dtCurrent.AddSeconds(1 / 86400)
            dtFuture = dtCurrent.AddSeconds(intSecs)

            Do While Now <= dtFuture
            Loop
        Catch ex As Exception
            Messages("Error in function Pause:  " & ex.Message, "E")
        End Try

    End Sub

    Public Sub RunCommandCom(ByVal Command As String, ByVal arguments As String, ByVal permanent As Boolean)
        Try
            Dim cmdprocess As New Process
            Dim startinfo As New ProcessStartInfo
            ' /K keeps the console alive after the command runs, and /C closes it. Command and
            ' arguments are joined unquoted, so any value containing spaces must carry its own
            ' quotes.
            startinfo.Arguments = " " & If(permanent = True, "/K", "/C") & " " & Command & " " & arguments
            startinfo.UseShellExecute = True
            startinfo.CreateNoWindow = True
            startinfo.WindowStyle = ProcessWindowStyle.Hidden
            startinfo.FileName = "cmd.exe"
            cmdprocess.StartInfo = startinfo
            ' The process is started and left running. The method neither waits for it nor reads
            ' its exit code.
            cmdprocess.Start()
        Catch ex As Exception
            Messages("Error in function RunCommandCom:  " & ex.Message, "E")

        End Try

    End Sub

    Public Function SaveParameters(ByVal param As String, ByVal pasta As String, ByVal ficheiro As String, ByVal app_path As String) As String
        Dim result As String = ""
        Try

            If Not Directory.Exists(app_path & pasta) Then
                Directory.CreateDirectory(app_path & pasta)
            End If

            ' Each "|"-separated piece becomes one line. For example, "A§1|B§2" writes the two
            ' lines A§1 and B§2. The StreamWriter overwrites any existing file.
            Dim arrvariaveis() As String = param.Split("|")
            Dim s1 As New System.IO.StreamWriter(app_path & pasta & ficheiro)
            For i As Integer = 0 To arrvariaveis.Length - 1
                s1.WriteLine(arrvariaveis(i))
            Next
            s1.Close()
            ' Only a completed write returns this text. A failure returns "" after the error
            ' dialog has been shown.
            result = "Saved successfully!"
        Catch ex As Exception
            Messages("Error in function SaveParameters:  " & ex.Message, "E")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The file is expected to hold lines of the form name§value. Names are compared without regard
    ''' to case, blank lines and lines starting with "[" are skipped, and if several lines match,
    ''' the last one wins.
    ''' </summary>
    Public Function LoadParameters(ByVal param As String, ByVal defeito As String, ByVal pasta As String, ByVal ficheiro As String, ByVal multiplaslinhas As Boolean, ByVal app_path As String) As String
        Dim result As String = ""
        Try

            If Not Directory.Exists(app_path & pasta) Then
                Directory.CreateDirectory(app_path & pasta)
            End If
            If File.Exists(app_path & pasta & ficheiro) Then
                Using s1 As New System.IO.StreamReader(app_path & pasta & ficheiro)
                    Dim linha As String = ""
                    Dim seguinte As String = Nothing

                    ' The loop also continues while seguinte holds a line read ahead by the
                    ' multi-line branch, so that line is still examined even after the stream has
                    ' reached its end.
                    While s1.EndOfStream = False OrElse seguinte IsNot Nothing
                        linha = If(seguinte, s1.ReadLine)
                        seguinte = Nothing
                        If linha.Length = 0 Then
                            Continue While
                        End If
                        If linha(0) = "[" Then
                            Continue While
                        End If

                        ' Only the text between the first and second "§" is taken as the value. A
                        ' matching line with no "§" makes Partes(1) fail, and the error dialog is
                        ' shown.
                        Dim Partes() As String = linha.Split("§")
                        If param.ToUpper = Partes(0).ToUpper Then

                            ' Following lines without "§" are appended to the value. For example,
                            ' "Nome§Ana", "Silva", "Idade§30" gives "Ana" + newline + "Silva" for
                            ' param "nome". The line "Idade§30" that stopped the scan is kept in
                            ' seguinte and examined on the next pass.
                            If multiplaslinhas Then
                                result = Partes(1)
                                linha = s1.ReadLine
                                If linha IsNot Nothing Then
                                    While linha IsNot Nothing AndAlso linha.Contains("§") = False
                                        result += vbNewLine & linha
                                        linha = s1.ReadLine
                                    End While
                                End If
                                seguinte = linha
                            Else
                                result = Partes(1)
                                While linha.Contains("§") = False And s1.EndOfStream = False
                                    linha = s1.ReadLine
                                    result += vbNewLine & linha
                                End While
                            End If
                        End If
                    End While
                End Using
            End If

            ' An empty value, whether from a missing file, a missing name or a name§ line with
            ' nothing after it, falls back to defeito.
            If result = "" Then
                result = defeito
            End If
        Catch ex As Exception
            Messages("Error in function LoadParameters:  " & ex.Message, "E")
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Returns the whole file as one string, or "" when the file does not exist. This method has no
    ''' Try, so read errors reach the caller.
    ''' </summary>
    Public Function LoadTextFx(ByVal pasta As String, ByVal ficheiro As String, ByVal app_path As String) As String
        Dim result As String = ""

        If File.Exists(app_path & pasta & ficheiro) Then
            Dim s1 As New System.IO.StreamReader(app_path & pasta & ficheiro)
            result = s1.ReadToEnd
            s1.Close()
        End If

        Return result
    End Function


    ''' <summary>
    ''' Reads name=value lines in the same way as LoadParameters, but without a Try block, so I/O
    ''' errors propagate to the caller. A missing folder is created before the file is looked for.
    ''' </summary>
    Public Function LoadParametersHTML(ByVal param As String, ByVal defeito As String, ByVal pasta As String, ByVal ficheiro As String, ByVal app_path As String) As String
        Dim result As String = ""

        If Not Directory.Exists(app_path & pasta) Then
            Directory.CreateDirectory(app_path & pasta)
        End If
        If File.Exists(app_path & pasta & ficheiro) Then
            Using s1 As New System.IO.StreamReader(app_path & pasta & ficheiro)
                Dim linha As String = ""
                linha = s1.ReadLine

                While linha IsNot Nothing
                    If linha.Length = 0 Then
                        linha = s1.ReadLine
                        Continue While
                    End If
                    If linha(0) = "[" Then
                        linha = s1.ReadLine
                        Continue While
                    End If

                    ' The value is the text between the first and second "=", so "cor=a=b" yields
                    ' "a".
                    Dim Partes() As String = linha.Split("=")
                    If param.ToUpper = Partes(0).ToUpper Then
                        result = Partes(1)
                        linha = s1.ReadLine
                        ' Continuation lines, meaning those without "=", are appended with no
                        ' separator. This suits HTML spread over several lines. The line that ends
                        ' the scan is left in linha and processed on the next pass without another
                        ' ReadLine.
                        While linha IsNot Nothing AndAlso linha.Contains("=") = False
                            result += linha
                            linha = s1.ReadLine
                        End While
                    Else
                        linha = s1.ReadLine
                    End If
                End While
            End Using
        End If

        If result = "" Then
            result = defeito
        End If
        Return result

    End Function

    ''' <summary>
    ''' Lowercase and uppercase letters are shifted by 13 within their own case, and the digits 0-4
    ''' and 5-9 swap by 5. Applying the function twice therefore restores the input. For example,
    ''' "abc127" becomes "nop672". All other characters pass through unchanged.
    ''' </summary>
    Public Function rot13(ByVal rot13text As String) As String
        Dim result As String = ""
        Try

            Dim i, x As Integer
            Dim c As Char

            For i = 0 To Len(rot13text) - 1
                c = rot13text.Chars(i)
                x = Asc(c)
                If (x >= 97 And x <= 109) Then
                    x += 13
                ElseIf (x >= 110 And x <= 122) Then
                    x -= 13
                ElseIf (x >= 65 And x <= 77) Then
                    x += 13
                ElseIf (x >= 78 And x <= 90) Then
                    x -= 13
                ElseIf (x >= 48 And x <= 52) Then
                    x += 5
                ElseIf (x >= 53 And x <= 57) Then
                    x -= 5
                End If
                result += Chr(x)
            Next
        Catch ex As Exception
            Messages("Error in function rot13:  " & ex.Message, "E")
        End Try
        Return result
    End Function

    Public Function IsValidLicense(ByVal nserielic As String, ByVal validadelic As String, ByVal nomelic As String, ByVal key As String) As Boolean
        Dim result As Boolean = False
        Try
            ' WMI reports the Windows system directory, and only its first two characters, the
            ' drive such as "C:", are kept for matching against drive paths.
            Dim objWMIService = GetObject("winmgmts:\\.\root\CIMV2")
            Dim colItems = objWMIService.ExecQuery("SELECT * FROM Win32_OperatingSystem")
            Dim my_item As Object
            Dim sysdir As Object = ""
            For Each my_item In colItems
                sysdir = my_item.SystemDirectory
                sysdir = Left(sysdir, 2)
            Next

            If sysdir = "" Then
                Messages("I could not find the system drive to validate the license!", "E")
                Return False
            End If

            Dim fso As Object = CreateObject("Scripting.FileSystemObject")
            Dim drv As Object, serialn As Object, drvs As Object
            drvs = fso.Drives
            serialn = 0
            For Each drv In drvs
                ' DriveType 2 in Scripting.FileSystemObject means a fixed disk. The volume serial
                ' of the fixed disk holding Windows ties the license to this machine.
                If drv.DriveType = 2 Then
                    If sysdir = drv.Path Then
                        serialn = drv.SerialNumber
                    End If
                End If
            Next
            If serialn = 0 Then
                Messages("I could not generate the password!", "E")
                Return False
            End If
            If nserielic = "" Then
                ' When no license is stored, the volume serial is shown so that it can be used to
                ' produce one.
                Messages("I did not find an installed license! The key is " & serialn, "E")
                Return False
            End If

            ' Slashes and dashes are stripped from the validity text before hashing, so "AB/CD-EF"
            ' contributes "ABCDEF".
            Dim cleanvalidade As String = validadelic
            cleanvalidade = cleanvalidade.Replace("/", "")
            cleanvalidade = cleanvalidade.Replace("-", "")

            ' The expected serial is rot13 of name + key + cleaned validity + volume serial. With
            ' name "ab", key "c", validity "1/2" and serial 7, the input is "abc127" and the
            ' expected serial is "nop672".
            Dim cript As String = rot13(nomelic & key & cleanvalidade & serialn)
            If cript = nserielic Then
                result = True
            End If

        Catch ex As Exception
            Messages("Error in function IsValidLicense:  " & ex.Message, "E")
        End Try
        Return result

    End Function

    Public Sub SaveLog(ByVal Msg As String, ByVal Origem As String, ByVal tipo As String, ByVal eventid As Integer, ByVal filename_prefix As String, ByVal app_path As String)
        Try
            Dim elevent As String = "INFO"
            ' An unknown tipo keeps the default "INFO" without the colon that the three known
            ' codes carry.
            Select Case tipo
                Case "I"
                    elevent = "INFO:"
                Case "A"
                    elevent = "ALERTA:"
                Case "E"
                    elevent = "ERRO:"
            End Select
            If Not Directory.Exists(app_path & "\log\") Then
                Directory.CreateDirectory(app_path & "\log\")
            End If
            ' The log file is named prefix_LogDDMMYYYY.LOG with zero-padded day and month, so a
            ' new file starts each day. The True argument appends to the day's existing file.
            Dim s1 As New System.IO.StreamWriter(app_path & "\log\" & filename_prefix & "_Log" & (DateTime.Today.Day).ToString.PadLeft(2, "0") & (DateTime.Today.Month).ToString.PadLeft(2, "0") & (DateTime.Today.Year).ToString.PadLeft(4, "0") & ".LOG", True)
            s1.WriteLine(DateTime.Now.ToString & " (" & elevent & ") " & Origem & " - " & Msg)
            s1.Close()
        Catch ex As Exception
            Messages("Error in function SaveLog:  " & ex.Message, "E")
        End Try
    End Sub

    ''' <summary>
    ''' Despite the name, accented Portuguese letters are replaced with their HTML named entities
    ''' rather than removed. Characters not listed here are left as they are. The return type is
    ''' Object because none is declared.
    ''' </summary>
    Public Function AccentsRemove(ByVal accenttext As String)
        Dim result As String = accenttext
        Try

            result = result.Replace("á", "&aacute;")
            result = result.Replace("â", "&acirc;")
            result = result.Replace("à", "&agrave;")
            result = result.Replace("ã", "&atilde;")
            result = result.Replace("ç", "&ccedil;")
            result = result.Replace("é", "&eacute;")
            result = result.Replace("ê", "&ecirc;")
            result = result.Replace("í", "&iacute;")
            result = result.Replace("ó", "&oacute;")
            result = result.Replace("ô", "&ocirc;")
            result = result.Replace("õ", "&otilde;")
            result = result.Replace("ú", "&uacute;")
            result = result.Replace("ü", "&uuml;")
            result = result.Replace("Á", "&Aacute;")
            result = result.Replace("Â", "&Acirc;")
            result = result.Replace("À", "&Agrave;")
            result = result.Replace("Ã", "&Atilde;")
            result = result.Replace("Ç", "&Ccedil;")
            result = result.Replace("É", "&Eacute;")
            result = result.Replace("Ê", "&Ecirc;")
            result = result.Replace("Í", "&Iacute;")
            result = result.Replace("Ó", "&Oacute;")
            result = result.Replace("Ô", "&Ocirc;")
            result = result.Replace("Õ", "&Otilde;")
            result = result.Replace("Ú", "&Uacute;")
            result = result.Replace("Ü", "&Uuml;")

        Catch ex As Exception
            Messages("Error in function AccentsRemove:  " & ex.Message, "E")
        End Try
        Return result
    End Function


    ''' <summary>
    ''' An unknown tipo shows nothing. Every Try block in this class routes its errors here with
    ''' "E", so failures appear as modal dialogs and need an interactive session.
    ''' </summary>
    Public Sub Messages(ByVal msg As String, ByVal tipo As String)
        Select Case tipo
            Case "I"
                MsgBox(msg, MsgBoxStyle.Information, "Informação")
            Case "A"
                MsgBox(msg, MsgBoxStyle.Exclamation, "Aviso")
            Case "E"
                MsgBox(msg, MsgBoxStyle.Critical, "Erro")
        End Select

    End Sub

    ''' <summary>
    ''' Only tipo "1" asks a Yes/No question, returning True for Yes. Any other tipo, or an error,
    ''' returns the Boolean default False.
    ''' </summary>
    Public Function Question(ByVal msg As String, ByVal tipo As String) As Boolean
        Try
            Select Case tipo
                Case "1"
                    Dim resposta As DialogResult = MessageBox.Show(msg, "Questão", MessageBoxButtons.YesNo)
                    If resposta = Windows.Forms.DialogResult.Yes Then
                        Return True
                    Else
                        Return False
                    End If

            End Select
        Catch ex As Exception
            Messages("Error in function Question:  " & ex.Message, "E")
        End Try

    End Function

    Public Sub SendEmail(ByVal T_SENDER As String, _
                         ByVal T_SENDERNAME As String, _
                         ByVal T_TO As String, _
                         ByVal T_CC As String, _
                         ByVal T_BCC As String, _
                         ByVal T_SUBJECT As String, _
                         ByVal T_HEADER As String, _
                         ByVal T_BODY As String, _
                         ByVal T_FOOTER As String, _
                         ByVal T_STYLE As String,
                         ByVal T_ISBODYHTML As Boolean, _
                         ByVal T_SMTPSERVER As String, _
                         ByVal T_SMTPPORT As Integer, _
                         ByVal T_SMTPAUTH As String, _
                         ByVal T_SMTPPASS As String, _
                         ByVal T_DEFAULTCREDENTIALS As Boolean, _
                         ByVal T_SSL As Boolean, _
                         ByVal T_DELIVERYMETHOD As Integer)
        Try
            ' The message is dropped silently when there is no sender, no recipient in any of To,
            ' CC or BCC, no server, or a port that is not positive. Or and And evaluate every
            ' operand, so all these strings must be non-Nothing.
            If T_SENDER.Length = 0 Or (T_TO.Length = 0 And T_CC.Length = 0 And T_BCC.Length = 0) Or T_SMTPPORT <= 0 Or T_SMTPSERVER.Length = 0 Then
                Exit Sub
            End If

            Dim SmtpMail As New System.Net.Mail.SmtpClient(T_SMTPSERVER, T_SMTPPORT)


            SmtpMail.UseDefaultCredentials = T_DEFAULTCREDENTIALS
            If T_SMTPAUTH.Length > 0 Then
                ' The stored password is passed through rot13 before use, so T_SMTPPASS must hold
                ' the rot13 form of the real password.
                SmtpMail.Credentials = New System.Net.NetworkCredential(T_SMTPAUTH, rot13(T_SMTPPASS))
            End If

            SmtpMail.EnableSsl = T_SSL

            ' Codes 1 to 3 select a delivery method. Any other value keeps the SmtpClient default.
            Select Case T_DELIVERYMETHOD
                Case 1
                    SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
                Case 2
                    SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                Case 3
                    SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
            End Select

            Dim msgcorpo As String = ""
            Dim MailMsg As New Net.Mail.MailMessage
            If T_TO.Length > 0 Then
                ' Addresses are separated by ";". Each piece must parse as an address, so an empty
                ' piece, for example from a trailing ";", throws and the error dialog is shown.
                Dim arrvar() As String = T_TO.Split(";")
                For i As Integer = 0 To arrvar.Count - 1
                    MailMsg.[To].Add(arrvar(i))
                Next
            End If
            If T_CC.Length > 0 Then
                Dim arrvar() As String = T_CC.Split(";")
                For i As Integer = 0 To arrvar.Count - 1
                    MailMsg.CC.Add(arrvar(i))
                Next
            End If
            If T_BCC.Length > 0 Then
                Dim arrvar() As String = T_BCC.Split(";")
                For i As Integer = 0 To arrvar.Count - 1
                    MailMsg.Bcc.Add(arrvar(i))
                Next
            End If


            MailMsg.From = New Net.Mail.MailAddress(T_SENDER, T_SENDERNAME)
            MailMsg.Subject = T_SUBJECT
            MailMsg.IsBodyHtml = T_ISBODYHTML
            ' The CSS is wrapped in an HTML comment inside a style tag, followed by the header,
            ' body and footer. Only HTML bodies make use of it.
            If T_STYLE.Length > 0 Then
                msgcorpo &= "<style type='text/css'><!--"
                msgcorpo &= T_STYLE
                msgcorpo &= "--></style>"
            End If
            msgcorpo &= T_HEADER
            msgcorpo &= T_BODY
            msgcorpo &= T_FOOTER
            MailMsg.Body = msgcorpo

            ' A message whose combined style, header, body and footer is empty is not sent.
            If msgcorpo.Length > 0 Then
                SmtpMail.Send(MailMsg)
            End If

        Catch ex As Exception
            Messages("Erro ao enviar email:  " & ex.Message, "E")
        End Try

    End Sub


    Public Sub CallKeyb(ByVal KeybPath As String)
        Try
            System.Diagnostics.Process.Start(KeybPath)
        Catch ex As Exception
            Messages("Error in function CallKeyb:  " & ex.Message, "E")
        End Try
    End Sub

    ''' <summary>
    ''' File.OpenText runs outside the Try, so a missing or unreadable report throws to the caller
    ''' instead of showing a dialog.
    ''' </summary>
    Public Function Report2Html(ByVal report As String) As String
        Dim sr As StreamReader = File.OpenText(report)
        Dim html As String = sr.ReadToEnd
        Try
            sr.Close()
        Catch ex As Exception
            Messages("Error in function Report2Html:  " & ex.Message, "E")
        End Try
        Return html
    End Function


    Public Function Html2Pdf(ByVal html As String, ByVal arquivoPDF As String) As Integer
        Dim result As Integer = 0
        Try

            ' The page is A4 with 10-point left, right and top margins and no bottom margin.
            Dim HTMLdoc As Document = New Document(PageSize.A4, 10.0F, 10.0F, 10.0F, 0.0F)
            Dim htmlWorker As New iTextSharp.text.html.simpleparser.HTMLWorker(HTMLdoc)
            Dim input1 As TextReader = New StringReader(html)
            Using pdf As New FileStream(arquivoPDF, FileMode.Create)
                ' The writer must be bound to the stream before Open. The document is closed
                ' inside the Using so the PDF is fully written before the FileStream is released.
                PdfWriter.GetInstance(HTMLdoc, pdf)
                HTMLdoc.Open()
                htmlWorker.Parse(input1)
                HTMLdoc.Close()
                HTMLdoc.Dispose()
            End Using
            ' Returns 1 on success and 0 after a reported failure.
            result = 1
        Catch ex As Exception
            Messages("Error in function Html2Pdf:  " & ex.Message, "E")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Each of the first nPaginas strings is parsed in turn into a single PDF. No page break is
    ''' inserted between them, so html must hold at least that many elements. With nPaginas at zero
    ''' or below, no file is written, yet the result is still 1. The Integer result leaves as its
    ''' string form.
    ''' </summary>
    Public Function AHtml2Pdf(ByVal html As System.Array, ByVal nPaginas As Integer, ByVal arquivoPDF As String) As String
        Dim result As Integer = 0
        Try

            Dim HTMLdoc As Document = New Document(PageSize.A4, 10.0F, 10.0F, 10.0F, 0.0F)
            Dim htmlWorker As New iTextSharp.text.html.simpleparser.HTMLWorker(HTMLdoc)
            If nPaginas > 0 Then
                Using pdf As New FileStream(arquivoPDF, FileMode.Create)
                    PdfWriter.GetInstance(HTMLdoc, pdf)
                    HTMLdoc.Open()
                    For nP As Integer = 0 To nPaginas - 1
                        Dim input1 As TextReader = New StringReader(html(nP))
                        htmlWorker.Parse(input1)
                    Next
                    HTMLdoc.Close()
                    HTMLdoc.Dispose()
                End Using
            End If
            result = 1
        Catch ex As Exception
            Messages("Error in function AHtml2Pdf:  " & ex.Message, "E")
        End Try
        Return result
    End Function

    Public Function GetPdfName(ByVal path As String, ByVal fileprefix As String) As String
        Dim nF As Integer = 1
        Try
            ' Numbering starts at 1 and takes the first free number. If report_1.pdf and
            ' report_2.pdf exist, the result is report_3.pdf. The name is not reserved, so two
            ' callers can receive the same one.
            Do While File.Exists(path & fileprefix & "_" & nF.ToString & ".pdf") = True
                nF += 1
            Loop
        Catch ex As Exception
            Messages("Error in function GetPdfName:  " & ex.Message, "E")
        End Try
        Return path & fileprefix & "_" & nF.ToString & ".pdf"
    End Function


    Public Function HaveInternetConnection(ByVal testurl As String) As Boolean
        Dim result As Boolean
        Try
            ' Ping sends an ICMP echo to the given host. Any exception, such as an unknown host or
            ' no network, is treated as no connection.
            result = My.Computer.Network.Ping(testurl)
        Catch
            result = False
        End Try
        Return result
    End Function

End Class
