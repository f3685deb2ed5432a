' Connects to a telnet DX cluster, logs in, watches the link and scans incoming text for spots of
' the user's own callsign. Start resets the state flags and runs nested connect loops. Each
' attempt opens a TcpClient, waits for a "login:" prompt, sends the user name and then waits for a
' "Hello" welcome, which sets connected. Once connected, a monitor task polls the socket for a
' peer close, and a listener task drains incoming bytes every 100 ms. Connect errors and detected
' closes call StopTelnet and start Form1's reconnect timer, and a successful login stops it.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions

Public Class TelnetCluster
    Public TelnetClient As System.Net.Sockets.TcpClient
    Public ThisStream As NetworkStream

    Public receivedspot As Boolean 'do we just have received a spot?
    Private user As String
    Private telnetUser As String
    ''' <summary>
    ''' Set True only by WaitForStringAsync on seeing "Hello"; cleared by StopTelnet and the error
    ''' paths. The monitor and listener loops both stop once it is False.
    ''' </summary>
    Public connected As Boolean
    ''' <summary>
    ''' Reset by Start; in this class it is otherwise only written into the listener's error log.
    ''' </summary>
    Public disconnectrequested As Boolean = False
    ''' <summary>
    ''' Cleared on every successful login.
    ''' </summary>
    Public TelnetManuallyStopped As Boolean = False
    ''' <summary>
    ''' Set when a connect attempt throws. It ends both connect loops until Start clears it, so
    ''' further retries come from the reconnect timer.
    ''' </summary>
    Private connectionexception As Boolean
    Private WithEvents fadeTimer As New System.Windows.Forms.Timer


    Public Sub Initialize()
    End Sub
    ''' <summary>
    ''' Closes the client only if one was ever created. The field keeps the closed instance, and
    ''' clearing connected makes the monitor and listener loops end on their next check.
    ''' </summary>
    Public Sub StopTelnet()
        If TelnetClient IsNot Nothing Then
            connected = False
            TelnetClient.Close()
            Form1.writeConnStatus("error", "closed", "Telnet")
        End If
    End Sub


    ''' <summary>
    ''' Sends one line as ASCII with CRLF appended. When log is False, the debug log shows asterisks
    ''' instead of the text. Any write failure closes the connection and starts the reconnect timer.
    ''' </summary>
    Public Sub SendData(data As String, log As Boolean)
        Try
            If log Then
                Logger.WriteDebug("TelnetCluster: SendData: " & data, 0)
            Else
                Logger.WriteDebug("TelnetCluster: SendData: *******", 0)
            End If

            Dim msg As Byte() = Encoding.ASCII.GetBytes(data & vbCrLf)
            ThisStream.Write(msg, 0, msg.Length)
        Catch ex As Exception
            Form1.writeConnStatus("error", "TelnetCluster: Error writing to cluster!", "Telnet")
            connected = False
            ' The inner Try keeps a failure while closing from escaping the handler before the
            ' timer is started.
            Try
                StopTelnet()
            Catch exInner As Exception

            End Try
            Logger.WriteDebug("TelnetCluster: SendData() stopping telnetPing and starting TimerReconnectTelnet", 0)
            Form1.TimerReconnectTelnet.Start()
        End Try
    End Sub
    Public Sub startTelnetListener()
        Logger.WriteDebug("TelnetCluster: start listener. waiting for async tcpListenerPassive", 0)
        ' tcpListenerPassive runs synchronously up to its first Await. Wait(1) then blocks for at
        ' most 1 ms, so the listener keeps running after this returns.
        tcpListenerPassive().Wait(1)
    End Sub

    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it. The flags are reset first because any of
    ''' them left set would skip the connect loop entirely.
    ''' </summary>
    Public Async Sub Start()
        connected = False
        disconnectrequested = False
        connectionexception = False
        Dim cts = New CancellationTokenSource
        ' The 3 s budget is only checked between attempts. A single attempt has its own 6 s token,
        ' so Start can run longer than 3 s before giving up.
        cts.CancelAfter(3000)
        Await InitializeTelnetAsync(cts.Token)

        If connected = True Then
            startTelnetListener()
        Else
            Logger.WriteDebug("Error on login/connect. Pls check user/password and connection!", 2)
        End If

    End Sub
    Private Async Function InitializeTelnetAsync(ByVal ct As CancellationToken) As Task
        Logger.WriteDebug("TelnetCluster: InitializeTelnetAsync", 0)

        ' Retries until the outer token expires, a login succeeds, or an attempt throws and sets
        ' connectionexception.
        Do While Not ct.IsCancellationRequested And Not connected And Not connectionexception
            Dim cts = New CancellationTokenSource
            cts.CancelAfter(6000)
            Await TelnetConnectAsync(cts.Token)

        Loop
        Logger.WriteDebug("TelnetCluster: InitializeTelnetAsync: cts canceled after 3000ms", 1)
    End Function
    Private Async Function TelnetConnectAsync(ByVal ct As CancellationToken) As Task
        Logger.WriteDebug("TelnetCluster: TelnetConnectAsync-Task", 0)

        Do While Not ct.IsCancellationRequested And Not connected And Not connectionexception
            ' Per-attempt token shared by both WaitForStringAsync calls below, so the login prompt
            ' and the welcome together must arrive within 6 s.
            Dim cts = New CancellationTokenSource
            cts.CancelAfter(6000)
            Try


                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() Begin async connect", 0)
                Dim host As String = Form1.telnethost
                Dim port As String = Form1.telnetport
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() host=" & host, 0)

                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() port=" & port, 0)
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() Connecting to " & host & ":" & port & " ...", 0)
                telnetUser = Form1.telnetuser
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() telnet user=" & telnetUser, 0)


                ' Each attempt gets a fresh TcpClient. The 4 s timeouts apply to synchronous
                ' socket calls, such as the listener's Read and SendData's Write.
                TelnetClient = New TcpClient
                TelnetClient.ReceiveTimeout = 4000
                TelnetClient.SendTimeout = 4000
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() TCPClient created", 0)
                ' CInt throws on a non-numeric port, which lands in the general handler below like
                ' any other connect failure.
                Await TelnetClient.ConnectAsync(host, CInt(port))
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() TCPClient connected", 1)
                ThisStream = TelnetClient.GetStream()

                ' When the token runs out, WaitForStringAsync closes the connection, which ends a
                ' read that is still waiting.
                Await WaitForStringAsync(cts.Token, "login:")

                SendData(telnetUser, True)
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() login-string received, callsign " & telnetUser & " sent", 0)

                ' connected is set inside WaitForStringAsync. If the token expires first without
                ' "Hello", the loop makes another attempt while the outer token still allows it.
                Await WaitForStringAsync(cts.Token, "Hello")

                Form1.writeConnStatus("running", "TelnetCluster: connected " & host & ":" & port, "Telnet")
                'did we have an manual stop earlier and are reconnecting?
                TelnetManuallyStopped = False
                If Form1.TimerReconnectTelnet.Enabled Then
                    Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() TimerReconnectTelnet stopped", 0)
                    Form1.TimerReconnectTelnet.Stop()
                End If
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() starting MonitorConnectionAsync", 0)
                ' Not awaited, so the monitor keeps running in the background after this method
                ' returns.
                MonitorConnectionAsync()

            Catch ex As OperationCanceledException
                MsgBox("cancel on connect")
            Catch ex As Exception
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() error on connect. ex=" & ex.Message, 2)
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() error on connect. ex=" & ex.StackTrace, 2)
                Form1.writeConnStatus("error", "Error connection to Telnet-Cluster " & Form1.telnethost & ":" & Form1.telnetport, "Telnet")
                ' Setting this ends the loop here and the one in InitializeTelnetAsync, so retries
                ' come only from the reconnect timer.
                connectionexception = True
                connected = False
                Logger.WriteDebug("TelnetCluster: TelnetConnectAsync() error on connect. Firing up TimerReconnectTelnet", 0)
                If Not Form1.TimerReconnectTelnet.Enabled Then
                    Form1.TimerReconnectTelnet.Start()
                End If

            End Try


        Loop
    End Function
    Private Async Function MonitorConnectionAsync() As Task
        Try
            While connected

                ' Warten und den Socket-Zustand überprüfen
                Await Task.Delay(500)

                ' Poll waits up to 1,000,000 microseconds (1 s). A socket that is readable with
                ' zero bytes available is what a closed peer reports, and the peek below confirms
                ' it.
                Dim peerClosed As Boolean = Await Task.Run(
                    Function()
                        ' Poll mit einer Zeitüberschreitung von 1 Sekunde
                        ' Verfügbare Daten prüfen, um aktive Verbindung sicherzustellen
                        Return TelnetClient.Client.Poll(1000000, SelectMode.SelectRead) AndAlso TelnetClient.Available = 0
                    End Function)

                If peerClosed Then
                    Dim buffer(1) As Byte
                    ' A zero-byte read confirms the peer closed the connection gracefully. The peek
                    ' leaves any data that arrived meanwhile to the listener.
                    Dim bytesRead As Integer = Await Task.Run(Function() TelnetClient.Client.Receive(buffer, 0, 1, SocketFlags.Peek))
                    If bytesRead = 0 Then
                        Logger.WriteDebug("MonitorConnectionAsync: Connection lost", 2)
                        StopTelnet()
                        connected = False
                        Logger.WriteDebug("TelnetCluster: MonitorConnectionAsync(). Firing up TimerReconnectTelnet", 2)

                        If Not Form1.TimerReconnectTelnet.Enabled Then
                            ' Invoke runs the timer start on the form's thread.
                            Form1.Invoke(Sub() Form1.TimerReconnectTelnet.Start())
                        End If
                        Exit While
                    End If
                End If

            End While

        Catch ex As Exception

            ' Any exception, such as polling a client that StopTelnet already closed, takes the
            ' same close-and-reconnect path.
            Logger.WriteDebug("MonitorConnectionAsync: MonitorConnectionAsync() Error occurred. Firing up TimerReconnectTelnet " & ex.Message, 2)
            StopTelnet()
            connected = False
            If Not Form1.TimerReconnectTelnet.Enabled Then
                Form1.Invoke(Sub() Form1.TimerReconnectTelnet.Start())
            End If
        End Try

    End Function
    ''' <summary>
    ''' Appends reads to one string until it contains targetString or the token is cancelled.
    ''' Whatever the target, seeing "Hello" anywhere in the text read so far sets connected.
    ''' </summary>
    Private Async Function WaitForStringAsync(ByVal ct As CancellationToken, targetString As String) As Task
        Dim buffer(4095) As Byte
        Dim returnString As String = ""
        Dim client As TcpClient = TelnetClient
        ' Captures this attempt's client in a local, so cancellation closes that socket even if
        ' TelnetClient is later replaced. Closing makes a pending ReadAsync fail instead of
        ' waiting indefinitely.
        Dim closeOnCancel As CancellationTokenRegistration = ct.Register(Sub() client.Close())
        Do While Not returnString.Contains(targetString) And Not ct.IsCancellationRequested
            Dim bytesRead As Integer = Await ThisStream.ReadAsync(buffer, 0, buffer.Length)
            returnString = returnString & Encoding.ASCII.GetString(buffer, 0, bytesRead)
        Loop
        ' Unregistering stops a later token expiry from closing a connection that has already
        ' logged in.
        closeOnCancel.Dispose()
        If returnString.Contains("Hello") Then
            Logger.WriteDebug("TelnetCluster: We have welcome msg! We are successfully connected to " & Form1.telnethost & ":" & Form1.telnetport, 1)

            connected = True
        End If
    End Function

    ''' <summary>
    ''' Polls every 100 ms while the stream is readable. Each pass drains whatever is available,
    ''' splits it into lines and checks each DX spot line against Form1.myCallsign. It ends when
    ''' connected turns False or a read throws.
    ''' </summary>
    Private Async Function tcpListenerPassive() As Task
        Try
            Logger.WriteDebug("TelnetCluster: tcpListenerPassiv Init", 0)
            Do While ThisStream.CanRead
                Await Task.Delay(100)
                If connected = True Then
                    'Hier handling vom lesen der Daten
                    Dim buffer(1023) As Byte
                    Dim buffsize As New ArraySegment(Of Byte)(buffer)
                    Dim returnString As String
                    Dim bytesAvailable As Double = 0
                    Do
                        returnString = ""
                        ' Reading exactly the Available count means Read does not block waiting
                        ' for more data. The inner loop repeats until nothing is left.
                        bytesAvailable = TelnetClient.Available

                        ' VB arrays take an upper bound, so this allocates bytesAvailable+1 bytes. For
                        ' Available = 200 there are 201 slots and 200 are read.
                        Dim buf(bytesAvailable) As Byte
                        If bytesAvailable > 0 Then

                            Thread.Sleep(100)
                            ThisStream.Read(buf, 0, bytesAvailable)
                            Thread.Sleep(50)
                            returnString = Encoding.ASCII.GetString(buf, 0, bytesAvailable)
                            returnString = returnString.Replace("Operation successful", "")

                            Logger.WriteDebug("TelnetCluster: tcpListenerPassiv returndata=" & returnString.Replace(vbCr, "").Replace(vbLf, ""), 0)
                            If returnString = "" Then
                                Logger.WriteDebug("TelnetCluster: tcpListenerPassiv returndata=''", 0)
                            Else
                                ' Splits on CR only. The LF that follows each CR is stripped from
                                ' the next piece by the Trim and Replace below.
                                Dim lines As String() = returnString.Split(vbCr)
                                For Each line In lines
                                    line = line.Trim().Replace(vbCr, "").Replace(vbLf, "")
                                    ' Reguläres Suchmuster anpassen

                                    ' Reguläres Suchmuster für Maidenhead-Grid-Quadrat anpassen
                                    Dim pattern As String = "^DX de (\S+):\s+(\d+\.\d+)\s+(\S+)\s*(.*?)\s*(\d{4}Z)\s*(\S+)?\s*$"

                                    If line <> "" Then
                                        Dim spotMatch As Match = Regex.Match(line, pattern)
                                        If spotMatch.Success Then
                                            Dim spotter As String = spotMatch.Groups(1).Value
                                            Dim spotcall As String = spotMatch.Groups(3).Value
                                            Dim comment As String = If(spotMatch.Groups(4).Success, spotMatch.Groups(4).Value.Trim(), "")

                                            ' The comparison ignores case, and only spots of the
                                            ' user's own callsign update the label.
                                            If spotcall.ToUpper() = Form1.myCallsign.ToUpper() Then
                                                Form1.LblSpotted.Text = "You were spotted by " & spotter
                                            End If
                                        End If
                                    End If


                                Next
                            End If


                        End If
                    Loop While bytesAvailable > 0
                Else
                    ' Leaves the outer loop, ending the listener until startTelnetListener is
                    ' called again.
                    Exit Do
                End If

            Loop
        Catch ex As Exception
            Logger.WriteDebug("ERROR: tcpListenerPassiv DisconnectRequested=" & disconnectrequested, 2)
            Logger.WriteDebug("ERROR: tcpListenerPassiv ex=" & ex.Message, 2)
            Logger.WriteDebug("ERROR: tcpListenerPassiv ex=" & ex.StackTrace, 2)
        End Try
    End Function

End Class
