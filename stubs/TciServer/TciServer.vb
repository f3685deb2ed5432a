' Stand-in for the SDR program that serves TCI (text messages "name:arg1,arg2,...;" over a
' WebSocket) to the logbook. Listens on 127.0.0.1, port = first argument (default 50001).
' On connect it sends, one WebSocket text frame each: the device name, VFO A and B of receiver 0,
' the modulation and split state of receiver 0, then "ready;". Every message a client sends is
' logged to stdout as "<< text". Lines read from stdin, and lines appended to the file named by
' the second argument (if any), go to all clients as they are ("-> line"); vfo, modulation and
' split_enable lines also update the kept state that later clients get on connect.
Imports System.Security.Cryptography

Module TciServer
    Private ReadOnly Clients As New List(Of NetworkStream)
    ' Kept state: key ("vfo:0,0", "modulation:0", ...) -> the full message; sent in this order.
    Private ReadOnly State As New List(Of KeyValuePair(Of String, String))

    Sub Main(args As String())
        Dim port As Integer = 50001
        If args.Length > 0 Then port = CInt(args(0))
        UpdateState("device:SunSDR2PRO;")
        UpdateState("vfo:0,0,14074000;")
        UpdateState("vfo:0,1,14076000;")
        UpdateState("modulation:0,usb;")
        UpdateState("split_enable:0,false;")

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("TCI stand-in listening on ws://127.0.0.1:" & port)

        Dim stdinThread As New Thread(AddressOf ReadStdin)
        stdinThread.IsBackground = True
        stdinThread.Start()
        If args.Length > 1 Then
            Dim fileThread As New Thread(AddressOf WatchFile)
            fileThread.IsBackground = True
            fileThread.Start(args(1))
        End If

        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(AddressOf ServeClient)
            t.IsBackground = True
            t.Start(client)
        Loop
    End Sub

    ' The key under which a message is kept, or Nothing for messages that are not state.
    Private Function StateKey(msg As String) As String
        Dim colon As Integer = msg.IndexOf(":")
        If colon < 0 Then Return Nothing
        Dim name As String = msg.Substring(0, colon)
        Dim parts() As String = msg.Substring(colon + 1).TrimEnd(";"c).Split(","c)
        Select Case name
            Case "device"
                Return name
            Case "vfo"
                If parts.Length = 3 Then Return name & ":" & parts(0) & "," & parts(1)
            Case "modulation", "split_enable"
                If parts.Length = 2 Then Return name & ":" & parts(0)
        End Select
        Return Nothing
    End Function

    Private Sub UpdateState(msg As String)
        Dim key As String = StateKey(msg)
        If key Is Nothing Then Exit Sub
        SyncLock State
            Dim i As Integer = State.FindIndex(Function(p) p.Key = key)
            If i >= 0 Then
                State(i) = New KeyValuePair(Of String, String)(key, msg)
            Else
                State.Add(New KeyValuePair(Of String, String)(key, msg))
            End If
        End SyncLock
    End Sub

    ' A line from stdin or the watched file: kept if it is state, then sent to every client.
    Private Sub HandleLine(line As String)
        line = line.Trim()
        If line = "" Then Exit Sub
        UpdateState(line)
        Console.WriteLine("-> " & line)
        Dim targets As List(Of NetworkStream)
        SyncLock Clients
            targets = New List(Of NetworkStream)(Clients)
        End SyncLock
        For Each s In targets
            SendFrame(s, 1, Encoding.UTF8.GetBytes(line))
        Next
    End Sub

    Private Sub ReadStdin()
        Try
            Dim line As String = Console.In.ReadLine()
            Do While line IsNot Nothing
                HandleLine(line)
                line = Console.In.ReadLine()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ' Polls the file for appended lines; it starts at the file's current end.
    Private Sub WatchFile(pathObj As Object)
        Dim path As String = CStr(pathObj)
        Dim pos As Long = 0
        If File.Exists(path) Then pos = New FileInfo(path).Length
        Dim pending As String = ""
        Do
            Try
                If File.Exists(path) Then
                    Using fs As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                        If fs.Length < pos Then pos = 0
                        If fs.Length > pos Then
                            fs.Seek(pos, SeekOrigin.Begin)
                            Dim buf(CInt(fs.Length - pos) - 1) As Byte
                            Dim n As Integer = fs.Read(buf, 0, buf.Length)
                            pos += n
                            pending &= Encoding.UTF8.GetString(buf, 0, n)
                            Dim nl As Integer = pending.IndexOf(vbLf)
                            Do While nl >= 0
                                HandleLine(pending.Substring(0, nl))
                                pending = pending.Substring(nl + 1)
                                nl = pending.IndexOf(vbLf)
                            Loop
                        End If
                    End Using
                End If
            Catch ex As Exception
                Console.WriteLine("watch " & path & ": " & ex.Message)
            End Try
            Thread.Sleep(200)
        Loop
    End Sub

    Private Sub ServeClient(clientObj As Object)
        Dim client As TcpClient = CType(clientObj, TcpClient)
        Dim s As NetworkStream = client.GetStream()
        Try
            If Not Handshake(s) Then
                client.Close()
                Exit Sub
            End If
            Console.WriteLine("client connected")
            ' The client parses every received frame as one message, so each goes in its own frame.
            SyncLock State
                For Each p In State
                    SendFrame(s, 1, Encoding.UTF8.GetBytes(p.Value))
                Next
                SendFrame(s, 1, Encoding.UTF8.GetBytes("ready;"))
                SyncLock Clients
                    Clients.Add(s)
                End SyncLock
            End SyncLock
            ReadFrames(s)
        Catch ex As Exception
        End Try
        SyncLock Clients
            Clients.Remove(s)
        End SyncLock
        client.Close()
        Console.WriteLine("client disconnected")
    End Sub

    ' Reads the HTTP upgrade request and answers 101 with Sec-WebSocket-Accept.
    Private Function Handshake(s As NetworkStream) As Boolean
        Dim req As New StringBuilder()
        Do Until req.ToString().EndsWith(vbCrLf & vbCrLf)
            Dim b As Integer = s.ReadByte()
            If b < 0 OrElse req.Length > 8192 Then Return False
            req.Append(ChrW(b))
        Loop
        Dim key As String = Nothing
        For Each line In req.ToString().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If line.StartsWith("Sec-WebSocket-Key:", StringComparison.OrdinalIgnoreCase) Then
                key = line.Substring(18).Trim()
            End If
        Next
        If key Is Nothing Then Return False
        Dim hash() As Byte
        Using sha As SHA1 = SHA1.Create()
            hash = sha.ComputeHash(Encoding.ASCII.GetBytes(key & "258EAFA5-E914-47DA-95CA-C5AB0DC85B11"))
        End Using
        Dim resp As String = "HTTP/1.1 101 Switching Protocols" & vbCrLf &
            "Upgrade: websocket" & vbCrLf & "Connection: Upgrade" & vbCrLf &
            "Sec-WebSocket-Accept: " & Convert.ToBase64String(hash) & vbCrLf & vbCrLf
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(resp)
        s.Write(bytes, 0, bytes.Length)
        Return True
    End Function

    ' Client frames are masked; text (possibly fragmented) is logged, ping answered, close ends.
    Private Sub ReadFrames(s As NetworkStream)
        Dim message As New MemoryStream()
        Do
            Dim head() As Byte = ReadExact(s, 2)
            Dim fin As Boolean = (head(0) And &H80) <> 0
            Dim opcode As Integer = head(0) And &HF
            Dim len As Long = head(1) And &H7F
            If len = 126 Then
                Dim l() As Byte = ReadExact(s, 2)
                len = (CLng(l(0)) << 8) Or l(1)
            ElseIf len = 127 Then
                Dim l() As Byte = ReadExact(s, 8)
                len = 0
                For i = 0 To 7
                    len = (len << 8) Or l(i)
                Next
            End If
            Dim mask() As Byte = If((head(1) And &H80) <> 0, ReadExact(s, 4), Nothing)
            Dim payload() As Byte = ReadExact(s, CInt(len))
            If mask IsNot Nothing Then
                For i = 0 To payload.Length - 1
                    payload(i) = payload(i) Xor mask(i Mod 4)
                Next
            End If
            Select Case opcode
                Case 0, 1, 2
                    message.Write(payload, 0, payload.Length)
                    If fin Then
                        Console.WriteLine("<< " & Encoding.UTF8.GetString(message.ToArray()))
                        message.SetLength(0)
                    End If
                Case 8
                    SendFrame(s, 8, payload)
                    Exit Sub
                Case 9
                    SendFrame(s, 10, payload)
            End Select
        Loop
    End Sub

    Private Function ReadExact(s As NetworkStream, count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim got As Integer = 0
        Do While got < count
            Dim n As Integer = s.Read(buf, got, count - got)
            If n <= 0 Then Throw New IOException("connection closed")
            got += n
        Loop
        Return buf
    End Function

    ' Server frames are unmasked and unfragmented.
    Private Sub SendFrame(s As NetworkStream, opcode As Integer, payload() As Byte)
        Dim frame As New MemoryStream()
        frame.WriteByte(CByte(&H80 Or opcode))
        If payload.Length < 126 Then
            frame.WriteByte(CByte(payload.Length))
        ElseIf payload.Length < 65536 Then
            frame.WriteByte(126)
            frame.WriteByte(CByte(payload.Length >> 8))
            frame.WriteByte(CByte(payload.Length And &HFF))
        Else
            frame.WriteByte(127)
            For i = 7 To 0 Step -1
                frame.WriteByte(CByte((CLng(payload.Length) >> (8 * i)) And &HFF))
            Next
        End If
        frame.Write(payload, 0, payload.Length)
        Try
            SyncLock s
                s.Write(frame.ToArray(), 0, CInt(frame.Length))
            End SyncLock
        Catch ex As Exception
            SyncLock Clients
                Clients.Remove(s)
            End SyncLock
        End Try
    End Sub

End Module
