''' <summary>The DX cluster stand-in, started once for the class (port 7483), and its log.</summary>
Public Class ClusterFixture
    Implements IDisposable
    ''' <summary>
    ''' The port is kept as a string because it goes into the INI text and into ClusterProcess;
    ''' SpotAs converts it with CInt for its own socket.
    ''' </summary>
    Public Const Port As String = "7483"
    ''' <summary>
    ''' One cluster process is shared by every test of ClusterTests: the fixture starts it on
    ''' construction and kills it in Dispose, so no test stops it itself.
    ''' </summary>
    Public ReadOnly Cluster As New ClusterProcess(Port)

    Public Sub New()
        Cluster.Start()
    End Sub

    ''' <summary>Lets the program see the cluster go before the next class (or the unload) starts.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The cluster is killed first, then the test waits until the main form reports the telnet
        ' link down, so the next class does not begin while the form still counts itself
        ' connected.
        Cluster.Kill()
        WaitFor(Function() Not Forms.Form1.commStateTelnet)
        Threading.Thread.Sleep(1000)
    End Sub
End Class

''' <summary>A ClusterServer.exe on a port; what it prints since its last start is kept in Log.</summary>
Public Class ClusterProcess
    ''' <summary>
    ''' Log is replaced by a fresh queue on each Start, so Has and any Log query only see lines
    ''' printed since the latest start; a reader task from an earlier start keeps filling its own
    ''' old queue.
    ''' </summary>
    Public Log As System.Collections.Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly port As String
    Private proc As Process

    Public Sub New(port As String)
        Me.port = port
    End Sub

    Public Sub Start()
        ' Reading StandardOutput below needs a process started with its output redirected.
        proc = StartStandIn("ClusterServer.exe", port)
        ' The process and the queue are copied into locals, so the reader task keeps using the
        ' ones from this start even after a later Start overwrites proc and Log.
        Dim p = proc, q As New System.Collections.Concurrent.ConcurrentQueue(Of String)
        Log = q
        Task.Run(Sub()
                     ' ReadLine returns Nothing once the process's output closes, for example
                     ' after Kill, which ends the loop and the task.
                     Dim line = p.StandardOutput.ReadLine()
                     While line IsNot Nothing
                         q.Enqueue(line)
                         line = p.StandardOutput.ReadLine()
                     End While
                 End Sub)
    End Sub

    Public Sub Kill()
        ' Calling Kill before any Start does nothing.
        If proc Is Nothing Then Return
        If Not proc.HasExited Then proc.Kill()
        ' Waits until the process is really gone, so the port is no longer held by it when a
        ' following Start reuses it.
        proc.WaitForExit()
    End Sub

    Public Function Has(text As String) As Boolean
        ' Log is read inside the lambda on every poll, so it follows the queue of the current
        ' start; the result is WaitFor's, false if no line containing text turns up.
        Return WaitFor(Function() Log.Any(Function(l) l.Contains(text)))
    End Function
End Class

