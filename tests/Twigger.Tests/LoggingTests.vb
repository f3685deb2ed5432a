''' <summary>
''' Logging QSOs (main and mini window), the QSO clock, callsign help, signal reports, the
''' log grid, editing, deleting, importing and exporting QSOs. The radio is set the way the TCI path
''' does it (TCIinterface.parseTCI with the SDR program's messages).
''' </summary>
Public Class LoggingTests

    ''' <summary>Own INI applied as Setup's save does, an empty log plus qsos, radio on 14.074 MHz USB.</summary>
    Private Shared Sub Ready(ParamArray qsos As QSOEntry())
        ' The INI is written fresh for every test; QRZ|UseAZPrevQSO=1 makes callsign help take the
        ' azimuth of a previous QSO, and the locator is the base for computed azimuths.
        WriteIni("General|Callsign=DL9TST", "General|RadioConn=TCI", "General|IsDataMigrated=1", "General|Locator=JO62QM",
                 "TCI|IP=127.0.0.1", "TCI|Port=1", "UDP|IP=127.0.0.1", "UDP|Port=12060", "Misc|Debug=0", "QRZ|UseAZPrevQSO=1")
        Dim logger As New SQLiteLogger(DbFile)
        ' The database is shared by all tests, so every stored QSO is deleted before the test's
        ' own ones are inserted.
        For Each q In logger.LoadAllQSOs_List(0) : logger.DeleteQSO(q.ID) : Next
        For Each q In qsos : logger.InsertQSO(q) : Next
        OnUi(Sub() Forms.Form1.Show())
        ' Waits until the country data has loaded, which the locator and azimuth checks need.
        Assert.True(WaitFor(Function() Forms.Form1.lblCountryCount.Text.StartsWith("Countries loaded: "), 30))
        OnUi(Sub()
                 ' With restartTCI False, initApp re-applies the INI without restarting the TCI
                 ' link; the radio state is then fed straight in through parseTCI.
                 Forms.Form1.restartTCI = False
                 Forms.Form1.initApp()
                 ' The vfo message carries 14074000 Hz, which a saved QSO shows as 14.074 MHz on
                 ' band 20M.
                 TCIinterface.parseTCI("vfo:0,0,14074000;")
                 TCIinterface.parseTCI("modulation:0,usb;")
                 ' Clears the entry fields left by the previous test.
                 Forms.Form1.clearQSOData()
             End Sub)
        Reload()
    End Sub

    Private Shared Sub Reload()
        ' ReadSQLiteAndDisplayInGrid returns a Task, which is handed out through OnUi, so the wait
        ' is on the reload itself finishing.
        Dim t As Task = OnUi(Function() Forms.Form1.ReadSQLiteAndDisplayInGrid(0))
        Assert.True(WaitFor(Function() t.IsCompleted))
    End Sub

    Private Shared Function Qso(callsign As String, day As Date, band As String, Optional antAz As String = "", Optional freq As Double = 14.074) As QSOEntry
        ' TIME_ON is always 09:30:00, the time the dupe messages below quote; each QSO gets its
        ' own GUID.
        Return New QSOEntry With {.Callsign = callsign, .QSO_DATE = day, .TIME_ON = New TimeSpan(9, 30, 0), .FREQ = freq, .FREQ_RX = freq,
            .BAND = band, .MODE = "SSB", .RST_SENT = "59", .RST_RCVD = "59", .ANT_AZ = antAz, .GUID = Guid.NewGuid().ToString(), .STATION_CALLSIGN = "DL9TST"}
    End Function

    ''' <summary>Raises a control's event the way Windows Forms does (OnKeyDown, OnClick, ...).</summary>
    Private Shared Sub Raise(c As Object, name As String, e As EventArgs)
        ' GetMethod searches the runtime type and includes non-public members, so the protected
        ' On... methods of controls are reached; e is passed as their single argument.
        c.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(c, {e})
    End Sub

    Private Shared Function Db() As List(Of QSOEntry)
        ' A new logger on each call reads the database as stored, not the grid.
        Return New SQLiteLogger(DbFile).LoadAllQSOs_List(0)
    End Function

    ''' <summary>The grid's callsigns, top down (on the UI thread).</summary>
    Private Shared Function GridCalls() As String
        ' Cells are read in row order, so the result shows the grid's current sort.
        Return String.Join(",", Forms.Form1.DataGridViewLog.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Callsign").Value)))
    End Function

    ''' <summary>Starts a UI action that opens a modal dialog of type T and returns the dialog;
    ''' while it is open the UI thread is reached through Invoke.</summary>
    Private Shared Function OpenModal(Of T As Form)(action As Action) As T
        ' Form1 is fetched on the UI thread once; its Invoke and BeginInvoke are then called from
        ' the test thread.
        Dim main As Form = OnUi(Function() CType(Forms.Form1, Form))
        ' BeginInvoke only queues the action, so OnUi returns before the action opens a modal
        ' dialog that would block it.
        OnUi(Sub() main.BeginInvoke(action))
        Dim found As T = Nothing
        Dim until = DateTime.Now.AddSeconds(15)
        Do While found Is Nothing AndAlso DateTime.Now < until
            Threading.Thread.Sleep(100)
            ' Invoke still works while the dialog is open because ShowDialog keeps pumping the UI
            ' thread's messages; the loop polls every 100 ms for up to 15 seconds.
            found = CType(main.Invoke(New Func(Of T)(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault())), T)
        Loop
        ' The test fails if no dialog of type T appeared in that time.
        Assert.NotNull(found)
        Return found
    End Function

    <Fact>
    Public Sub MainWindowLogsQsoWithEnterAndSaveIcon()
        ' QSOs dated tomorrow sort above today's, so the new QSO lands below them, and seeing it
        ' as the current row shows that the grid scrolled to it.
        Dim tomorrow = Date.UtcNow.Date.AddDays(1)
        Ready(Qso("K1AAA", tomorrow, "20M"), Qso("K2BBB", tomorrow, "20M"), Qso("K3CCC", tomorrow, "20M"))
        OnUi(Sub()
                 Dim f = Forms.Form1
                 f.tbCall.Text = "dl1abc"
                 ' The call field turns typed text into upper case at once.
                 Assert.Equal("DL1ABC", f.tbCall.Text)
                 f.tbName.Text = "Hans"
                 f.tbQTH.Text = "Berlin"
                 f.tbComment.Text = "first" & vbLf & "line"
                 ' Enter in the call field logs the QSO; the call moves to the previous-QSO label
                 ' and the fields reset, with RST sent back at 59.
                 Raise(f.tbCall, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                 Assert.Equal("DL1ABC", f.lblPrevQSO.Text)
                 Assert.True(f.lblPrevQSO.Visible)
                 Assert.Equal("", f.tbCall.Text)
                 Assert.Equal("", f.tbName.Text)
                 Assert.Equal("59", f.tbRSTSent.Text)
             End Sub)
        ' the grid shows the new QSO at once, below the three of tomorrow, and scrolls to it
        Assert.True(WaitFor(Function() Forms.Form1.DataGridViewLog.Rows.Count = 4 AndAlso
                                CStr(Forms.Form1.DataGridViewLog.CurrentRow?.Cells("Callsign").Value) = "DL1ABC"))
        Dim saved = Db().Single(Function(q) q.Callsign = "DL1ABC")
        Assert.Equal(14.074, saved.FREQ)
        Assert.Equal("20M", saved.BAND)
        Assert.Equal("SSB", saved.MODE)
        Assert.Equal("Hans", saved.NAME)
        Assert.Equal("Berlin", saved.QTH)
        ' The line break in the comment is stored as a space.
        Assert.Equal("first line", saved.COMMENT)
        Assert.Equal("DL9TST", saved.STATION_CALLSIGN)

        ' the save icon logs too; the clear icon empties the fields
        OnUi(Sub()
                 Forms.Form1.tbCall.Text = "OK1XYZ"
                 ' PictureBox1 is the save icon, and it logs OK1XYZ just as Enter does.
                 Raise(Forms.Form1.PictureBox1, "OnClick", EventArgs.Empty)
                 Forms.Form1.tbCall.Text = "F5ABC"
                 Forms.Form1.tbName.Text = "Jean"
                 ' The clear icon empties the fields without logging, so F5ABC is not saved: 3 +
                 ' DL1ABC + OK1XYZ = 5.
                 Raise(Forms.Form1.pbClear, "OnClick", EventArgs.Empty)
                 Assert.Equal("", Forms.Form1.tbCall.Text)
                 Assert.Equal("", Forms.Form1.tbName.Text)
             End Sub)
        Assert.True(WaitFor(Function() Forms.Form1.DataGridViewLog.Rows.Count = 5))
        Assert.Contains("OK1XYZ", OnUi(AddressOf GridCalls))
        Assert.Equal(5, Db().Count)
        Assert.Equal("QSOs: 5", OnUi(Function() Forms.Form1.LblQSOCount.Text))
    End Sub

    <Fact>
    Public Sub MiniWindowLogsQsoWithFieldsInStep()
        Ready()
        OnUi(Sub()
                 Forms.mini.Show()
                 Forms.mini.tbCall.Text = "ea1xyz"
                 ' The mini window's fields feed the main window's, upper-cased.
                 Assert.Equal("EA1XYZ", Forms.Form1.tbCall.Text)
                 Forms.mini.tbName.Text = "Pepe"
                 ' Up in the mini RST field steps 59 to 59+5, and the main field follows.
                 Raise(Forms.mini.tbRSTSent, "OnKeyDown", New KeyEventArgs(Keys.Up))
                 Assert.Equal("59+5", Forms.Form1.tbRSTSent.Text)
                 Raise(Forms.mini.tbCall, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                 Assert.Equal("EA1XYZ", Forms.mini.lblPrevQSO.Text)
                 Assert.True(Forms.mini.lblPrevQSO.Visible)
                 Assert.Equal("", Forms.mini.tbCall.Text)
                 Assert.Equal("59", Forms.mini.tbRSTSent.Text)
                 Forms.mini.Hide()
             End Sub)
        Assert.True(WaitFor(Function() GridCalls() = "EA1XYZ"))
        ' Single also asserts that the log holds exactly this one QSO.
        Dim saved = Db().Single()
        Assert.Equal("Pepe", saved.NAME)
        Assert.Equal("59+5", saved.RST_SENT)
        Assert.Equal("59", saved.RST_RCVD)
    End Sub

    <Fact>
    Public Sub SaveQsoChecksCallsignAndFrequency()
        Ready()
        ' Empties the dialog queue, so Assert.Single below counts only this test's message box.
        While Dialogs.TryDequeue(Nothing) : End While
        OnUi(Sub()
                 Dim f = Forms.Form1
                 f.saveQSO(f)
                 Assert.Equal("Missing callsign", f.lblMsg.Text)
                 Assert.Equal(Drawing.Color.DarkRed, f.lblMsg.BackColor)
                 ' The message shows in the mini window too.
                 Assert.Equal("Missing callsign", Forms.mini.lblMsg.Text)
                 f.tbCall.Text = "K1"
                 f.saveQSO(f)
                 Assert.Equal("Callsign too short", f.lblMsg.Text)
                 Assert.Equal("K1", f.tbCall.Text)
                 ' no radio frequency: the message box, the call stays
                 TCIinterface.parseTCI("vfo:0,0,0;")
                 f.tbCall.Text = "K1ABC"
                 f.saveQSO(f)
                 ' The refused save keeps the call for another try.
                 Assert.Equal("K1ABC", f.tbCall.Text)
                 ' another form than the two windows reads no fields
                 f.saveQSO(New Form With {.Name = "other"})
                 Assert.Equal("Missing callsign", f.lblMsg.Text)
             End Sub)
        ' Of the four saves, only the zero-frequency one raised a dialog.
        Assert.Single(Dialogs) ' the box "Frequency missing, logging not available!"
        ' Gives any save that had started time to reach the database before it is checked for
        ' being empty.
        Threading.Thread.Sleep(500)
        Assert.Empty(Db())
    End Sub

    <Fact>
    Public Sub QsoClockStopsStartsAndGivesTheQsoTime()
        Ready()
        OnUi(Sub()
                 Dim f = Forms.Form1
                 Assert.True(f.TimerQSOTime.Enabled)
                 ' pbTimeStop stops the clock timer, greys the time and enables the play icon.
                 Raise(f.pbTimeStop, "OnClick", EventArgs.Empty)
                 Assert.False(f.TimerQSOTime.Enabled)
                 Assert.Equal(Drawing.Color.Gray, f.LabelTime.ForeColor)
                 Assert.True(f.pbTimePlay.Enabled)
                 ' While the timer is stopped this value stays, and it becomes the QSO's date and
                 ' time.
                 f.dtQSODateTime.Value = New Date(2024, 3, 15, 12, 34, 56)
             End Sub)
        ' A running clock would have overwritten the value during this pause.
        Threading.Thread.Sleep(1500) ' the stopped clock keeps its time
        OnUi(Sub()
                 Forms.Form1.tbCall.Text = "G4XYZ"
                 Forms.Form1.saveQSO(Forms.Form1)
                 ' the mini window's time label starts it again
                 Raise(Forms.mini.LblTimeOn, "OnClick", EventArgs.Empty)
                 Assert.True(Forms.Form1.TimerQSOTime.Enabled)
                 Assert.Equal(Drawing.Color.Yellow, Forms.mini.LblTimeOn.ForeColor)
             End Sub)
        ' Once the clock runs again, both time labels agree and the picker is back within 5
        ' seconds of UTC now.
        Assert.True(WaitFor(Function() Forms.Form1.LabelTime.Text = Forms.mini.LblTimeOn.Text AndAlso
                                Math.Abs((Date.UtcNow - Forms.Form1.dtQSODateTime.Value).TotalSeconds) < 5))
        Assert.True(WaitFor(Function() Db().Count = 1))
        Dim saved = Db().Single()
        ' The saved date and time are the ones set while the clock was stopped, not the moment of
        ' saving.
        Assert.Equal(New Date(2024, 3, 15), saved.QSO_DATE.Value)
        Assert.Equal(New TimeSpan(12, 34, 56), saved.TIME_ON.Value)
    End Sub

    <Fact>
    Public Sub CallsignHelpGivesLocatorAzimuthAndDupe()
        ' DL2DUP is already logged today on 20M with azimuth 123.
        Ready(Qso("DL2DUP", Date.UtcNow.Date, "20M", "123"))
        OnUi(Sub() Forms.Form1.tbCall.Text = "g4abc")
        ' Callsign help fills the locator later, so the test waits for it.
        Assert.True(WaitFor(Function() Forms.Form1.tbLocator.Text <> ""))
        OnUi(Sub()
                 Dim f = Forms.Form1
                 Assert.Equal("G4ABC", f.tbCall.Text)
                 ' The locator comes from the country data and the azimuth from the INI's own
                 ' locator JO62QM.
                 Assert.Equal("IO92GS", f.tbLocator.Text) ' England in the country data
                 Assert.Equal("277", f.tbAzimuth.Text) ' from JO62QM
                 Assert.Equal("277", Forms.mini.tbAzimuth.Text)
                 f.clearQSOData()
                 f.tbCall.Text = "DL2DUP"
             End Sub)
        Assert.True(WaitFor(Function() Forms.Form1.lblMsg.Text.StartsWith("Dupe ")))
        OnUi(Sub()
                 ' The dupe message names the band and the earlier QSO's time.
                 Assert.Equal("Dupe 20M Time: 09:30:00", Forms.Form1.lblMsg.Text)
                 Assert.Equal(Drawing.Color.Yellow, Forms.Form1.lblMsg.BackColor)
                 ' use azimuth of previous QSO is set: the dupe's azimuth is taken
                 Assert.Equal("123", Forms.Form1.tbAzimuth.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub DupeRuleNeedsSameCallBandAndUtcDay()
        ' Only DL2DUP matches on call, band and UTC day: DL3OLD was logged yesterday, and DL4BND
        ' is on 40M at 7.074 MHz.
        Ready(Qso("DL2DUP", Date.UtcNow.Date, "20M", "123"), Qso("DL3OLD", Date.UtcNow.Date.AddDays(-1), "20M", "45"),
              Qso("DL4BND", Date.UtcNow.Date, "40M", "45", 7.074))
        ' The lower-case "dl2dup" is upper-cased by the call field and is still found as a dupe.
        For Each c In {"DL3OLD", "DL4BND", "dl2dup"}
            OnUi(Sub()
                     Forms.Form1.clearQSOData()
                     Forms.Form1.lblMsg.Text = ""
                     Forms.Form1.tbCall.Text = c
                 End Sub)
            ' A filled azimuth shows that the lookup ran; the short pause then lets a dupe message
            ' appear before it is read.
            Assert.True(WaitFor(Function() Forms.Form1.tbAzimuth.Text <> ""))
            Threading.Thread.Sleep(300)
            Assert.Equal(If(c = "dl2dup", "Dupe 20M Time: 09:30:00", ""), OnUi(Function() Forms.Form1.lblMsg.Text))
        Next
        ' with OmniRig the band comes from its RX frequency; without "use azimuth of previous QSO"
        ' the country data's azimuth stays
        OnUi(Sub()
                 ' With the TCI frequency at 0, the 20M dupe can only be found through OmniRig's
                 ' 14074.
                 TCIinterface.parseTCI("vfo:0,0,0;")
                 Forms.Form1.radioConn = "OmniRig"
                 Forms.Form1.MyOmniRig.RXFreq = 14074
                 Forms.Form1.UseAZPrevQSO = False
                 Forms.Form1.clearQSOData()
                 Forms.Form1.lblMsg.Text = ""
                 Forms.Form1.tbCall.Text = "DL2DUP"
             End Sub)
        Assert.True(WaitFor(Function() Forms.Form1.tbAzimuth.Text <> ""))
        Threading.Thread.Sleep(300)
        Assert.Equal("Dupe 20M Time: 09:30:00", OnUi(Function() Forms.Form1.lblMsg.Text))
        ' With UseAZPrevQSO off, the dupe's 123 is not taken.
        Assert.NotEqual("123", OnUi(Function() Forms.Form1.tbAzimuth.Text))
        OnUi(Sub()
                 ' Form1 is shared by all tests, so the radio and the azimuth switch are set back.
                 Forms.Form1.radioConn = "TCI"
                 Forms.Form1.UseAZPrevQSO = True
             End Sub)
    End Sub

    <Fact>
    Public Sub SignalReportsStepWithKeysWheelAndMode()
        Ready()
        OnUi(Sub()
                 Dim f = Forms.Form1
                 Raise(f.tbRSTSent, "OnKeyDown", New KeyEventArgs(Keys.Up))
                 Assert.Equal("59+5", f.tbRSTSent.Text)
                 ' One wheel notch down (-120) and one Down key step the report from 59 through 58
                 ' to 57, and the mini window shows the same.
                 Raise(f.tbRSTRec, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120))
                 Raise(f.tbRSTRec, "OnKeyDown", New KeyEventArgs(Keys.Down))
                 Assert.Equal("57", f.tbRSTRec.Text)
                 Assert.Equal("57", Forms.mini.tbRSTRec.Text)
                 ' Although the mini field shows 57, one notch up there gives 59+5 in the main
                 ' field, because the mini window steps from its own state.
                 Raise(Forms.mini.tbRSTRec, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
                 Assert.Equal("59+5", f.tbRSTRec.Text) ' the mini window keeps its own step
                 ' Twenty more Up steps from 59+5 stop at 59+30.
                 For i = 1 To 20 : Raise(f.tbRSTSent, "OnKeyDown", New KeyEventArgs(Keys.Up)) : Next
                 Assert.Equal("59+30", f.tbRSTSent.Text)
                 ' Switching to CW sets the reports to 599 in both windows; back on a voice mode
                 ' they reset to 59.
                 TCIinterface.parseTCI("modulation:0,cw;")
                 Assert.Equal("599", f.tbRSTSent.Text)
                 Assert.Equal("599", Forms.mini.tbRSTRec.Text)
                 TCIinterface.parseTCI("modulation:0,lsb;")
                 Assert.Equal("59", f.tbRSTSent.Text)
                 Assert.Equal("59", f.tbRSTRec.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub LogGridFormatsHidesSortsAndCounts()
        ' The QSOs are inserted out of date order, and the grid shows the latest date first.
        Ready(Qso("K1AAA", New Date(2024, 3, 15), "20M"), Qso("W1ZZZ", New Date(2024, 3, 16), "20M"), Qso("G0MMM", New Date(2024, 3, 14), "20M"))
        OnUi(Sub()
                 Dim g = Forms.Form1.DataGridViewLog
                 Assert.Equal("QSOs: 3", Forms.Form1.LblQSOCount.Text)
                 ' These bookkeeping columns are hidden.
                 For Each c In {"ID", "GUID", "SRC", "CREATED_UTC", "STATION_CALLSIGN"}
                     Assert.False(g.Columns(c).Visible)
                 Next
                 Assert.True(g.Columns("Callsign").Visible)
                 Assert.Equal("W1ZZZ", g.Rows(0).Cells("Callsign").Value)
                 Assert.Equal("2024-03-16", g.Rows(0).Cells("QSO_DATE").FormattedValue)
                 Assert.Equal("09:30:00", g.Rows(0).Cells("TIME_ON").FormattedValue)
                 ' FREQ is shown in kHz with three decimals in the current culture's format:
                 ' 14.074 MHz becomes 14074 formatted with N3.
                 Assert.Equal(14074.0.ToString("N3"), g.Rows(0).Cells("FREQ").FormattedValue)
                 ' A header click with row index -1 sorts by that column, ascending first.
                 Raise(g, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(g.Columns("Callsign").Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
                 Assert.Equal("G0MMM,K1AAA,W1ZZZ", GridCalls())
                 Assert.Equal("QSOs: 3", Forms.Form1.LblQSOCount.Text)
                 ' A second click reverses the order and brings W1ZZZ back on top.
                 Raise(g, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(g.Columns("Callsign").Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
                 Assert.Equal("W1ZZZ", g.Rows(0).Cells("Callsign").Value)
             End Sub)
    End Sub

    <Fact>
    Public Sub GridShowsFrequenciesInKhz()
        ' 0.4725 MHz shows as 472.5 kHz in the grid.
        Dim lowBand = Qso("OH1LF", New Date(2024, 3, 15), "630M", freq:=0.4725)
        Dim noRx = Qso("K1NRX", New Date(2024, 3, 14), "40M", freq:=7.0745)
        ' A missing RX frequency shows as an empty cell, not as 0.
        noRx.FREQ_RX = Nothing
        Ready(lowBand, noRx)
        OnUi(Sub()
                 Dim g = Forms.Form1.DataGridViewLog
                 ' Row 0 is the 15 March QSO, since newer dates come first.
                 Assert.Equal(472.5.ToString("N3"), g.Rows(0).Cells("FREQ").FormattedValue)
                 Assert.Equal(7074.5.ToString("N3"), g.Rows(1).Cells("FREQ").FormattedValue)
                 Assert.Equal("", g.Rows(1).Cells("FREQ_RX").FormattedValue)
             End Sub)
    End Sub

    <Fact>
    Public Sub EditQsoFromGridChangesDatabaseAndGrid()
        Ready(Qso("K1AAA", New Date(2024, 3, 15), "20M"), Qso("F5OLD", New Date(2024, 3, 14), "40M", freq:=7.1))
        ' A double-click on column 1 of row 1 opens the editor for F5OLD, the older QSO in the
        ' second row.
        Dim edit = OpenModal(Of QSOEdit)(Sub() Raise(Forms.Form1.DataGridViewLog, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 1)))
        ' The dialog's own Invoke runs this on the UI thread while the dialog is modal.
        edit.Invoke(Sub()
                        Assert.Equal("F5OLD", edit.tbCallsign.Text)
                        Assert.Equal(New Date(2024, 3, 14), edit.dtDate.Value.Date)
                        ' The editor shows the frequency in MHz as a Decimal.
                        Assert.Equal(7.1D, edit.numFreq.Value)
                        edit.tbName.Text = "Jean"
                        edit.tbCallsign.Text = "f5new"
                        edit.btnSave.PerformClick()
                    End Sub)
        ' The edited row keeps its place, now with the upper-cased call and the new name.
        Assert.True(WaitFor(Function() GridCalls() = "K1AAA,F5NEW" AndAlso CStr(Forms.Form1.DataGridViewLog.CurrentRow.Cells("NAME").Value) = "Jean"))
        Dim row = Db().Single(Function(q) q.Callsign = "F5NEW")
        Assert.Equal("Jean", row.NAME)
        Assert.Equal(New Date(2024, 3, 14), row.QSO_DATE.Value)
        Assert.Equal(7.1, row.FREQ)
        ' Ctrl-E in the grid opens the current row; Cancel changes nothing
        OnUi(Sub() Forms.Form1.DataGridViewLog.CurrentCell = Forms.Form1.DataGridViewLog.Rows(0).Cells(1))
        ' Ctrl-E opens the row of the current cell, here K1AAA.
        edit = OpenModal(Of QSOEdit)(Sub() Raise(Forms.Form1.DataGridViewLog, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.E)))
        edit.Invoke(Sub()
                        Assert.Equal("K1AAA", edit.tbCallsign.Text)
                        edit.tbName.Text = "changed"
                        edit.btnCancel.PerformClick()
                    End Sub)
        Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of QSOEdit)().Count() = 0))
        ' Cancel leaves the stored name as it was, empty.
        Assert.Equal("", Db().Single(Function(q) q.Callsign = "K1AAA").NAME)
    End Sub

    <Fact>
    Public Sub DeleteQsosAfterConfirmation()
        Ready(Qso("K1AAA", New Date(2024, 3, 15), "20M"), Qso("K2BBB", New Date(2024, 3, 14), "20M"),
              Qso("K3CCC", New Date(2024, 3, 13), "20M"), Qso("K4DDD", New Date(2024, 3, 12), "20M"))
        While Dialogs.TryDequeue(Nothing) : End While
        OnUi(Sub()
                 Dim g = Forms.Form1.DataGridViewLog
                 ' The current cell is set first; after ClearSelection, rows 1 and 2 (K2BBB,
                 ' K3CCC) are the selected ones for the Delete key.
                 g.CurrentCell = g.Rows(2).Cells(1)
                 g.ClearSelection()
                 g.Rows(1).Selected = True
                 g.Rows(2).Selected = True
                 ' Delete removes every selected row after one confirmation, which leaves K1AAA
                 ' and K4DDD.
                 Raise(g, "OnKeyDown", New KeyEventArgs(Keys.Delete))
                 Assert.Equal("K1AAA,K4DDD", GridCalls())
                 Assert.Equal("QSOs: 2", Forms.Form1.LblQSOCount.Text)
                 g.CurrentCell = g.Rows(1).Cells(1)
                 ' The context menu deletes the current row, K4DDD.
                 Forms.Form1.ToolStripMenuItemDeleteQSO.PerformClick()
             End Sub)
        ' Each delete path asks once under its own title, compared here as the text before the
        ' first colon; both answers let the deletion go ahead.
        Assert.Equal({"Confirm Deletion", "Confirm delete"}, Dialogs.Select(Function(d) d.Split(":"c)(0)))
        Assert.Equal("K1AAA", OnUi(AddressOf GridCalls))
        Assert.Equal("K1AAA", Db().Single().Callsign)
    End Sub

    <Fact>
    Public Sub ImportAdifFilesSkipsAndReloadsGrid()
        Dim known = Qso("K1AAA", New Date(2024, 3, 15), "20M")
        known.GUID = "known-guid"
        Ready(known)
        ' With IsDataMigrated at 0 the import counts as a migration: afterwards the files are
        ' moved away and the flag is set back to 1.
        helper.INI_WriteValueToFile("General", "IsDataMigrated", "0", IniFile)
        Dim dir = Path.Combine(Path.GetTempPath(), "logging-import-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file1 = Path.Combine(dir, "contest.adi")
        ' Each ADIF field is written as <NAME:length>value. Of these five records, K1AAA repeats
        ' the stored GUID and W2OTH belongs to station N0CLL, so both are skipped; W3NEW (station
        ' dl9tst in lower case), W4NEW and W5NEW without a band are imported.
        File.WriteAllText(file1, "header <ADIF_VER:5>3.1.0 <EOH>" & vbLf &
            "<CALL:5>K1AAA <QSO_DATE:8>20240315 <TIME_ON:6>093000 <FREQ:6>14.074 <GUID:10>known-guid <EOR>" & vbLf &
            "<CALL:5>W2OTH <QSO_DATE:8>20240315 <TIME_ON:4>1000 <FREQ:6>14.074 <STATION_CALLSIGN:5>N0CLL <EOR>" & vbLf &
            "<CALL:5>W3NEW <QSO_DATE:8>20240316 <TIME_ON:4>1100 <FREQ:6>14.074 <BAND:3>20m <MODE:3>FT8 <STATION_CALLSIGN:6>dl9tst <EOR>" & vbLf &
            "<CALL:5>W4NEW <QSO_DATE:8>20240316 <TIME_ON:4>1200 <FREQ:5>7.074 <BAND:3>40m <MODE:2>CW <NAME:3>Bob <EOR>" & vbLf &
            "<CALL:5>W5NEW <QSO_DATE:8>20240316 <TIME_ON:4>1300 <FREQ:5>7.074 <MODE:2>CW <EOR>" & vbLf)
        Dim file2 = Path.Combine(dir, "second.adi")
        File.WriteAllText(file2, "<CALL:5>W6SEC <QSO_DATE:8>20240317 <TIME_ON:4>0800 <FREQ:6>21.074 <EOR>")
        Dim importForm As Import = Nothing
        OnUi(Sub()
                 importForm = New Import(New SQLiteLogger(DbFile))
                 importForm.Show()
                 ' Both files are queued before the import starts; with W6SEC from the second
                 ' file, that makes 4 imported and 2 skipped.
                 importForm.PreloadAdifFiles({file1, file2})
                 importForm.BtnImport.PerformClick()
                 ' A second click while the import runs starts no second import, and browsing
                 ' stays disabled meanwhile.
                 importForm.BtnImport.PerformClick() ' while the import runs, a second one starts not
                 Assert.False(importForm.btnBrowseAdifFile.Enabled)
             End Sub)
        ' The buttons are enabled again only once the whole import is done.
        Assert.True(WaitFor(Function() importForm.rtImportInfo.Text.Contains("Total: Imported=4, Skipped=2, Errors=0") AndAlso
                                importForm.BtnImport.Enabled AndAlso importForm.btnBrowseAdifFile.Enabled))
        Dim summary = OnUi(Function() importForm.rtImportInfo.Text)
        ' The second file is finished exactly once, so the double click did not run it twice.
        Assert.Single(summary.Split({vbLf}, StringSplitOptions.None), Function(l) l.StartsWith("Finished second.adi"))
        Assert.Contains("duplicate K1AAA 20240315 093000", summary)
        Assert.Contains("foreign QSO W2OTH/N0CLL", summary)
        Assert.True(WaitFor(Function() Forms.Form1.DataGridViewLog.Rows.Count = 5))
        ' The grid order is newest first: W6SEC on 17 March, then the 16 March QSOs by time, then
        ' K1AAA.
        Assert.Equal("W6SEC,W5NEW,W4NEW,W3NEW,K1AAA", OnUi(AddressOf GridCalls))
        Assert.Equal("Bob", Db().Single(Function(q) q.Callsign = "W4NEW").NAME)
        ' the files were a migration: moved away and the INI marked
        Assert.False(File.Exists(file1))
        Assert.Equal("1", helper.INI_ReadValueFromFile("General", "IsDataMigrated", "", IniFile))
        OnUi(Sub() importForm.Close())
    End Sub

    <Fact>
    Public Sub ImportSkipRules()
        Ready()
        Dim logger As New SQLiteLogger(DbFile)
        Dim file1 = Path.Combine(Path.GetTempPath(), "logging-rules-" & Guid.NewGuid().ToString("N") & ".adi")
        ' The records in order are: #1 K1AAA, #2 the same again, #3 without CALL, #4 without
        ' QSO_DATE, #5 K3CCC without TIME_ON but with a comma frequency and its own DXCC and
        ' COUNTRY, and #6 K4BAD with month 13.
        File.WriteAllText(file1,
            "<CALL:5>K1AAA <QSO_DATE:8>20240315 <TIME_ON:4>0930 <FREQ:6>14.074 <EOR>" &
            "<CALL:5>K1AAA <QSO_DATE:8>20240315 <TIME_ON:4>0930 <FREQ:6>14.074 <EOR>" &
            "<QSO_DATE:8>20240315 <TIME_ON:4>0931 <EOR>" &
            "<CALL:5>K2BBB <TIME_ON:4>0932 <EOR>" &
            "<CALL:5>K3CCC <QSO_DATE:8>20240315 <FREQ:6>14,074 <STATION_CALLSIGN:6>DL9TST <DXCC:3>291 <COUNTRY:13>United States <EOR>" &
            "<CALL:5>K4BAD <QSO_DATE:8>20241301 <TIME_ON:4>0933 <EOR>")
        Dim lines As New List(Of String)
        ' The callback receives a message and a second value; only the messages are kept.
        Dim result = logger.ImportSingleAdiFileAsync(file1, False, Sub(m, c) lines.Add(m)).Result
        ' #1, #5 and #6 are imported; the duplicate #2 is skipped, and so are #3 and #4 for
        ' missing CALL or date.
        Assert.Equal((3, 3, 0), (result.Imported, result.Skipped, result.Errors))
        ' a date that is no calendar date loads as none, and the rows after it still load
        Assert.Equal({"K4BAD", "K1AAA", "K3CCC"}, logger.LoadAllQSOs_List(0).Select(Function(q) q.Callsign))
        Assert.Null(logger.LoadAllQSOs_List(0)(0).QSO_DATE)
        Assert.Contains(lines, Function(l) l.Contains("duplicate K1AAA 20240315 0930"))
        Assert.Contains(lines, Function(l) l.Contains("missing CALL/DATE in entry #3"))
        Assert.Contains(lines, Function(l) l.Contains("missing CALL/DATE in entry #4"))
        Dim k3 = logger.LoadAllQSOs_List(0).Single(Function(q) q.Callsign = "K3CCC")
        ' "14,074" is read as 14.074 MHz.
        Assert.Equal(14.074, k3.FREQ)
        Assert.Equal("291", k3.DXCC)
        ' The DXCC given in the file is kept and marked as coming from ADIF.
        Assert.Equal("ADIF", k3.CountrySource)
        ' the same file again: all records known by their hash; the file stays (no migration)
        result = logger.ImportSingleAdiFileAsync(file1, False).Result
        ' A second import skips all six records, the three refused ones included.
        Assert.Equal((0, 6, 0), (result.Imported, result.Skipped, result.Errors))
        ' Ready wrote IsDataMigrated=1, so this was no migration and the file is not moved.
        Assert.True(File.Exists(file1))
        ' A file that does not exist counts as one error and raises no exception.
        Assert.Equal(1, logger.ImportSingleAdiFileAsync(file1 & ".missing", False).Result.Errors)
    End Sub

    <Fact>
    Public Sub ExportWritesEveryQso()
        Dim q3 = Qso("K3CCC", New Date(2024, 3, 13), "40M", freq:=7.074)
        ' The comment holds a comma and quotes, to test CSV quoting.
        q3.COMMENT = "nice, ""loud"""
        Ready(Qso("K1AAA", New Date(2024, 3, 15), "20M"), Qso("K2BBB", New Date(2024, 3, 14), "20M"), q3)
        Dim csv = Path.Combine(Path.GetTempPath(), "logging-export-" & Guid.NewGuid().ToString("N") & ".csv")
        Dim dlg = OpenModal(Of export)(Sub() Forms.Form1.ToolStripMenuItemExport.PerformClick())
        ' ExportToCsv returns the number of QSOs written, and it runs on the UI thread through the
        ' dialog.
        Dim count = CInt(dlg.Invoke(New Func(Of Integer)(Function() dlg.ExportToCsv(csv))))
        dlg.Invoke(Sub() dlg.btnClose.PerformClick())
        Assert.Equal(3, count)
        Dim lines = File.ReadAllLines(csv)
        ' The file has one header line plus one line per QSO.
        Assert.Equal(4, lines.Length)
        Assert.StartsWith("ID,Callsign,QSO_DATE,TIME_ON,FREQ,", lines(0))
        ' Rows come newest first, with dates as yyyy-MM-dd and FREQ in MHz with a dot.
        Assert.Contains(",K1AAA,2024-03-15,09:30:00,14.074,", lines(1))
        Assert.Contains(",K3CCC,2024-03-13,09:30:00,7.074,", lines(3))
        ' The field is wrapped in quotes and its inner quotes are doubled: nice, "loud" becomes
        ' "nice, ""loud""", and the VB literal doubles each quote once more.
        Assert.Contains(",""nice, """"loud"""""",", lines(3))
    End Sub

    <Fact>
    Public Sub SQLiteLoggerUpdatesAndDeletes()
        Ready()
        Dim logger As New SQLiteLogger(DbFile)
        Dim updated As New List(Of Long)
        ' QSOUpdated passes the id of each updated row.
        AddHandler logger.QSOUpdated, Sub(id) updated.Add(id)
        Dim a = Qso("K1AAA", New Date(2024, 3, 15), "20M")
        a.DXCC = "291" : a.COUNTRY = "United States" : a.CountrySource = "ADIF"
        logger.InsertQSO(a)
        logger.InsertQSO(Qso("K2BBB", New Date(2024, 3, 14), "20M"))
        Dim rows = logger.LoadAllQSOs_List(0)
        Dim k1 = rows.Single(Function(q) q.Callsign = "K1AAA")
        ' an edit of other fields keeps the country
        k1.NAME = "Al" : k1.FREQ = 14.2 : k1.TIME_ON = New TimeSpan(23, 5, 9)
        logger.UpdateQSO(k1)
        Dim back = logger.LoadAllQSOs_List(0).Single(Function(q) q.ID = k1.ID)
        Assert.Equal(("Al", 14.2, New TimeSpan(23, 5, 9), "291", "United States"), (back.NAME, back.FREQ.Value, back.TIME_ON.Value, back.DXCC, back.COUNTRY))
        ' another call drops the country
        k1.Callsign = "K1ZZZ"
        logger.UpdateQSO(k1)
        back = logger.LoadAllQSOs_List(0).Single(Function(q) q.ID = k1.ID)
        Assert.Equal(("K1ZZZ", "", ""), (back.Callsign, back.DXCC, back.COUNTRY))
        ' The two UpdateQSO calls raised the event twice, both times with the same id.
        Assert.Equal({k1.ID, k1.ID}, updated)
        Dim k2 = rows.Single(Function(q) q.Callsign = "K2BBB")
        ' The property name RSTSent is mapped to the RST_SENT column.
        logger.UpdateQSOField(k2.ID, "RSTSent", "57") ' a property name maps to its column
        Assert.Equal("57", logger.LoadAllQSOs_List(0).Single(Function(q) q.ID = k2.ID).RST_SENT)
        ' delete removes that row only; an unknown id is no error
        logger.DeleteQSO(k1.ID)
        ' An id with no row is ignored.
        logger.DeleteQSO(99999)
        Assert.Equal("K2BBB", logger.LoadAllQSOs_List(0).Single().Callsign)
    End Sub
End Class
