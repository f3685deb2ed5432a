' Keeps one WebSocket link to a TCI server and drives the connection status on Form1 from its
' state. OpenConnection or reConnect calls Connect, waits 300 ms and then checks the socket state.
' An open socket stops Form1.Timer2, and a closed or failed one starts it. StartListen then reads
' whole text messages in a loop and hands each one to parseTCI. sendTci queues outgoing text on
' the same socket and starts a short colour fade on a 50 ms timer. The listenerRunning flag stops
' a second receive loop from starting, and ws is swapped for a new instance on each reconnect.
Imports System.Net.WebSockets
Imports System.Threading
Imports System.Text

Public Class TCICore
    ''' <summary>
    ''' Set to True only inside the receive loop, and cleared when that loop ends or throws.
    ''' </summary>
    Public listenerRunning As Boolean
    Dim WithEvents fadeTimer As New System.Windows.Forms.Timer
    Private ws As New ClientWebSocket
    ''' <summary>
    ''' The tail of the send chain. Every new send is continued from it, so only one SendAsync runs
    ''' at a time.
    ''' </summary>
    Private lastSend As Task = Task.CompletedTask
    Dim fadeStep As Integer = 5
    Dim greenColor As Color = Color.Lime
    Dim darkGreyColor As Color = Color.DimGray
    ''' <summary>
    ''' Set by every successful sendTci. The tick handler does nothing while it is False.
    ''' </summary>
    Dim fading As Boolean = False
    Private Const TimerInterval As Integer = 50
    ''' <summary>
    ''' VB resolves constants in any order, so this is 401 even though FadeDuration is declared
    ''' below it.
    ''' </summary>
    Private Const TotalDuration As Integer = FadeDuration + 1
    Private Const FadeDuration As Integer = 400
    ''' <summary>
    ''' Milliseconds of fade elapsed so far. It goes back to 0 when the fade ends.
    ''' </summary>
    Private counterTimer As Integer = 0

    ''' <summary>
    ''' Only sets the interval and leaves the timer stopped, so the timer runs only after sendTci
    ''' starts it.
    ''' </summary>
    Public Sub Initialize()
        fadeTimer.Interval = TimerInterval
        fadeTimer.Stop()
    End Sub
    Public Function getWSState()
        Return ws.State
    End Function

    Public Sub CloseConnection()
        Try
            ' Abort leaves the socket in the Aborted state, and a ClientWebSocket can't connect
            ' again after that, so only reConnect, which builds a new instance, can restore the
            ' link. Any exception here is swallowed.
            ws.Abort()
            Form1.Timer2.Stop()
        Catch ex As Exception
        End Try
    End Sub


    Public Function sendTci(ByVal txt As String) As Boolean
        Logger.WriteDebug("TCICore: sendTCI() txt=" & txt)
        If ws.State = WebSocketState.Open Then
            Logger.WriteDebug("TCICore: sendTCI() websocket open")
            Dim encoded() As Byte = Encoding.UTF8.GetBytes(txt)
            ' The send is not awaited, so True means only that a send was started on an open
            ' socket. ClientWebSocket allows one outstanding send at a time, so each send waits for
            ' the one before it.
            lastSend = lastSend.ContinueWith(Function(t) ws.SendAsync(New ArraySegment(Of Byte)(encoded), WebSocketMessageType.Text, True, CancellationToken.None)).Unwrap()
            sendTci = True
            Form1.writeConnStatus("running", "connected", "TCI")
            Form1.commStateTCI = True
            Logger.WriteDebug("TCICore: sendTCI() data sent=" & txt)
            ' A successful send proves the link is up, so any pending retry by the connect timer
            ' is cancelled.
            If Form1.Timer2.Enabled Then
                Logger.WriteDebug("TCICore: sendTCI() stopping connect timer")
                Form1.Timer2.Stop()
            End If
            fading = True
            fadeTimer.Start()
        Else
            Logger.WriteDebug("TCICore: sendTCI() websocket NOT OPEN", 2)
            Form1.writeConnStatus("error", "NO CONNECTION! (try reconnect)", "TCI")
            Form1.commStateTCI = False
            ' Clears the module-level tcidevice whenever the link is found down, just as the
            ' listener does.
            tcidevice = ""
            sendTci = False
            If Not Form1.Timer2.Enabled Then
                Logger.WriteDebug("TCICore: sendTCI() starting connect timer")
                Form1.Timer2.Start()
            End If
        End If
    End Function

    ''' <summary>
    ''' With 50 ms ticks, counterTimer goes 50, 100, and on to 400, giving alpha values 0.125 up to
    ''' 1.0. At 450 the value 450 Mod 401 is 49, so alpha is 0.1225. Because 450 is at least 401,
    ''' the counter is reset and the timer stops after nine ticks.
    ''' </summary>
    Private Sub fadeTimer_Tick(sender As Object, e As EventArgs) Handles fadeTimer.Tick
        If fading Then
            counterTimer += TimerInterval
            Dim timerValue As Integer = counterTimer Mod TotalDuration
            Dim alpha As Double
            If timerValue <= FadeDuration Then
                alpha = timerValue / FadeDuration
            Else
                alpha = (TotalDuration - timerValue) / FadeDuration
            End If
            alpha = Math.Min(alpha, 1)
            Dim firstColor = greenColor
            Dim secondColor = darkGreyColor
            interpolateColor(firstColor, secondColor, alpha)
            If counterTimer >= TotalDuration Then
                counterTimer = 0
                fadeTimer.Stop()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blends each channel linearly: alpha 0 gives firstColor and alpha 1 gives secondColor. For
    ''' Lime (0,255,0) and DimGray (105,105,105) at 0.5, r and b are both 52.5 and g is 180.
    ''' Convert.ToByte rounds half to even, so the result is (52,180,52) with full opacity.
    ''' </summary>
    Public Function interpolateColor(ByVal firstColor As Color, ByVal secondColor As Color, ByVal alpha As Double) As Color
        'Limit alpha
        alpha = Math.Max(0, Math.Min(1, alpha))
        ' Every channel stays within 0 to 255 because alpha was clamped above, so Convert.ToByte
        ' can't overflow.
        Dim r As Double = ((1 - alpha) * Convert.ToInt32(firstColor.R)) + (alpha * Convert.ToInt32(secondColor.R))
        Dim b As Double = ((1 - alpha) * Convert.ToInt32(firstColor.B)) + (alpha * Convert.ToInt32(secondColor.B))
        Dim g As Double = ((1 - alpha) * Convert.ToInt32(firstColor.G)) + (alpha * Convert.ToInt32(secondColor.G))
        Return Color.FromArgb(&HFF, Convert.ToByte(r), Convert.ToByte(g), Convert.ToByte(b))
    End Function

    ''' <summary>
    ''' Errors are caught and only shown as status, never rethrown. Callers learn the outcome solely
    ''' from ws.State afterwards.
    ''' </summary>
    Public Async Function Connect(ip As String, port As String) As Task 'connect to tci
        Logger.WriteDebug("TCICore: connect() ip=" & ip & " port=" & port)
        Dim hoststr As String = "ws://" & ip & ":" & port
        Logger.WriteDebug("TCICore: connect() hoststr=" & hoststr)
        Try
            ' An ip or port that does not form a valid URI throws here and is shown as a failed connect.
            Dim uri As Uri = New Uri(hoststr)
            ' This sets a process-wide ServicePointManager value again on every connect attempt.
            ' The URI here always uses the plain ws scheme.
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
            Logger.WriteDebug("TCICore: connect() awaiting connectAsync")
            Await ws.ConnectAsync(uri, CancellationToken.None)
        Catch ex As Exception
            Form1.writeConnStatus("error", "NO CONNECTION! (try reconnect)", "TCI")
        End Try
    End Function

    Public Async Function reConnect(ip As String, port As String) As Task
        Logger.WriteDebug("TCICore: reConnect() ip=" & ip & " port=" & port)
        ' A used ClientWebSocket can't call ConnectAsync a second time, so the old socket is
        ' disposed and a fresh one is built.
        ws.Dispose()
        ws = New ClientWebSocket()
        Logger.WriteDebug("TCICore: reConnect() calling connect()")
        Await Connect(ip, port)
        ' The RECONNECTING status is written after the attempt, and the check below replaces it
        ' only when the socket turns out to be open.
        Form1.writeConnStatus("error", "RECONNECTING...", "TCI") 'comm error
        Logger.WriteDebug("TCICore: reConnect() waiting 300ms")
        Await Task.Delay(300)
        Logger.WriteDebug("TCICore: reConnect()we waited")
        If ws.State = WebSocketState.Open Then
            Logger.WriteDebug("TCICore: reConnect() websocket is open. connected.", 1)
            Form1.commStateTCI = True
            Form1.writeConnStatus("running", "connected", "TCI")
            If Form1.Timer2.Enabled Then
                Form1.Timer2.Stop()
                Logger.WriteDebug("TCICore: reConnect() stopping connect timer")
            End If
            Logger.WriteDebug("TCICore: reConnect() calling startListen()")
            ' The guard keeps a second receive loop off the same socket. When a loop is started,
            ' this awaited call lasts until that loop ends, so the returned task stays pending for
            ' the life of the connection.
            If listenerRunning Then
            Else
                Await StartListen()
            End If
        End If
    End Function

    ''' <summary>
    ''' This is an Async Sub, so callers can't await it and continue as soon as Connect first
    ''' yields.
    ''' </summary>
    Public Async Sub OpenConnection(ip As String, port As String)
        Logger.WriteDebug("TCICore: openConnection() initconnectToTCI() ip=" & ip & " port=" & port)
        Logger.WriteDebug("TCICore: calling connect()")
        Await Me.Connect(ip, port)
        Form1.writeConnStatus("", "CONNECTING...", "TCI") 'connecting
        If Form1.Timer2.Enabled Then
            Form1.Timer2.Stop()
            Logger.WriteDebug("TCICore: openConnection() stopping connect timer")
        End If
        Logger.WriteDebug("TCICore: openConnection() wait 300ms for websocket connecting")
        ' The 300 ms delay gives the socket time to settle before its state is read. A socket
        ' still Connecting after it is treated as down and left to the connect timer.
        Await Task.Delay(300)
        Logger.WriteDebug("TCICore: openConnection() we waited. ws.State=" & ws.State.ToString())
        If ws.State = WebSocketState.Open Then
            Logger.WriteDebug("TCICore: openConnection() websocket IS open", 1)
            ' The greeting goes through sendTci, which also starts the send fade and sets the
            ' connected status.
            sendTci("Here is Twigger by ZENRIDOR. Nice to see you!")
            Form1.writeConnStatus("running", "connected", "TCI")
            Form1.commStateTCI = True
            If Form1.Timer2.Enabled Then
                Logger.WriteDebug("TCICore: openConnection() stopping connect timer")
                Form1.Timer2.Stop()
            End If
            Logger.WriteDebug("TCICore: openConnection() startListener")
        Else
            Logger.WriteDebug("TCICore: openConnection() websocket is not open", 2)
            If ws.State = WebSocketState.Connecting Then
                Form1.writeConnStatus("", "connecting", "TCI")
                Await Task.Delay(50)
            Else
                Form1.writeConnStatus("error", "NO CONNECTION! (try reconnect)", "TCI") 'comm error
            End If
            Form1.commStateTCI = False
            tcidevice = ""
            If Not Form1.Timer2.Enabled Then
                Logger.WriteDebug("TCICore: openConnection() starting connect timer")
                Form1.Timer2.Start() 'start automatic reconnect 
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only one loop may run. On a closed socket the checks below set the error status, and the
    ''' While condition is then false, so the method falls through to its end.
    ''' </summary>
    Public Async Function StartListen() As Task
        Dim recBuffer As ArraySegment(Of Byte)
        Logger.WriteDebug("TCICore: startListener() init")

        If listenerRunning Then
            Logger.WriteDebug("TCICore: startListen() already running. Exit", 2)
            Exit Function
        ElseIf ws.State <> WebSocketState.Open Then
            Logger.WriteDebug("TCICore: startListen() websocket not open", 2)
            Form1.writeConnStatus("error", "NO CONNECTION! (try reconnect)", "TCI")
            Form1.commStateTCI = False
            tcidevice = ""
            If Not Form1.Timer2.Enabled Then
                Logger.WriteDebug("TCICore: startListen() start connect timer")
                Form1.Timer2.Start() 'start automatic reconnect 
            End If
        Else
            Logger.WriteDebug("TCICore: startListen() websocket open. connected.", 1)
            Form1.writeConnStatus("running", "connected", "TCI")
            Form1.commStateTCI = True
            If Form1.Timer2.Enabled Then
                Logger.WriteDebug("TCICore: startstartListenListener() stopping connect timer")
                Form1.Timer2.Stop()
            End If
        End If

        Logger.WriteDebug("TCICore: startListen() Waiting for incoming TCI data while websocket is open...")
        Try
            ' The inner loop gathers exactly one message per pass of this loop. After a Close
            ' frame the state becomes CloseReceived, which ends this loop.
            Do While ws.State = WebSocketState.Open

                Form1.commStateTCI = True
                listenerRunning = True
                ' The buffer holds 1024 bytes. A longer message arrives over several passes of the
                ' inner loop, and its parts are joined before it goes to parseTCI.
                recBuffer = New ArraySegment(Of Byte)(New Byte(1023) {})
                Dim message As New List(Of Byte)
                Do
                    ' The same array is reused on every receive, so its bytes have to be copied
                    ' out before the next ReceiveAsync overwrites them.
                    Dim rec = Await ws.ReceiveAsync(recBuffer, CancellationToken.None)
                    If rec.MessageType = WebSocketMessageType.Close Then
                        Logger.WriteDebug("TCICore: startListen() websocket closed!", 2)
                        Form1.writeConnStatus("error", "NO CONNECTION! (try reconnect)", "TCI")
                        Form1.commStateTCI = False
                        tcidevice = ""
                        If Not Form1.Timer2.Enabled Then
                            Logger.WriteDebug("TCICore: startListen() start connect timer")
                            Form1.Timer2.Start() 'start automatic reconnect 
                        End If
                        Exit Do
                    Else
                        If Form1.Timer2.Enabled Then
                            Logger.WriteDebug("TCICore: startListen() websocket open. stop connect timer")
                            Form1.Timer2.Stop()
                        End If
                        message.AddRange(recBuffer.Array.Take(rec.Count))
                        ' For a 2500-byte message the receives bring 1024, then 1024, then 452
                        ' bytes. Only the last part has EndOfMessage set, and then all 2500 bytes
                        ' are decoded at once, so a multi-byte UTF-8 character split across parts
                        ' still decodes whole.
                        If Not rec.EndOfMessage Then Continue Do
                        Dim receivedText As String = Encoding.UTF8.GetString(message.ToArray())
                        Logger.WriteDebug("TCICore: startListen() received from TCI=" & receivedText)
                        parseTCI(receivedText)
                        Exit Do
                    End If
                Loop
            Loop
        Catch ex As Exception
            Logger.WriteDebug("TCICore: startListen() websocket NOT OPEN ... listener stopped", 2)
            listenerRunning = False
            ' The timer is started here only if the link was last marked up, because the paths
            ' that mark it down start the timer themselves.
            If Form1.commStateTCI Then Form1.Timer2.Start() 'dropped link: start automatic reconnect
        End Try
        ' This also runs after the Catch, so the flag is cleared on every way out of the loop and
        ' a later StartListen can begin again.
        Logger.WriteDebug("TCICore: startListen() websocket NOT OPEN ... listener stopped", 2)
        listenerRunning = False
    End Function

End Class