''' <summary>The DX cluster connection, "You were spotted by" and sending spots.</summary>
Public Class ClusterTests
    Implements IClassFixture(Of ClusterFixture)
    ''' <summary>
    ''' The fixture's shared process; tests read its Log to see what the program sent.
    ''' </summary>
    Private ReadOnly cluster As ClusterProcess

    Public Sub New(fixture As ClusterFixture)
        cluster = fixture.Cluster
    End Sub

    ''' <summary>Writes the INI with the cluster on port and applies it as Setup's save does.</summary>
    Private Shared Sub UseCluster(port As String)
        ' The INI mirrors what Setup would save; only the telnet port varies, so a test can point
        ' the program at its own cluster.
        WriteIni("General|Callsign=DL9TST", "General|RadioConn=TCI", "General|IsDataMigrated=1",
                 "TCI|IP=127.0.0.1", "TCI|Port=1", "UDP|IP=127.0.0.1", "UDP|Port=12060", "Misc|Debug=0",
                 "Misc|SpotComments=CQ~QRV now", "Telnet|Enabled=1", "Telnet|Host=127.0.0.1",
                 "Telnet|Port=" & port, "Telnet|User=DL9TST")
        OnUi(Sub()
                 ' This is checked before Show: when the form has no handle yet, Show runs its
                 ' Load, which does the whole start-up itself.
                 Dim loaded = Forms.Form1.IsHandleCreated
                 Forms.Form1.Show()
                 ' A leftover spot window is closed, so later SpotWindow() calls find the one the
                 ' test opens.
                 SpotWindow()?.Close()
                 If Not loaded Then Return ' its Load read the INI and started the cluster
                 Forms.Form1.restartTCI = False
                 ' A telnet restart is asked for only when telnet is down or the port changed; on
                 ' the same port with a live connection the existing login stays.
                 Forms.Form1.telnetNeedsRestart = Not Forms.Form1.commStateTelnet OrElse Forms.Form1.telnetport <> port
                 Forms.Form1.fromSetup = True
                 ' Connections are stopped before initApp, so the re-read settings start from
                 ' closed connections.
                 Forms.Form1.stopAllConnections()
                 Forms.Form1.initApp()
             End Sub)
    End Sub

    Private Shared Function Green() As Boolean
        ' Green needs both the connection flag and a lime status label; 30 is passed as WaitFor's
        ' second argument, a longer limit than the 2 used in the spotted-notice test.
        Return WaitFor(Function() Forms.Form1.commStateTelnet AndAlso Forms.Form1.lblTelnetInfo.ForeColor = Drawing.Color.Lime, 30)
    End Function

    Private Shared Sub Click(c As Control)
        ' OnClick is Protected on Control; calling it by reflection raises Click on labels, which
        ' have no PerformClick.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Function SpotWindow() As sendspot
        ' Returns Nothing when no spot window is open; the lambdas call it again each time and get
        ' the first open one.
        Return Application.OpenForms.OfType(Of sendspot)().FirstOrDefault()
    End Function

    ''' <summary>A second login to the cluster that sends one line.</summary>
    Private Shared Sub SpotAs(spotter As String, line As String)
        ' A second, independent login on the shared cluster, so other callsigns can post spots
        ' that the program then receives.
        Using client As New System.Net.Sockets.TcpClient("127.0.0.1", CInt(ClusterFixture.Port))
            ' AutoFlush sends each line at once, and CrLf ends the lines the way a telnet peer
            ' expects.
            Dim w As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim r As New StreamReader(client.GetStream())
            ' The cluster takes the first line as the callsign to log in with.
            w.WriteLine(spotter)
            r.ReadLine() ' "login: Hello <call>…"
            w.WriteLine(line)
            ' Reading the echo keeps the connection open until the cluster has handled the spot,
            ' so the Using block's close cannot drop it.
            r.ReadLine() ' its own spot coming back
        End Using
    End Sub

    Private Shared Function DrainDialogs() As List(Of String)
        Dim texts As New List(Of String)
        Dim t As String = Nothing
        ' Empties the shared Dialogs queue; a test calls it before a step, so the returned list
        ' then holds only the dialogs that step raised.
        While Dialogs.TryDequeue(t)
            texts.Add(t)
        End While
        Return texts
    End Function

    <Fact>
    Public Sub ConnectsRetriesUntilClusterIsUpAndReconnectsAfterDrop()
        ' A second cluster on its own port, so the fixture's shared cluster is left alone.
        Dim own As New ClusterProcess("7484")
        ' This listener holds the port first: it accepts the connection but never sends the login
        ' prompt.
        Dim silent As New System.Net.Sockets.TcpListener(Net.IPAddress.Loopback, 7484)
        Try
            ' A cluster that takes the connection but never sends "login:": after the 6 s login wait
            ' red, and TimerReconnectTelnet retries until the cluster is up.
            silent.Start()
            UseCluster("7484")
            Assert.True(WaitFor(Function() Forms.Form1.lblTelnetInfo.Text = "Error connection to Telnet-Cluster 127.0.0.1:7484" AndAlso
                                    Forms.Form1.lblTelnetInfo.ForeColor = Drawing.Color.OrangeRed AndAlso Forms.Form1.TimerReconnectTelnet.Enabled))
            ' The listener has to release the port before own.Start can listen on it.
            silent.Stop()
            own.Start()
            Assert.True(Green())
            ' Going by the assertions in these tests, log lines with "<" are what the cluster
            ' received and lines with ">" are what it sent out; "< DL9TST" is the program's login.
            Assert.True(own.Has("< DL9TST"))
            OnUi(Sub()
                     Assert.Equal("TelnetCluster: connected 127.0.0.1:7484", Forms.Form1.lblTelnetInfo.Text)
                     Assert.True(Forms.Form1.lblSendSpot.Visible)
                 End Sub)

            own.Kill()
            ' After the drop the label turns red and the spot link hides, without the test asking
            ' for a restart.
            Assert.True(WaitFor(Function() Forms.Form1.lblTelnetInfo.ForeColor = Drawing.Color.OrangeRed AndAlso Not Forms.Form1.lblSendSpot.Visible))
            ' Offline: the spot window refuses and sends nothing.
            DrainDialogs()
            OnUi(Sub()
                     Forms.sendspot.Show()
                     SpotWindow.tbCallsign.Text = "DK2XYZ"
                     SpotWindow.tbFreq.Text = "14074"
                     SpotWindow.Button1.PerformClick()
                     Assert.NotNull(SpotWindow) ' nothing sent, stays open
                 End Sub)
            ' The message is matched by its end, since a queued dialog entry holds more text
            ' before the message.
            Assert.Contains(DrainDialogs(), Function(d) d.EndsWith("Telnet-Cluster is offline. Unable to send spot"))
            OnUi(Sub() SpotWindow.Close())

            own.Start()
            Assert.True(Green())
            Assert.True(own.Has("< DL9TST"))
        Finally
            ' Both clean-ups also run after a failed assertion; Kill on a never-started
            ' ClusterProcess simply returns.
            silent.Stop()
            own.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SpotsFromMainMiniAndGridReachTheCluster()
        UseCluster(ClusterFixture.Port)
        Assert.True(Green())
        ' The TCI frequency is in kHz here: 7074.0 shows up as "7074.00" in the spot window.
        TCIinterface.RXFreq = 7074.0

        ' Main window: the call field, the radio's frequency, a template from the INI.
        OnUi(Sub()
                 Forms.Form1.tbCall.Text = "DK2XYZ"
                 Click(Forms.Form1.lblSendSpot)
                 Assert.Equal("DK2XYZ", SpotWindow.tbCallsign.Text)
                 Assert.Equal("7074.00", SpotWindow.tbFreq.Text)
                 ' "QRV now" is one of the templates from the INI's SpotComments value "CQ~QRV
                 ' now", and it is appended to the spot line.
                 SpotWindow.cbSpotCommentsTemplates.SelectedItem = "QRV now"
                 SpotWindow.Button1.PerformClick()
             End Sub)
        Assert.True(cluster.Has("DL9TST < DX DK2XYZ 7074.00 QRV now"))
        ' The cluster passes the spot on with the frequency at one decimal, so 7074.00 becomes
        ' 7074.0.
        Assert.True(cluster.Has("> DX de DL9TST:  7074.0  DK2XYZ  QRV now"))
        ' After a spot is sent, the window closes itself.
        Assert.True(WaitFor(Function() SpotWindow() Is Nothing))

        ' Mini window with an empty call field: the previous QSO's call; with OmniRig its RX frequency.
        OnUi(Sub()
                 Forms.Form1.tbCall.Text = ""
                 Forms.mini.tbCall.Text = ""
                 Forms.mini.lblPrevQSO.Text = "DK3PRV"
                 ' OmniRig is switched on only around the click, because the frequency is taken
                 ' when the window opens; TCI is restored at once for the later tests.
                 Forms.Form1.radioConn = "OmniRig"
                 Forms.Form1.MyOmniRig.RXFreq = 3573.0
                 Click(Forms.mini.lblSendSpot)
                 Forms.Form1.radioConn = "TCI"
                 Assert.Equal("DK3PRV", SpotWindow.tbCallsign.Text)
                 SpotWindow.Button1.PerformClick()
             End Sub)
        Assert.True(cluster.Has("DL9TST < DX DK3PRV 3573.00"))

        ' Grid context menu: the selected QSO's call and frequency (MHz in the log, kHz in the spot).
        Dim logger As New SQLiteLogger(DbFile)
        ' FREQ is stored in MHz: 14.0745 × 1000 gives 14074.5 kHz, shown with two decimals as
        ' "14074.50".
        logger.InsertQSO(New QSOEntry With {.Callsign = "DK4GRD", .QSO_DATE = Date.Today, .TIME_ON = TimeSpan.FromHours(9), .FREQ = 14.0745, .BAND = "20m", .MODE = "CW"})
        OnUi(Sub() Forms.Form1.ReadSQLiteAndDisplayInGrid())
        ' Waits until the reload has put the new row into the grid.
        Assert.True(WaitFor(Function() Forms.Form1.DataGridViewLog.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CStr(r.Cells("Callsign").Value) = "DK4GRD")))
        OnUi(Sub()
                 Dim row = Forms.Form1.DataGridViewLog.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("Callsign").Value) = "DK4GRD")
                 ' The context-menu spot takes the call and frequency of the row that holds the
                 ' current cell.
                 Forms.Form1.DataGridViewLog.CurrentCell = row.Cells("Callsign")
                 Forms.Form1.ToolStripMenuItemSendSpot.PerformClick()
                 Assert.Equal("14074.50", SpotWindow.tbFreq.Text)
                 SpotWindow.Button1.PerformClick()
             End Sub)
        Assert.True(cluster.Has("DL9TST < DX DK4GRD 14074.50"))
    End Sub

    <Fact>
    Public Sub OnlySpotsOfOwnCallShowTheNoticeAndClickClears()
        UseCluster(ClusterFixture.Port)
        Assert.True(Green())
        ' The label is cleared first, so a notice left over from an earlier test cannot pass the
        ' checks below.
        OnUi(Sub() Forms.Form1.LblSpotted.Text = "")
        SpotAs("OE2AAA", "DX DK2XYZ 14074.0 other call") ' another call spotted
        SpotAs("DL9TST", "DX DK5OWN 7010.0 own call spotting") ' own call as the spotter
        ' Waiting for the cluster's broadcast of the DL9TST spot makes sure it has gone out before
        ' the short wait below starts.
        Assert.True(cluster.Has("> DX de DL9TST:  7010.0  DK5OWN"))
        ' Neither a spot of another call nor one with the own call only as spotter may set the
        ' notice, so this wait is expected to run out.
        Assert.False(WaitFor(Function() Forms.Form1.LblSpotted.Text <> "", 2))
        SpotAs("OE3BBB", "DX DL9TST 3573.0 own call spotted")
        ' Only a spot whose DX call is the own call shows the notice, and it names the spotter.
        Assert.True(WaitFor(Function() Forms.Form1.LblSpotted.Text = "You were spotted by OE3BBB"))
        OnUi(Sub() Click(Forms.Form1.LblSpotted))
        OnUi(Sub() Assert.Equal("", Forms.Form1.LblSpotted.Text))
    End Sub

    <Fact>
    Public Sub FrequencySeparatorsAreConvertedForTheCluster()
        UseCluster(ClusterFixture.Port)
        Assert.True(Green())
        ' Each pair is the typed frequency and the expected cluster text. In "14.074,50" the dot
        ' is dropped and the comma becomes the decimal point, giving "14074.50"; a lone comma as
        ' in "7185,5" gives "7185.5"; dotted and whole numbers pass unchanged.
        Dim cases = {({"14.074,50", "14074.50"}), ({"7185,5", "7185.5"}), ({"14074.5", "14074.5"}), ({"21074", "21074"})}
        For i = 0 To cases.Length - 1
            ' ChrW(65 + i) appends A, B, C and D, so each case has its own DX call and an earlier
            ' spot cannot satisfy a later check.
            Dim c = cases(i), dx = "DK6FQ" & ChrW(65 + i)
            OnUi(Sub()
                     Forms.sendspot.Show()
                     SpotWindow.tbCallsign.Text = dx
                     SpotWindow.tbFreq.Text = c(0)
                     SpotWindow.Button1.PerformClick()
                 End Sub)
            ' Log is searched directly because the expected text must end the line, while Has only
            ' tests Contains.
            Assert.True(WaitFor(Function() cluster.Log.Any(Function(l) l.EndsWith("DL9TST < DX " & dx & " " & c(1)))))
        Next
    End Sub

    <Fact>
    Public Sub SpotWithoutCallOrFrequencyIsRefused()
        UseCluster(ClusterFixture.Port)
        Assert.True(Green())
        ' One case lacks the call, the other the frequency.
        For Each c In New String()() {({"", "14074"}), ({"DK7REF", ""})}
            DrainDialogs()
            OnUi(Sub()
                     Forms.sendspot.Show()
                     SpotWindow.tbCallsign.Text = c(0)
                     SpotWindow.tbFreq.Text = c(1)
                     SpotWindow.Button1.PerformClick()
                     Assert.NotNull(SpotWindow) ' stays open
                 End Sub)
            Assert.Contains(DrainDialogs(), Function(d) d.EndsWith("Callsign and frequency is required to send a spot!"))
        Next
        OnUi(Sub() SpotWindow.Close())
        ' "< DX  14074" with two spaces is how the spot line would read with an empty call, so the
        ' check shows that neither refused case reached the cluster.
        Assert.DoesNotContain(cluster.Log, Function(l) l.Contains("DK7REF") OrElse l.Contains("< DX  14074"))
    End Sub
End Class
