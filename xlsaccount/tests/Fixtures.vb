<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh working folder for each form, journal workbooks written with NPOI, and the records of
''' the TXT that Process writes.
''' </summary>
Public Module Fixtures
    Public Function NewForm(ParamArray config As String()) As xlsaccount.F_XLSAccount
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        If config.Length > 0 Then
            File.WriteAllLines("config.ini", config)
        End If
        Return New xlsaccount.F_XLSAccount
    End Function

    Public Function Row(numDoc As Integer, documento As String) As Object()
        Return {New Date(2026, 3, 5), "111", "21", -1, documento, numDoc, "Linha " & numDoc, 1234.5, "D"}
    End Function

    ''' <summary>
    ''' Writes the header row and the given rows to Folha1 of an .xls; dates get a date format and
    ''' Nothing leaves a blank cell.
    ''' </summary>
    Public Function Journal(ParamArray rows As Object()()) As String
        Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook
        Dim sheet = book.CreateSheet("Folha1")
        Dim dateStyle = book.CreateCellStyle()
        dateStyle.DataFormat = 14
        Dim all = {New Object() {"Data", "Conta", "Diário", "Nº Diário", "Documento", "Nº Documento", "Descrição", "Valor", "Natureza"}}.Concat(rows).ToArray()
        For r = 0 To all.Length - 1
            Dim sheetRow = sheet.CreateRow(r)
            For c = 0 To all(r).Length - 1
                Dim cell = sheetRow.CreateCell(c)
                If TypeOf all(r)(c) Is Date Then
                    cell.SetCellValue(CDate(all(r)(c)))
                    cell.CellStyle = dateStyle
                ElseIf TypeOf all(r)(c) Is String Then
                    cell.SetCellValue(CStr(all(r)(c)))
                ElseIf all(r)(c) IsNot Nothing Then
                    cell.SetCellValue(CDbl(all(r)(c)))
                End If
            Next
        Next
        Dim file = Path.Combine(Environment.CurrentDirectory, Path.GetRandomFileName() & ".xls")
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' The lines of the one TXT in the folder.
    ''' </summary>
    Public Function Written(folder As String) As String()
        Return File.ReadAllLines(Directory.GetFiles(folder, "*.txt").Single())
    End Function
End Module

''' <summary>
''' Starts the SQL Server stand-in on a free loopback port with its sample data, as the README does.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable
    Public ReadOnly Instance As String
    Private ReadOnly server As Process

    Public Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        server = Process.Start(New ProcessStartInfo("mono", "SqlServer.exe " & port & " data") With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        server.StandardOutput.ReadLine()
        Instance = "127.0.0.1," & port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub
End Class
