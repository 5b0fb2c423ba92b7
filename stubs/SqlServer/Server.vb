''' <summary>
''' Stand-in for the ERP's Microsoft SQL Server, which cannot run here. It listens on a loopback
''' port and speaks the part of TDS 7.4 that System.Data.SqlClient uses for XLSAccount: PRELOGIN
''' without encryption, LOGIN7, SQL batches and sp_executesql calls. It runs a SELECT of columns
''' from db.dbo.table, with an optional WHERE, on the data folder, where each database is one
''' DataSet XML file with its schema.
''' Usage: mono SqlServer.exe PORT DATAFOLDER
''' </summary>
Module Server
    Private Const PacketSize As Integer = 4096
    ' SQL_Latin1_General_CP1_CI_AS
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private dataFolder As String

    Sub Main(args As String())
        dataFolder = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1," & args(0) & " with the databases in " & dataFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim type As Byte
                Dim message As Byte() = ReadMessage(stream, type)
                While message IsNot Nothing
                    Select Case type
                        Case &H12
                            ' PRELOGIN: version 16.0, encryption not supported, instance ok, no MARS.
                            Send(stream, New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2, 0, 0})
                        Case &H10
                            Send(stream, Login(message))
                        Case 1
                            Dim headers As Integer = BitConverter.ToInt32(message, 0)
                            Send(stream, Execute(Encoding.Unicode.GetString(message, headers, message.Length - headers)))
                        Case 3
                            Send(stream, Execute(ExecuteSql(message)))
                    End Select
                    message = ReadMessage(stream, type)
                End While
            End Using
        Catch ex As IOException
            ' The client went away.
        End Try
    End Sub

    ''' <summary>
    ''' One request: the packets up to the one marked end of message, without their headers.
    ''' </summary>
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(stream, header) Then
                Return Nothing
            End If
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExactly(stream, body) Then
                Return Nothing
            End If
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadExactly(stream As Stream, buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim count As Integer = stream.Read(buffer, done, buffer.Length - done)
            If count = 0 Then
                Return False
            End If
            done += count
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a reply as tabular result packets, the last one marked end of message.
    ''' </summary>
    Private Sub Send(stream As Stream, data As Byte())
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            stream.Write(New Byte() {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, 1, 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size
        Loop Until offset = data.Length
    End Sub

    ''' <summary>
    ''' Accepts any login: LOGINACK for TDS 7.4, the database, collation and packet size, DONE.
    ''' </summary>
    Private Function Login(message As Byte()) As Byte()
        Dim database As String = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2)
        Dim name As String = "SQL Server stand-in"
        Dim tokens As New MemoryStream
        Dim w As New BinaryWriter(tokens)
        w.Write(CByte(&HAD))
        w.Write(CUShort(10 + name.Length * 2))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, 4})
        WriteName(w, name)
        w.Write(New Byte() {16, 0, 0, 0})
        EnvChange(w, 1, database, "master")
        w.Write(New Byte() {&HE3, 8, 0, 7, 5})
        w.Write(Collation)
        w.Write(CByte(0))
        EnvChange(w, 4, PacketSize.ToString(), PacketSize.ToString())
        WriteDone(w, 0, 0)
        Return tokens.ToArray()
    End Function

    ''' <summary>
    ''' An sp_executesql call as one statement: its @parameters become quoted literals.
    ''' </summary>
    Private Function ExecuteSql(message As Byte()) As String
        Dim p As Integer = BitConverter.ToInt32(message, 0)
        If BitConverter.ToUInt16(message, p) <> &HFFFF OrElse BitConverter.ToUInt16(message, p + 2) <> 10 Then
            Return "exec: only sp_executesql is served"
        End If
        p += 6
        Dim statement As String = Nothing
        Dim literals As New Dictionary(Of String, String)
        While p < message.Length
            Dim name As String = Encoding.Unicode.GetString(message, p + 1, message(p) * 2)
            p += 2 + message(p) * 2
            If message(p) <> &HE7 Then
                Return "exec: only NVARCHAR parameters are served"
            End If
            Dim length As Integer = BitConverter.ToUInt16(message, p + 8)
            Dim value As String = If(length = &HFFFF, Nothing, Encoding.Unicode.GetString(message, p + 10, length))
            p += 10 + If(length = &HFFFF, 0, length)
            If statement Is Nothing Then
                statement = value
            ElseIf name.Length > 0 Then
                literals(name) = If(value Is Nothing, "NULL", "'" & value.Replace("'", "''") & "'")
            End If
        End While
        Return Regex.Replace(statement, "@\w+", Function(m) If(literals.ContainsKey(m.Value), literals(m.Value), m.Value))
    End Function

    ''' <summary>
    ''' The rows of a SELECT, or an ERROR token with the reason it cannot be served.
    ''' </summary>
    Private Function Execute(sql As String) As Byte()
        Dim tokens As New MemoryStream
        Dim w As New BinaryWriter(tokens)
        Try
            Dim query As Match = Regex.Match(sql, "^\s*select\s+(?<columns>.+?)\s+from\s+\[?(?<database>[^\]\s.]+)\]?\.dbo\.\[?(?<table>\w+)\]?(\s+where\s+(?<where>.+?))?\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not query.Success Then
                Throw New InvalidOperationException("This stand-in serves only SELECT columns FROM db.dbo.table [WHERE ...], not: " & sql)
            End If
            Dim file As String = Directory.GetFiles(dataFolder, "*.xml").FirstOrDefault(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), query.Groups("database").Value, StringComparison.OrdinalIgnoreCase))
            If file Is Nothing Then
                Throw New InvalidOperationException("Database '" & query.Groups("database").Value & "' does not exist. Make sure that the name is entered correctly.")
            End If
            Dim data As New DataSet
            data.ReadXml(file)
            Dim table As DataTable = data.Tables(query.Groups("table").Value)
            If table Is Nothing Then
                Throw New InvalidOperationException("Invalid object name '" & query.Groups("table").Value & "'.")
            End If
            Dim columns As New List(Of DataColumn)
            For Each name As String In query.Groups("columns").Value.Split(","c)
                If Not table.Columns.Contains(name.Trim(" "c, "["c, "]"c)) Then
                    Throw New InvalidOperationException("Invalid column name '" & name.Trim() & "'.")
                End If
                columns.Add(table.Columns(name.Trim(" "c, "["c, "]"c)))
            Next
            ' The WHERE text is evaluated as a DataTable.Select filter expression, whose syntax
            ' differs from T-SQL, so only conditions valid in both work alike.
            Dim rows As DataRow() = table.Select(query.Groups("where").Value)

            w.Write(CByte(&H81))
            w.Write(CUShort(columns.Count))
            For Each column As DataColumn In columns
                w.Write(0)
                w.Write(CUShort(1))
                ' Only Integer columns keep a numeric type (a 4-byte INTN). Every other column,
                ' dates and decimals included, is described and sent as NVARCHAR text, unlike SQL
                ' Server, which sends each column in its own type.
                If column.DataType Is GetType(Integer) Then
                    w.Write(New Byte() {&H26, 4})
                Else
                    w.Write(CByte(&HE7))
                    w.Write(CUShort(8000))
                    w.Write(Collation)
                End If
                WriteName(w, column.ColumnName)
            Next
            For Each row As DataRow In rows
                w.Write(CByte(&HD1))
                For Each column As DataColumn In columns
                    If column.DataType Is GetType(Integer) Then
                        w.Write(CByte(If(row.IsNull(column), 0, 4)))
                        If Not row.IsNull(column) Then w.Write(CInt(row(column)))
                    ElseIf row.IsNull(column) Then
                        w.Write(CUShort(&HFFFF))
                    Else
                        Dim text As Byte() = Encoding.Unicode.GetBytes(row(column).ToString())
                        w.Write(CUShort(text.Length))
                        w.Write(text)
                    End If
                Next
            Next
            WriteDone(w, &H10, rows.Length)
        Catch ex As Exception
            tokens.SetLength(0)
            Dim text As Byte() = Encoding.Unicode.GetBytes(ex.Message)
            w.Write(CByte(&HAA))
            w.Write(CUShort(14 + text.Length))
            ' Every failure is reported as error 50000 with state 1 and class 16, unlike SQL
            ' Server, which gives each error its own number (for example, for an invalid object
            ' name).
            w.Write(50000)
            w.Write(New Byte() {1, 16})
            w.Write(CUShort(ex.Message.Length))
            w.Write(text)
            w.Write(New Byte() {0, 0})
            w.Write(1)
            WriteDone(w, 2, 0)
        End Try
        Return tokens.ToArray()
    End Function

    Private Sub WriteName(w As BinaryWriter, name As String)
        w.Write(CByte(name.Length))
        w.Write(Encoding.Unicode.GetBytes(name))
    End Sub

    Private Sub EnvChange(w As BinaryWriter, type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + (newValue.Length + oldValue.Length) * 2))
        w.Write(type)
        WriteName(w, newValue)
        WriteName(w, oldValue)
    End Sub

    Private Sub WriteDone(w As BinaryWriter, status As UShort, count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(&HC1))
        w.Write(count)
    End Sub
End Module
