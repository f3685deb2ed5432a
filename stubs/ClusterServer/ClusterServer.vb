' Stand-in for a DX cluster telnet server (what TelnetCluster.vb and sendspot.vb talk to).
' Listens on 127.0.0.1, port from the first argument (default 7300). Each client gets "login: ",
' sends its callsign as the first line and gets "Hello <CALL>, this is ClusterServer". Every line
' "DX <call> <freq> <comment>" goes to all clients (the sender too) as
' "DX de <SENDER>:  <freq>  <CALL>  <comment>  <HHmm>Z" (UTC; freq always has a decimal point).
' Everything received is logged to stdout. Runs until killed.

Module ClusterServer
    Private ReadOnly Clients As New List(Of StreamWriter)

    Sub Main(args As String())
        Dim port As Integer = 7300
        If args.Length > 0 Then port = CInt(args(0))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("ClusterServer listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim peer As String = client.Client.RemoteEndPoint.ToString()
        Dim writer As StreamWriter = Nothing
        Try
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            writer = New StreamWriter(stream, Encoding.ASCII)
            writer.NewLine = vbCrLf
            writer.AutoFlush = True
            Console.WriteLine(peer & " connected")

            writer.Write("login: ")
            Dim login As String = reader.ReadLine()
            If login Is Nothing Then Exit Try
            Console.WriteLine(peer & " < " & login)
            Dim mycall As String = login.Trim().ToUpper()
            SyncLock Clients
                writer.WriteLine("Hello " & mycall & ", this is ClusterServer")
                Clients.Add(writer)
            End SyncLock

            Dim line As String = reader.ReadLine()
            While line IsNot Nothing
                Console.WriteLine(peer & " " & mycall & " < " & line)
                Dim spot As String = SpotLine(mycall, line.Trim())
                If spot <> "" Then Broadcast(spot)
                line = reader.ReadLine()
            End While
        Catch ex As Exception
            Console.WriteLine(peer & " error: " & ex.Message)
        End Try
        SyncLock Clients
            Clients.Remove(writer)
        End SyncLock
        client.Close()
        Console.WriteLine(peer & " disconnected")
    End Sub

    ' "DX <call> <freq> [comment]" becomes the "DX de" line; anything else gives "".
    Private Function SpotLine(spotter As String, line As String) As String
        Dim parts As String() = line.Split(New Char() {" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length < 3 OrElse parts(0).ToUpper() <> "DX" Then Return ""
        Dim freq As Double
        If Not Double.TryParse(parts(2), NumberStyles.Float, CultureInfo.InvariantCulture, freq) Then Return ""
        Dim comment As String = If(parts.Length > 3, parts(3).Trim(), "")
        Return "DX de " & spotter & ":  " & freq.ToString("0.0#", CultureInfo.InvariantCulture) & "  " &
            parts(1).ToUpper() & "  " & comment & "  " & DateTime.UtcNow.ToString("HHmm") & "Z"
    End Function

    Private Sub Broadcast(spot As String)
        Console.WriteLine("> " & spot)
        SyncLock Clients
            For Each w In Clients.ToArray()
                Try
                    w.WriteLine(spot)
                Catch ex As Exception
                    Clients.Remove(w)
                End Try
            Next
        End SyncLock
    End Sub
End Module
