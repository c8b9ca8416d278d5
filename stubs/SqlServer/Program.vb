' SQL Server stand-in: a small replacement for Microsoft SQL Server for this project's tests and runs, not the real thing.
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <database file> [<script file>]")
            Return 2
        End If
        Dim isNew = Not File.Exists(args(1))
        Engine.Db = New SqliteConnection("Data Source=" & args(1) & ";BinaryGUID=False")
        Engine.Db.Open()
        If isNew AndAlso args.Length > 2 Then
            Try
                For Each s In Engine.SplitStatements(File.ReadAllText(args(2)))
                    Using cmd As New SqliteCommand(s, Engine.Db)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            Catch ex As Exception
                Engine.Db.Close()
                File.Delete(args(1))
                Console.Error.WriteLine("script failed: " & ex.Message)
                Return 1
            End Try
        End If
        ' Only connections from the local machine are accepted, while SQL Server can listen on
        ' other addresses.
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Console.Out.Flush()
        Dim spid = 50
        Do
            Try
                Dim client = listener.AcceptTcpClient()
                spid += 1
                Dim c As New Connection(client, spid)
                Dim t As New Thread(AddressOf c.Run) With {.IsBackground = True}
                t.Start()
            Catch ex As Exception
                Console.Error.WriteLine("accept failed: " & ex.Message)
            End Try
        Loop
    End Function
End Module

Class Connection
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private ReadOnly Spid As Integer
    Private PacketSize As Integer = 4096
    Private Tran As Byte() = New Byte(7) {}
    Private Shared TranCount As Long

    Sub New(c As TcpClient, id As Integer)
        Client = c
        Net = c.GetStream()
        Spid = id
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Integer
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Dim reply As Byte()
                Try
                    reply = Handle(type, msg)
                Catch ex As Exception
                    Dim w As New TokenWriter
                    w.Fail(ex.Message)
                    w.Done(&HFD, 2, 0, 0)
                    reply = w.ToArray()
                End Try
                Send(reply)
            Loop
        Catch
        Finally
            Client.Close()
        End Try
    End Sub

    Function ReadFull(buf As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim k = Net.Read(buf, got, n - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    Function ReadMessage(ByRef type As Integer) As Byte()
        Dim ms As New MemoryStream
        Dim h(7) As Byte
        Do
            If Not ReadFull(h, 8) Then Return Nothing
            type = h(0)
            Dim len = h(2) * 256 + h(3) - 8
            If len < 0 Then Return Nothing
            Dim body(len - 1) As Byte
            If Not ReadFull(body, len) Then Return Nothing
            ms.Write(body, 0, len)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Sub Send(data As Byte())
        Dim ms As New MemoryStream
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            ms.Write(New Byte() {4, If(last, 1, 0), (n + 8) >> 8, (n + 8) And 255, Spid >> 8, Spid And 255, id And 255, 0}, 0, 8)
            ms.Write(data, pos, n)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
        Net.Write(ms.GetBuffer(), 0, CInt(ms.Length))
    End Sub

    Function Handle(type As Integer, m As Byte()) As Byte()
        Dim w As New TokenWriter
        Select Case type
            Case &H12
                Return PreLogin()
            Case &H10
                Login(m, w)
            Case 1
                Dim skip = BitConverter.ToInt32(m, 0)
                Return Engine.Exec(Encoding.Unicode.GetString(m, skip, m.Length - skip), New Dictionary(Of String, Object), False)
            Case 3
                Return Rpc(m)
            Case 14
                ' This branch only hands out or echoes a transaction descriptor; nothing in SQLite
                ' is begun, committed or rolled back, unlike SQL Server.
                Dim req = BitConverter.ToUInt16(m, BitConverter.ToInt32(m, 0))
                If req = 5 Then
                    Tran = BitConverter.GetBytes(Interlocked.Increment(TranCount))
                    w.EnvChange(8, Tran, New Byte() {})
                ElseIf req = 7 OrElse req = 8 Then
                    w.EnvChange(If(req = 7, 9, 10), New Byte() {}, Tran)
                End If
                w.Done(&HFD, 0, 0, 0)
            Case 6
                w.Done(&HFD, &H20, 0, 0)
            Case Else
                Throw New NotSupportedException("packet type " & type & " is not supported")
        End Select
        Return w.ToArray()
    End Function

    Function PreLogin() As Byte()
        Dim parts = {New Byte() {11, 0, 12, &H38, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim ms As New MemoryStream
        Dim off = parts.Length * 5 + 1
        For i = 0 To parts.Length - 1
            ms.Write(New Byte() {i, off >> 8, off And 255, 0, parts(i).Length}, 0, 5)
            off += parts(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each p In parts
            ms.Write(p, 0, p.Length)
        Next
        Return ms.ToArray()
    End Function

    Sub Login(m As Byte(), w As TokenWriter)
        Dim size = BitConverter.ToInt32(m, 8)
        ' The user name and password are never read, and the database named here is only echoed
        ' back: every query runs on the one SQLite file given at startup, unlike SQL Server.
        Dim db = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2)
        If db = "" Then db = "master"
        w.EnvChange(1, db, "master")
        w.EnvChange(7, New Byte() {9, 4, &HD0, 0, &H34}, New Byte() {})
        If size >= 512 AndAlso size <= 32767 Then PacketSize = size
        w.EnvChange(4, CStr(PacketSize), "4096")
        Dim t As New TokenWriter
        t.B(1)
        t.Put(New Byte() {&H74, 0, 0, 4})
        t.BStr("Microsoft SQL Server")
        t.Put(New Byte() {11, 0, 12, &H38})
        w.Token(&HAD, t)
        w.Done(&HFD, 0, 0, 0)
    End Sub

    Function Rpc(m As Byte()) As Byte()
        Dim r As New TdsReader(m, BitConverter.ToInt32(m, 0))
        Dim nameLen = r.U16()
        Dim proc = If(nameLen = &HFFFF, CStr(r.U16()), r.Str(nameLen))
        r.U16()
        Dim ps As New List(Of KeyValuePair(Of String, Object))
        While r.Pos < m.Length AndAlso m(r.Pos) < &H80
            Dim name = r.Str(r.U8())
            r.U8()
            ps.Add(New KeyValuePair(Of String, Object)(name, r.Value()))
        End While
        ' Apart from the numbered form also accepted, only sp_executesql runs; SQL Server would
        ' run any other stored procedure that this code refuses with an error.
        If proc <> "10" AndAlso Not proc.ToLowerInvariant().EndsWith("sp_executesql") Then
            Throw New NotSupportedException("stored procedure " & proc & " is not supported")
        End If
        Dim args As New Dictionary(Of String, Object)
        For i = 2 To ps.Count - 1
            args(ps(i).Key) = ps(i).Value
        Next
        Return Engine.Exec(CStr(ps(0).Value), args, True)
    End Function
End Class
