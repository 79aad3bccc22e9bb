' Stand-in for Microsoft SQL Server, which cannot be had here: a small TDS server on 127.0.0.1
' that speaks enough of the protocol for Mono's SqlClient (pre-login without encryption, login,
' SQL batches, begin/commit/rollback) and hands each statement on to SQLite, one file
' <data folder>/<database name>.db per database. The login's Kerberos bytes are not checked.
' Usage: mono SqlServer.exe <data folder> [port]
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

''' <summary>
''' Accepts connections on the loopback address, on the port given or 1433, and serves each on its
''' own background thread. Serve reads one whole request at a time through ReadMessage, writes the
''' reply tokens into a BinaryWriter over a fresh MemoryStream, and Send splits that buffer into
''' packets. The SQLite connection opened at login is kept per client and used by every later batch
''' and transaction request.
''' </summary>
Module TdsServer

    Private DataFolder As String

    Sub Main(ByVal args As String())
        DataFolder = args(0)
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, If(args.Length > 1, CInt(args(1)), 1433))
        listener.Start()
        Do
            Dim client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ''' <summary>Answers one client until it goes away; its open transaction dies with its SQLite connection.</summary>
    Private Sub Serve(ByVal client As Net.Sockets.TcpClient)
        Dim s As Stream = client.GetStream()
        Dim db As SqliteConnection = Nothing
        Dim data As Byte() = Nothing
        Dim transaction As Long = 0
        Try
            Do
                Dim type As Integer = ReadMessage(s, data)
                Dim w As New BinaryWriter(New MemoryStream)
                Select Case type
                    Case -1
                        Exit Do
                    Case &H12 ' PRELOGIN: version 16, encryption not supported, no MARS
                        w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2, 0, 0})
                    Case &H10 ' LOGIN7
                        Dim name As String = Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, 68), BitConverter.ToUInt16(data, 70) * 2)
                        Dim file As String = Path.Combine(DataFolder, name & ".db")
                        If Not IO.File.Exists(file) Then
                            WriteError(w, 4060, 11, "Cannot open database """ & name & """ requested by the login. The login failed.")
                            Send(s, w)
                            Exit Do
                        End If
                        db = New SqliteConnection("Data Source=" & file)
                        db.Open()
                        WriteEnvChange(w, 1, BVarChar(name), BVarChar(""))
                        Dim program As Byte() = BVarChar("SqlServer")
                        w.Write(CByte(&HAD))
                        w.Write(CShort(10 + program.Length))
                        w.Write(New Byte() {1, &H74, 0, 0, 4})
                        w.Write(program)
                        w.Write(New Byte() {16, 0, 0, 0})
                        WriteDone(w, 0, 0)
                    Case 1 ' SQL batch, after its ALL_HEADERS
                        Dim headers As Integer = BitConverter.ToInt32(data, 0)
                        Try
                            RunBatch(w, db, Encoding.Unicode.GetString(data, headers, data.Length - headers))
                        Catch ex As SqliteException
                            ' Every SQLite failure is reported as error 50000, severity 16,
                            ' whereas SQL Server reports each kind of failure under its own error
                            ' number.
                            WriteError(w, 50000, 16, ex.Message)
                        End Try
                    Case &HE ' transaction manager request: 5 begin, 7 commit, 8 rollback
                        Dim request As Integer = BitConverter.ToUInt16(data, BitConverter.ToInt32(data, 0))
                        If request = 5 Then transaction += 1
                        Dim descriptor As Byte() = New Byte() {8}.Concat(BitConverter.GetBytes(transaction)).ToArray()
                        If request = 5 Then
                            Execute(db, "BEGIN")
                            WriteEnvChange(w, 8, descriptor, New Byte() {0})
                        ElseIf request = 7 OrElse request = 8 Then
                            Execute(db, If(request = 7, "COMMIT", "ROLLBACK"))
                            WriteEnvChange(w, If(request = 7, 9, 10), New Byte() {0}, descriptor)
                        End If
                        WriteDone(w, 0, 0)
                    Case 6 ' attention
                        WriteDone(w, &H20, 0)
                End Select
                ' A message type not handled above, such as an RPC request, gets an empty reply
                ' here, whereas SQL Server executes RPC requests.
                Send(s, w)
            Loop
        Catch ex As Exception
            ' A client that breaks off or sends what this stand-in does not know is dropped.
        Finally
            If db IsNot Nothing Then db.Close()
            client.Close()
        End Try
    End Sub

    Private Sub Execute(ByVal db As SqliteConnection, ByVal sql As String)
        Using cmd As New SqliteCommand(sql, db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the statements and writes their rows: whole numbers as int (bigint when one does not
    ''' fit), everything else as nvarchar; a SQLite error becomes a SQL error with its text.
    ''' </summary>
    Private Sub RunBatch(ByVal w As BinaryWriter, ByVal db As SqliteConnection, ByVal sql As String)
        Dim rows As New List(Of Object())
        Dim names As String(), types As Type()
        ' Only the batch's first result set is read and returned, whereas SQL Server returns every
        ' result set a batch produces.
        Using r As SqliteDataReader = New SqliteCommand(sql, db).ExecuteReader()
            names = Enumerable.Range(0, r.FieldCount).Select(Function(i) r.GetName(i)).ToArray()
            types = Enumerable.Range(0, r.FieldCount).Select(Function(i) r.GetFieldType(i)).ToArray()
            While r.Read()
                Dim values(r.FieldCount - 1) As Object
                r.GetValues(values)
                rows.Add(values)
            End While
            If names.Length = 0 Then
                WriteDone(w, If(r.RecordsAffected < 0, 0, &H10), Math.Max(r.RecordsAffected, 0))
                Return
            End If
        End Using
        Dim sizes(names.Length - 1) As Integer ' 0 for nvarchar, else the bytes of the int
        w.Write(CByte(&H81))
        w.Write(CShort(names.Length))
        For i As Integer = 0 To names.Length - 1
            Dim column As Integer = i
            Dim values As IEnumerable(Of Object) = rows.Select(Function(row) row(column)).Where(Function(v) v IsNot DBNull.Value)
            If values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte) AndAlso (values.Any() OrElse types(i) Is GetType(Long) OrElse types(i) Is GetType(Integer)) Then
                sizes(i) = If(values.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), 4, 8)
            End If
            w.Write(0)
            w.Write(CShort(9))
            If sizes(i) > 0 Then
                w.Write(New Byte() {&H26, CByte(sizes(i))})
            Else
                w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            End If
            w.Write(BVarChar(names(i)))
        Next
        For Each row As Object() In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To row.Length - 1
                If row(i) Is DBNull.Value Then
                    w.Write(If(sizes(i) > 0, New Byte() {0}, New Byte() {&HFF, &HFF}))
                ElseIf sizes(i) = 4 Then
                    w.Write(CByte(4))
                    w.Write(CInt(row(i)))
                ElseIf sizes(i) = 8 Then
                    w.Write(CByte(8))
                    w.Write(CLng(row(i)))
                Else
                    Dim text As Byte() = Encoding.Unicode.GetBytes(CStr(row(i)))
                    w.Write(CShort(text.Length))
                    w.Write(text)
                End If
            Next
        Next
        WriteDone(w, &H10, rows.Count)
    End Sub

    Private Function BVarChar(ByVal text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Private Sub WriteEnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        w.Write(CByte(&HE3))
        w.Write(CShort(1 + newValue.Length + oldValue.Length))
        w.Write(type)
        w.Write(newValue)
        w.Write(oldValue)
    End Sub

    Private Sub WriteDone(ByVal w As BinaryWriter, ByVal status As Integer, ByVal count As Long)
        w.Write(CByte(&HFD))
        w.Write(CShort(status))
        w.Write(CShort(0))
        w.Write(count)
    End Sub

    ''' <summary>Writes an ERROR token and the DONE that ends the request with it.</summary>
    Private Sub WriteError(ByVal w As BinaryWriter, ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        Dim text As Byte() = Encoding.Unicode.GetBytes(message)
        Dim server As Byte() = BVarChar("SqlServer")
        w.Write(CByte(&HAA))
        w.Write(CShort(4 + 1 + 1 + 2 + text.Length + server.Length + 1 + 4))
        w.Write(number)
        w.Write(CByte(1))
        w.Write(severity)
        w.Write(CShort(message.Length))
        w.Write(text)
        w.Write(server)
        w.Write(CByte(0))
        w.Write(1)
        WriteDone(w, 2, 0)
    End Sub

    ''' <summary>Reads one whole message, all its packets; returns its type, or -1 when the client has gone.</summary>
    Private Function ReadMessage(ByVal s As Stream, ByRef data As Byte()) As Integer
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(s, header) Then Return -1
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(s, body) Then Return -1
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        data = message.ToArray()
        Return header(0)
    End Function

    Private Function ReadFull(ByVal s As Stream, ByVal buffer As Byte()) As Boolean
        Dim got As Integer = 0
        While got < buffer.Length
            Dim n As Integer = s.Read(buffer, got, buffer.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends the reply in packets of type 4 of at most 4096 bytes.</summary>
    Private Sub Send(ByVal s As Stream, ByVal w As BinaryWriter)
        Dim data As Byte() = CType(w.BaseStream, MemoryStream).ToArray()
        Dim pos As Integer = 0, id As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, data.Length - pos)
            s.Write(New Byte() {4, If(pos + n >= data.Length, 1, 0), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(id And 255), 0}, 0, 8)
            s.Write(data, pos, n)
            pos += n
            id += 1
        Loop While pos < data.Length
    End Sub

End Module
