''' <summary>The radio through TCI (TCICore, TCIinterface) and through OmniRig (OmniR).</summary>
Public Class RadioTests
    ''' <summary>
    ''' Kept as a string because it goes unchanged into the INI entry, the TciServer.exe command
    ''' line and Form1.TCIPort; the silent listener converts it with CInt.
    ''' </summary>
    Private Const TciPort As String = "50031"
    ''' <summary>
    ''' Holds vbLf-separated "rigN.key=value" lines; the OmniRig tests rewrite or append to it to
    ''' drive what the app reads, and delete it in their Finally blocks.
    ''' </summary>
    Private ReadOnly RigState As String = Path.Combine(Dir, "OmniRig.state")

    ' Writes the INI for one radio connection (entries replace the base's) and applies it as Setup's save does.
    Private Sub UseRadio(ParamArray entries As String())
        ' A base entry is dropped when a given one has the same text before its first "=", that
        ' is, the same Section|Key. For example, "TCI|Port=70000" replaces the TciPort entry, so
        ' [TCI] gets one Port. The base has no RadioConn, so each caller passes it.
        WriteIni({"General|Callsign=DL9TST", "General|IsDataMigrated=1", "TCI|IP=127.0.0.1", "TCI|Port=" & TciPort,
                  "UDP|IP=127.0.0.1", "UDP|Port=12060", "Misc|Debug=0"}.Where(Function(b) Not entries.Any(Function(e) e.Split("="c)(0) = b.Split("="c)(0))).Concat(entries).ToArray())
        OnUi(Sub()
                 Forms.Form1.Show()
                 ' Both restart flags are raised before stopAllConnections, the same order the
                 ' Finally blocks use when they end a link; initApp then starts from the INI just
                 ' written.
                 Forms.Form1.restartTCI = True
                 Forms.Form1.restartOmniRig = True
                 Forms.Form1.stopAllConnections()
                 Forms.Form1.initApp()
             End Sub)
    End Sub

    ' Chooses TCI or OmniRig and a rig in the Setup window and saves.
    Private Sub SaveRadioInSetup(omniRig As Boolean, rig2 As Boolean)
        OnUi(Sub()
                 Forms.settings.Show()
                 Forms.settings.rbRadioConnTCI.Checked = Not omniRig
                 Forms.settings.rbRadioConnOmniRig.Checked = omniRig
                 Forms.settings.rbRig1.Checked = Not rig2
                 Forms.settings.rbRig2.Checked = rig2
                 Forms.settings.btnSave.PerformClick()
             End Sub)
    End Sub

    ''' <summary>
    ''' True once all four labels match together within WaitFor's default 15 seconds, polled on the
    ''' UI thread, so callers wrap it in Assert.True. Frequencies read in kHz with three decimals:
    ''' 7074000 Hz shows as "7,074.000".
    ''' </summary>
    Private Function Shows(status As String, tx As String, rx As String, mode As String) As Boolean
        Return WaitFor(Function() Forms.Form1.LblRadioStatus.Text = status AndAlso Forms.Form1.lblTXFreq.Text = tx AndAlso
                           Forms.Form1.lblRXFreq.Text = rx AndAlso Forms.Form1.lblMode.Text = mode)
    End Function

    <Fact>
    Public Sub TciShowsRadioFollowsChangesAndReconnects()
        ' StartStandIn returns once the process prints its first line; the test then drives it by
        ' writing TCI messages to its standard input.
        Dim sdr = StartStandIn("TciServer.exe", TciPort)
        ' Created here but started only after TciServer.exe is killed, since both would listen on
        ' the same port.
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, CInt(TciPort))
        Try
            UseRadio("General|RadioConn=TCI")
            Assert.True(Shows("SunSDR2PRO: connected (TCI)", "14,074.000", "14,074.000", "USB"))
            OnUi(Sub()
                     Assert.Equal(Drawing.Color.LimeGreen, Forms.Form1.LblRadioStatus.ForeColor)
                     Assert.Equal("14,076.000", Forms.Form1.LblVFOB.Text)
                     Assert.Equal("SSB", TCIinterface.modeadif)
                     ' Set so the check after the spot click can show that the comment box was
                     ' emptied.
                     Forms.Form1.tbComment.Text = "old"
                 End Sub)

            sdr.StandardInput.WriteLine("vfo:0,0,7074000;")
            sdr.StandardInput.WriteLine("modulation:0,cw;")
            sdr.StandardInput.WriteLine("split_enable:0,true;")
            sdr.StandardInput.WriteLine("clicked_on_spot:dl1abc,7074000;")
            Assert.True(WaitFor(Function() Forms.Form1.tbCall.Text = "DL1ABC"))
            ' With split on, TX shows VFO B (the 14,076.000 checked above) while RX follows the
            ' new VFO A of 7074000 Hz, and cw is shown as CW.
            Assert.True(Shows("SunSDR2PRO: connected (TCI)", "14,076.000", "7,074.000", "CW"))
            OnUi(Sub()
                     Assert.Equal(Drawing.Color.Red, Forms.Form1.lblSplit.BackColor)
                     Assert.Equal("", Forms.Form1.tbComment.Text)
                 End Sub)

            sdr.Kill()
            sdr.WaitForExit()
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.ForeColor = Drawing.Color.OrangeRed))
            sdr = StartStandIn("TciServer.exe", TciPort)
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.Text = "SunSDR2PRO: connected (TCI)" AndAlso
                                    Forms.Form1.LblRadioStatus.ForeColor = Drawing.Color.LimeGreen, 20))
            sdr.Kill()
            sdr.WaitForExit()

            ' 70000 is no port: the link shows as lost and the reconnect timer runs
            UseRadio("General|RadioConn=TCI", "TCI|Port=70000")
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.ForeColor = Drawing.Color.OrangeRed AndAlso Forms.Form1.Timer2.Enabled))
            ' a TCI server that takes the connection and never answers: no second reconnect starts while one waits
            silent.Start()
            ' Pointing TCIPort back at the listener lets the already running reconnect timer aim
            ' at it without a new initApp.
            OnUi(Sub() Forms.Form1.TCIPort = TciPort)
            ' The listener only queues connections and never answers; the fixed sleep gives the
            ' timer time to fire again if it would, then every queued connection is accepted,
            ' closed and counted.
            Threading.Thread.Sleep(7000)
            Dim taken = 0
            While silent.Pending()
                silent.AcceptTcpClient().Close()
                taken += 1
            End While
            Assert.Equal(1, taken)
        Finally
            If Not sdr.HasExited Then sdr.Kill()
            silent.Stop()
            OnUi(Sub()
                     Forms.Form1.restartTCI = True
                     Forms.Form1.stopAllConnections()
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub OmniRigShowsChosenRigAndFollowsIt()
        ' Rig 1 gets a different type and frequency, so if the wrong rig were read, the labels
        ' checked below would differ.
        File.WriteAllText(RigState, "rig1.status=On-line" & vbLf & "rig1.type=FT-991" & vbLf & "rig1.freqa=3573000" & vbLf &
                          "rig2.status=On-line" & vbLf & "rig2.type=IC-7300" & vbLf & "rig2.freqa=14074000" & vbLf & "rig2.mode=PM_SSB_U")
        Dim sdr = StartStandIn("TciServer.exe", TciPort)
        Try
            ' From a running TCI link, Setup switches to OmniRig rig 2: the TCI link closes.
            UseRadio("General|RadioConn=TCI")
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.Text = "SunSDR2PRO: connected (TCI)"))
            SaveRadioInSetup(True, True)
            ' Rig 2's freqa of 14074000 Hz feeds both TX and RX without split, and PM_SSB_U is
            ' shown as USB.
            Assert.True(Shows("On-line (IC-7300)", "14,074.000", "14,074.000", "USB"))
            Assert.True(WaitFor(Function() Forms.Form1.TCI.getWSState() <> Net.WebSockets.WebSocketState.Open))

            File.WriteAllText(RigState, "rig2.status=Rig is not responding" & vbLf & "rig2.type=IC-7300" & vbLf & "rig2.freqa=7030000" & vbLf &
                              "rig2.freqb=7032000" & vbLf & "rig2.mode=PM_CW_U" & vbLf & "rig2.split=PM_SPLITON" & vbLf & "rig1.status=On-line")
            ' With PM_SPLITON, TX shows freqb (7032000 Hz) and RX shows freqa (7030000 Hz); the
            ' status text keeps the rig type in parentheses.
            Assert.True(Shows("Rig is not responding (IC-7300)", "7,032.000", "7,030.000", "CW"))
            OnUi(Sub()
                     Assert.Equal(Drawing.Color.OrangeRed, Forms.Form1.LblRadioStatus.ForeColor)
                     Assert.Equal(Drawing.Color.Red, Forms.Form1.lblSplit.BackColor)
                     Assert.Equal("CW", Forms.Form1.MyOmniRig.modeadif)
                 End Sub)

            ' Rig 1 chosen: what rig 2 does no longer shows.
            File.WriteAllText(RigState, "rig1.status=On-line" & vbLf & "rig1.type=FT-991" & vbLf & "rig1.freqa=3573000" & vbLf & "rig1.mode=PM_SSB_L")
            SaveRadioInSetup(True, False)
            Assert.True(Shows("On-line (FT-991)", "3,573.000", "3,573.000", "LSB"))
            File.AppendAllText(RigState, vbLf & "rig2.status=On-line" & vbLf & "rig2.freqa=28074000")
            ' A fixed wait, not WaitFor, because the check is that the labels do not change after
            ' rig 2's update.
            Threading.Thread.Sleep(1500)
            Assert.True(Shows("On-line (FT-991)", "3,573.000", "3,573.000", "LSB"))

            ' Back to TCI: what the rig does no longer shows.
            SaveRadioInSetup(False, False)
            Assert.True(Shows("SunSDR2PRO: connected (TCI)", "14,074.000", "14,074.000", "USB"))
            File.AppendAllText(RigState, vbLf & "rig1.freqa=3500000")
            Threading.Thread.Sleep(1500)
            Assert.True(Shows("SunSDR2PRO: connected (TCI)", "14,074.000", "14,074.000", "USB"))
        Finally
            sdr.Kill()
            OnUi(Sub()
                     Forms.Form1.MyOmniRig.StopOmniRig()
                     Forms.Form1.restartTCI = True
                     Forms.Form1.stopAllConnections()
                 End Sub)
            File.Delete(RigState)
        End Try
    End Sub

    <Fact>
    Public Sub ParseTciSplitOtherReceiverAndAdifMode()
        OnUi(Sub()
                 Forms.Form1.Show()
                 ' parseTCI is called directly on the UI thread without any server; in vfo
                 ' messages the first number is the receiver and the second picks the VFO, 0 for A
                 ' and 1 for B.
                 TCIinterface.parseTCI("vfo:0,0,14074000;")
                 TCIinterface.parseTCI("vfo:0,1,14080000;")
                 TCIinterface.parseTCI("split_enable:0,true;")
                 ' TXFreq and RXFreq hold kHz as Double: 14080000 Hz becomes 14080.0, and with
                 ' split TX takes VFO B.
                 Assert.Equal(14080.0, TCIinterface.TXFreq)
                 Assert.Equal(14074.0, TCIinterface.RXFreq)
                 Assert.Equal(Drawing.Color.Red, Forms.Form1.lblSplit.BackColor)

                 ' Another receiver changes neither VFO, split nor mode.
                 TCIinterface.parseTCI("vfo:1,0,3500000;")
                 TCIinterface.parseTCI("split_enable:1,false;")
                 TCIinterface.parseTCI("modulation:1,am;")
                 Assert.Equal(14074.0, TCIinterface.FreqA)
                 Assert.Equal("14,074.000", Forms.Form1.LblVFOA.Text)
                 ' The TX label still shows VFO B from receiver 0's split, so receiver 1's
                 ' split_enable false was ignored.
                 Assert.Equal("14,080.000", Forms.Form1.lblTXFreq.Text)

                 TCIinterface.parseTCI("split_enable:0,false;")
                 Assert.Equal(14074.0, TCIinterface.TXFreq)
                 Assert.Equal("14,074.000", Forms.Form1.lblTXFreq.Text)
                 Assert.Equal(Drawing.Color.DarkGray, Forms.Form1.lblSplit.BackColor)

                 ' Each row is TCI modulation|mode label|ADIF mode: both sidebands map to SSB and
                 ' both CW sides to CW, while AM and DIGU keep their names.
                 For Each c In {"usb|USB|SSB", "lsb|LSB|SSB", "cwl|CWL|CW", "cwu|CWU|CW", "am|AM|AM", "digu|DIGU|DIGU"}
                     Dim p = c.Split("|"c)
                     TCIinterface.parseTCI("modulation:0," & p(0) & ";")
                     Assert.Equal(p(1), Forms.Form1.lblMode.Text)
                     Assert.Equal(p(2), TCIinterface.modeadif)
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub OmniRigModesMapToLabelAndAdifMode()
        File.WriteAllText(RigState, "rig1.status=On-line" & vbLf & "rig1.type=FT-991")
        Try
            UseRadio("General|RadioConn=OmniRig", "OmniRig|RigNr=1")
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.Text = "On-line (FT-991)"))
            ' The last is no mode: the previous one stays.
            For Each c In {"PM_SSB_L|LSB|SSB|1", "PM_SSB_U|USB|SSB|2", "PM_CW_L|CW|CW|3", "PM_DIG_U|Data|Data|4", "PM_FM|FM|FM|5", "PM_AM|AM|AM|6", "PM_TX|AM|AM|7"}
                Dim p = c.Split("|"c)
                ' Each row also sets a new frequency, p(3) followed by six zeros in Hz; for
                ' example, 4 gives 4000000 Hz, shown as "4,000.000". A matching TX label proves
                ' the rewrite was read, which is how the PM_TX row shows that AM stays.
                File.WriteAllText(RigState, "rig1.status=On-line" & vbLf & "rig1.type=FT-991" & vbLf & "rig1.mode=" & p(0) & vbLf & "rig1.freqa=" & p(3) & "000000")
                Assert.True(WaitFor(Function() Forms.Form1.lblTXFreq.Text = p(3) & ",000.000" AndAlso Forms.Form1.lblMode.Text = p(1) AndAlso
                                        Forms.Form1.MyOmniRig.modeadif = p(2)), p(0))
            Next
        Finally
            OnUi(Sub() Forms.Form1.MyOmniRig.StopOmniRig())
            File.Delete(RigState)
        End Try
    End Sub
End Class
