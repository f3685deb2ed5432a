Imports System.Reflection

''' <summary>
''' The program's own windows: Setup, the mini window, the tray icon and menu, the main menu, About
''' with the donation key, the debug console and the saved window positions.
''' </summary>
Public Class WindowsTests
    ''' <summary>
    ''' Entries are "Section|Key=Value"; StartWith drops any base entry whose Section|Key a test
    ''' passes, so each test names only what differs.
    ''' </summary>
    Private Shared ReadOnly BaseIni As String() = {"General|Callsign=DL9WIN", "General|RadioConn=TCI", "General|IsDataMigrated=1",
        "General|Locator=JO62QM", "TCI|IP=127.0.0.1", "TCI|Port=1", "UDP|IP=127.0.0.1", "UDP|Port=12060", "Misc|Debug=0"}
    ''' <summary>
    ''' One left-button event at 0,0 is reused for MouseDown, MouseMove and MouseUp and as the tray
    ''' click.
    ''' </summary>
    Private Shared ReadOnly LeftButton As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)

    ''' <summary>Writes the base INI with the given entries instead of its own, shows the main window
    ''' and reads the INI the way the program applies it (readIni).</summary>
    Private Shared Sub StartWith(ParamArray entries As String())
        ' A key is the text before the first "=", so "Misc|Debug=1" removes the base
        ' "Misc|Debug=0" and is added in its place.
        Dim keys = entries.Select(Function(e) e.Split("="c)(0)).ToList()
        WriteIni(BaseIni.Where(Function(b) Not keys.Contains(b.Split("="c)(0))).Concat(entries).ToArray())
        OnUi(Sub() Forms.Form1.Show())
        ' Waits for the country list that Show started loading, so readIni and the later checks do
        ' not run while it is still loading.
        Assert.True(WaitFor(Function() Forms.Form1.lblCountryCount.Text.StartsWith("Countries loaded: ")))
        OnUi(Sub() Forms.Form1.readIni())
    End Sub

    Private Shared Function Ini(section As String, key As String) As String
        ' Reads back what the program wrote; a missing key gives "".
        Return helper.INI_ReadValueFromFile(section, key, "", IniFile)
    End Function

    ''' <summary>Raises a control's event (OnClick, OnMouseDown, …) as a click or press would.</summary>
    Private Shared Sub Fire(c As Control, name As String, e As EventArgs)
        ' The protected On… methods are found by reflection on Control, so the event reaches its
        ' handlers without a real mouse or click.
        GetType(Control).GetMethod("On" & name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    ''' <summary>Calls a form's own (private) event handler.</summary>
    Private Shared Sub CallHandler(target As Object, handler As String, e As EventArgs)
        ' The handler gets the target as its sender; the name must match the private method
        ' exactly, or GetMethod finds nothing.
        target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {target, e})
    End Sub

    ''' <summary>Runs action on the UI thread, answering its input boxes, and returns the text of its
    ''' last message box.</summary>
    Private Shared Function Say(action As Action, ParamArray answers As String()) As String
        ' Empties the recorded dialogs so LastOrDefault sees only the boxes raised by this action.
        While Dialogs.TryDequeue(Nothing) : End While
        ' Answers are queued in order for the input boxes the action opens.
        Array.ForEach(answers, AddressOf TestHost.Answers.Enqueue)
        OnUi(action)
        Dim last = Dialogs.LastOrDefault()
        ' A record reads "kind: text"; the part after the first ": " is returned, or Nothing when
        ' no box was shown.
        Return last?.Substring(last.IndexOf(": ") + 2)
    End Function

    <Fact>
    Public Sub SetupLoadsTheIniRefusesEachBadValueAndSaves()
        ' RigNr=2 selects rbRig2, and "~" in SpotComments separates the lines, which gives CQ and
        ' QRT.
        StartWith("OmniRig|RigNr=2", "Telnet|Host=127.0.0.1", "Telnet|Port=7398", "Misc|SpotComments=CQ~QRT")
        OnUi(Sub()
                 Forms.Form1.ToolStripMenuItemSetup.PerformClick()
                 Dim f = Forms.settings
                 Assert.True(f.Visible)
                 ' With no Telnet user or PST port in the INI, Setup shows the callsign as the
                 ' user and 12000 as the port.
                 Assert.Equal({"DL9WIN", "1", "JO62QM", "127.0.0.1", "DL9WIN", "12000"}, {f.tbCallsign.Text, f.tbTCIPort.Text, f.tbLocator.Text, f.tbTelnetHost.Text, f.tbTelnetUser.Text, f.tbPSTPort.Text})
                 Assert.True(f.rbRadioConnTCI.Checked AndAlso f.rbRig2.Checked AndAlso Not f.cbEnableTelnet.Checked)
                 Assert.Equal({"CQ", "QRT"}, f.tbSpotComments.Lines)
             End Sub)

        ' (check box to tick, field, bad value, message); each refusal keeps Setup open and restarts nothing
        Dim cases = {
            ("", "tbCallsign", "", "Please enter a callsign!"),
            ("", "tbTCIPort", "", "Please enter IP address and port for TCI connection"),
            ("cbEnableTelnet", "tbTelnetUser", "", "If telnet cluster is enabled, host/port/user are required!"),
            ("", "tbTCIIP", "127.0.0.256", "IP for TCI 127.0.0.256 is not valid!"),
            ("", "tbTCIPort", "x1", "Port TCI x1 is not valid!"),
            ("cbEnableUDP", "tbUDPIP", "1.2.3", "IP for UDP 1.2.3 is not valid!"),
            ("cbEnableUDP", "tbUDPPort", "p", "Port UDP p is not valid!"),
            ("cbQRZenabled", "tbQRZPassword", "", "If QRZ.com query is enabled you need to enter user and password (will be stored encrypted)"),
            ("cbQRZUpload", "tbQRZAPIKey", "", "In order to enable QRZ-Upload you have to provide an API key!"),
            ("cbClublogEnabled", "tbClublogPassword", "", "In order to enable Clublog-Upload you have to provide an email address and password!"),
            ("", "tbAdifPath", "/no/such/dir", "Selected adif path /no/such/dir is not valid or does not exist!"),
            ("", "tbLocator", "JO6", "Locator has a wrong format!"),
            ("cbEnablePST", "tbPSTPort", "p", "Port for PST-Rotator is not valid!"),
            ("cbEnablePST", "tbPSTIP", "1.2.3.4.5", "IP address for PST-Rotator is not valid!"),
            ("cbUDPReceive", "tbUDPReceiveIP", "", "If UDP receive is enabled we need: IP and Port"),
            ("cbUDPReceive", "tbUDPReceivePort", "p", "Port for UDP receive is not valid!")}
        ' Each case ticks its check box if one is named, puts in the bad value and tries Save,
        ' then restores the field and unticks the box, so the next case starts from a valid form.
        For Each c In cases
            Dim said = Say(Sub()
                               Dim f = Forms.settings
                               ' Find with True searches all nested controls; the first match is
                               ' used.
                               Dim box = f.Controls.Find(c.Item2, True)(0)
                               Dim good = box.Text
                               If c.Item1 <> "" Then CType(f.Controls.Find(c.Item1, True)(0), CheckBox).Checked = True
                               box.Text = c.Item3
                               f.btnSave.PerformClick()
                               box.Text = good
                               If c.Item1 <> "" Then CType(f.Controls.Find(c.Item1, True)(0), CheckBox).Checked = False
                           End Sub)
            ' The message repeats the bad value, so the case with "x1" expects "Port TCI x1 is not
            ' valid!".
            Assert.Equal(c.Item4, said)
            ' An open Setup and an unchanged callsign show that the refusal applied nothing; the
            ' expected message labels a failing case.
            OnUi(Sub() Assert.True(Forms.settings.Visible AndAlso Form1.myCallsign = "DL9WIN", c.Item4))
        Next

        ' a good save closes Setup, stores the values and applies them; spot comments one a line
        OnUi(Sub()
                 Dim f = Forms.settings
                 ' Lower-case input is saved upper-case; the blank and whitespace-only lines are
                 ' dropped, and the INI joins the rest with "~".
                 f.tbCallsign.Text = "dl7new"
                 f.tbSpotComments.Lines = {"CQ", "", "CQ DX", " "}
                 f.btnSave.PerformClick()
                 Assert.True(f.IsDisposed)
                 Assert.Equal("DL7NEW", Form1.myCallsign)
                 Assert.Equal({"CQ", "CQ DX"}, Forms.Form1.spotComments)
             End Sub)
        Assert.Equal("CQ~CQ DX", Ini("Misc", "SpotComments"))
        Assert.Equal("DL7NEW", Ini("General", "Callsign"))
    End Sub

    <Fact>
    Public Sub SetupSaveRestartsOnlyTheConnectionsThatChanged()
        StartWith("Telnet|Host=127.0.0.1", "Telnet|Port=7398", "Telnet|User=DL9WIN")
        ' (change in Setup, restartTCI, restartOmniRig, telnetNeedsRestart)
        ' (a switch of the radio connection or rig: RadioTests)
        Dim cases As (Action(Of settings), Boolean, Boolean, Boolean)() = {
            (Sub(f) f.tbCallsign.Text = "DL9WIN", False, False, False),
            (Sub(f) f.tbTCIPort.Text = "2", True, False, False),
            (Sub(f) f.tbTelnetHost.Text = "127.0.0.2", False, False, True)}
        ' Each case opens a new Setup, changes one field and saves: an unchanged callsign restarts
        ' nothing, a new TCI port flags only TCI, and a new telnet host flags only telnet.
        For Each c In cases
            OnUi(Sub()
                     Dim f = Forms.settings
                     f.Show()
                     c.Item1(f)
                     f.btnSave.PerformClick()
                     Assert.True(f.IsDisposed)
                     Assert.Equal((c.Item2, c.Item3, c.Item4), (Forms.Form1.restartTCI, Forms.Form1.restartOmniRig, Forms.Form1.telnetNeedsRestart))
                 End Sub)
        Next
    End Sub

    <Fact>
    Public Sub MiniKeepsFieldsInStepShowsMainAndSetupResizesAndClosesAsSet()
        StartWith("Misc|HideOnClose=1")
        OnUi(Sub()
                 ' Mini and main share the call and name fields both ways, and a call typed into
                 ' the mini shows up upper-cased in the main window.
                 Dim m = Forms.mini
                 m.Show()
                 m.tbCall.Text = "dk1abc"
                 Assert.Equal("DK1ABC", Forms.Form1.tbCall.Text)
                 Forms.Form1.tbName.Text = "Hans"
                 Assert.Equal("Hans", m.tbName.Text)
                 ' Clears the shared fields again before the next steps.
                 Forms.Form1.clearQSOData()

                 Forms.Form1.Hide()
                 ' The mini's main icon shows a main window that was hidden.
                 Fire(m.pbMain, "Click", EventArgs.Empty)
                 Assert.True(Forms.Form1.Visible)
                 Fire(m.pbSettings, "Click", EventArgs.Empty)
                 Assert.True(Forms.settings.Visible)
                 Forms.settings.Close()

                 ' the corner grip follows the mouse; the move icon hands the drag to Windows (user32)
                 Dim before = m.Size
                 ' The cursor moves by 30,20 between MouseDown and MouseMove while both events
                 ' carry 0,0, so the new size can only come from the cursor offset.
                 Cursor.Position = New Point(400, 400)
                 Fire(m.pbResize, "MouseDown", LeftButton)
                 Cursor.Position = New Point(430, 420)
                 Fire(m.pbResize, "MouseMove", LeftButton)
                 Fire(m.pbResize, "MouseUp", LeftButton)
                 Assert.Equal(New Size(before.Width + 30, before.Height + 20), m.Size)
                 ' The move icon is only pressed, to check that it is accepted; the drag itself
                 ' belongs to the window system.
                 Fire(m.pbMove, "MouseDown", LeftButton)

                 Fire(m.pbClose, "Click", EventArgs.Empty)
                 ' With HideOnClose=1 the close icon hides the mini and does not dispose it.
                 Assert.False(m.Visible Or m.IsDisposed)
             End Sub)
        ' Rereading with HideOnClose=0 makes the same icon close and dispose the mini.
        StartWith("Misc|HideOnClose=0")
        OnUi(Sub()
                 Dim m = Forms.mini
                 m.Show()
                 Fire(m.pbClose, "Click", EventArgs.Empty)
                 Assert.True(m.IsDisposed)
             End Sub)
    End Sub

    <Fact>
    Public Sub OnTopAndWindowPositionsAreSavedAndRestored()
        ' Both on-top flags start off, so each toggle can be seen turning them on.
        StartWith("Misc|OnTop=0", "Misc|MiniOnTop=0")
        OnUi(Sub()
                 Dim main = Forms.Form1
                 Assert.False(main.TopMost)
                 main.ToolStripMenuItemOnTop.PerformClick()
                 Assert.True(main.TopMost)
                 ' The menu item writes the flag at once, and readIni sets TopMost again after it
                 ' was cleared by hand.
                 Assert.Equal("1", Ini("Misc", "OnTop"))
                 main.TopMost = False
                 main.readIni()
                 Assert.True(main.TopMost)
                 main.ToolStripMenuItemOnTop.PerformClick()
                 Assert.Equal("0", Ini("Misc", "OnTop"))

                 Dim m = Forms.mini
                 m.Show()
                 Assert.False(m.TopMost)
                 ' The inactive pin switches the mini on top and writes MiniOnTop=1.
                 Fire(m.pbOnTopInactive, "Click", EventArgs.Empty)
                 Assert.Equal("1", Ini("Misc", "MiniOnTop"))
                 m.Location = New Point(321, 234)
                 ' A move writes the position at once; the size is stored when the mini closes,
                 ' and the new instance made after Close gets back both.
                 Assert.Equal("321", Ini("Geometry-mini", "Left"))
                 m.Size = New Size(330, 140)
                 m.Close()
                 m = Forms.mini
                 m.Show()
                 Assert.Equal(New Rectangle(321, 234, 330, 140), m.Bounds)
                 ' The restored mini is on top, with the active pin shown and the inactive one
                 ' hidden.
                 Assert.True(m.TopMost AndAlso m.pbOnTopActive.Visible AndAlso Not m.pbOnTopInactive.Visible)
                 Fire(m.pbOnTopActive, "Click", EventArgs.Empty)
                 Assert.Equal("0", Ini("Misc", "MiniOnTop"))
                 m.Close()

                 main.Location = New Point(123, 45)
                 ' The closed handler stores the main position and hides the tray icon; the icon
                 ' is shown again before RestorePosition puts the stored place back.
                 CallHandler(main, "Form1_FormClosed", New FormClosedEventArgs(CloseReason.UserClosing))
                 Assert.Equal({"123", "45"}, {Ini("Geometry-Form1", "Left"), Ini("Geometry-Form1", "Top")})
                 Assert.False(main.tray.Visible)
                 main.tray.Visible = True
                 main.Location = New Point(10, 10)
                 main.RestorePosition(main, Application.ProductName)
                 Assert.Equal(New Point(123, 45), main.Location)
             End Sub)
    End Sub

    <Fact>
    Public Sub TrayIconShowsMainAndItsMenuCentersAndOpensSetupAndAbout()
        StartWith()
        OnUi(Sub()
                 Dim main = Forms.Form1
                 main.Hide()
                 ' A left click on the tray icon, or a double click, shows the main window again.
                 CallHandler(main, "tray_MouseClick", LeftButton)
                 Assert.True(main.Visible)
                 main.Hide()
                 CallHandler(main, "tray_DoubleClick", EventArgs.Empty)
                 Assert.True(main.Visible)

                 ' A right click opens the tray form with its menu.
                 CallHandler(main, "tray_MouseClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                 Dim t = Forms.trayform
                 Assert.True(t.Visible AndAlso t.traymenu.Visible)
                 main.Location = New Point(0, 0)
                 t.ToolStripMenuItemCenter.PerformClick()
                 Dim screen = System.Windows.Forms.Screen.FromPoint(Cursor.Position).Bounds
                 ' Centring is checked against the screen under the cursor, to within a pixel for
                 ' odd halves: a 1024-wide screen and a 301-wide window at Left 361 give 722 + 301
                 ' − 1024 = −1.
                 Assert.InRange(main.Left * 2 + main.Width - screen.Width, -1, 1)
                 Assert.InRange(main.Top * 2 + main.Height - screen.Height, -1, 1)
                 t.ToolStripMenuItemSettings.PerformClick()
                 Assert.True(Forms.settings.Visible)
                 Forms.settings.Close()
                 ' the next right click opens the menu again, also where the tray form was left open
                 CallHandler(main, "tray_MouseClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                 ' The tray form left open is disposed and a new one takes its place.
                 Assert.True(t.IsDisposed)
                 t = Forms.trayform
                 Assert.True(t.Visible AndAlso t.traymenu.Visible)
                 t.ToolStripMenuItemAbout.PerformClick()
                 Assert.True(Forms.about.Visible)
                 Forms.about.Close()
                 main.Hide()
                 t.ToolStripMenuItemShowMain.PerformClick()
                 ' Show main also disposes the tray form.
                 Assert.True(main.Visible AndAlso t.IsDisposed)
             End Sub)
    End Sub

    <Fact>
    Public Sub MainMenuOpensMiniAndAboutExitAsksForAnUnsavedCallAndHideSettingsHide()
        StartWith("Misc|HideOnClose=0")
        OnUi(Sub()
                 Dim main = Forms.Form1
                 main.ToolStripMenuItemMini.PerformClick()
                 Assert.True(Forms.mini.Visible)
                 ' A second click while the mini is open makes it show its border.
                 main.ToolStripMenuItemMini.PerformClick()
                 Assert.True(Forms.mini.ShowBorder)
                 Forms.mini.Close()
                 main.ToolStripMenuItemAbout.PerformClick()
                 Assert.True(Forms.about.Visible AndAlso Forms.about.TopMost)
                 Forms.about.Close()
                 ' An unsaved call in the field is what makes closing ask first.
                 main.tbCall.Text = "DK1ABC"
             End Sub)
        ' Exit closes the main window; its FormClosing asks first when a call was not saved
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' No answers are queued; Say returns the text of the question box.
        Assert.Equal("QSO not saved. Do you want to exit anyway?", Say(Sub() CallHandler(Forms.Form1, "Form1_FormClosing", closing)))

        ' with HideOnClose, Exit hides the main window until the mini's main icon shows it at its place
        StartWith("Misc|HideOnClose=1", "Misc|HideInTaskbar=1", "Misc|HideMain=1")
        OnUi(Sub()
                 Dim main = Forms.Form1
                 main.clearQSOData()
                 ' A close caused by a Windows shutdown goes through even with HideOnClose set.
                 Dim shutdown As New FormClosingEventArgs(CloseReason.WindowsShutDown, False)
                 CallHandler(main, "Form1_FormClosing", shutdown)
                 Assert.False(shutdown.Cancel) ' a shutdown is not held back
                 main.Location = New Point(123, 45)
                 main.ToolStripMenuItemExit.PerformClick()
                 ' Mono's own record of the X window tells whether it is on the screen
                 Dim hwnd = GetType(Form).Assembly.GetType("System.Windows.Forms.Hwnd")
                 ' Both must hold: the window is off the screen and the form was not disposed, so
                 ' Exit only hid it.
                 Assert.False(hwnd.GetProperty("Visible").GetValue(hwnd.GetMethod("ObjectFromHandle").Invoke(Nothing, {main.Handle})) OrElse main.IsDisposed)
                 Fire(Forms.mini.pbMain, "Click", EventArgs.Empty)
                 Assert.True(main.Visible)
                 ' The mini's icon brings the main window back where it was before Exit.
                 Assert.Equal(New Point(123, 45), main.Location)
                 main.ToolStripMenuItemSetup.PerformClick()
                 Assert.True(Forms.settings.Visible)
                 Forms.settings.Close()
                 ' With HideMain=1 the Shown handler hides the main window again.
                 CallHandler(main, "Form1_Shown", EventArgs.Empty)
                 Assert.False(main.Visible)
                 main.Show()
                 ' Setting ShowInTaskbar does not change HideInTaskbar, which still follows the
                 ' INI.
                 main.ShowInTaskbar = True
                 Assert.True(main.HideInTaskbar)
             End Sub)
        ' (minimizing needs a window manager; Xvfb has none) a Setup save without the flag clears it
        StartWith()
        ' The reread INI has no HideInTaskbar entry, and readIni turns the flag off.
        OnUi(Sub() Assert.False(Forms.Form1.HideInTaskbar))
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndRefusesAMadeUpDonationKey()
        StartWith()
        OnUi(Sub()
                 Forms.Form1.ToolStripMenuItemAbout.PerformClick()
                 ' The version label is the only RotatedLabel on About and shows "V " and the
                 ' assembly's informational version.
                 Dim version = GetType(Form1).Assembly.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)().InformationalVersion
                 Assert.Equal("V " & version, Forms.about.Controls.OfType(Of RotatedLabel)().Single().Text)
             End Sub)
        Dim enterKey = Sub()
                           Forms.about.Show()
                           Forms.about.Button1.PerformClick()
                       End Sub
        ' The first answer goes to the callsign prompt and the second to the key; an empty key and
        ' a rejected key give different messages.
        Assert.Equal("Key cannot be empty. Please try again.", Say(enterKey, "DL9WIN", ""))
        Assert.Equal("Sorry the entered key is not valid!", Say(enterKey, "DL9WIN", "0BADC0DE"))
        ' Neither refusal stores anything.
        Assert.Equal({"0", ""}, {Ini("General", "KeyValid"), Ini("General", "KeyValue")})
        ' After a refused key the donate icon stays visible and About is closed.
        OnUi(Sub() Assert.True(Forms.Form1.pbDonate.Visible AndAlso Not Forms.about.Visible))

        ' an INI that claims a valid key with a made-up one is reset at the next readIni
        helper.INI_WriteValueToFile("General", "KeyValid", "1", IniFile)
        ' Written straight into the file, so the key claims to be valid without ever passing
        ' About.
        helper.INI_WriteValueToFile("General", "KeyValue", "0BADC0DE", IniFile)
        helper.INI_WriteValueToFile("General", "KeyCallsign", "DL9WIN", IniFile)
        OnUi(Sub() Forms.Form1.readIni())
        ' readIni does not take KeyValid on trust: it resets KeyValid and KeyValue to 0 and empty.
        Assert.Equal({"0", ""}, {Ini("General", "KeyValid"), Ini("General", "KeyValue")})
        OnUi(Sub() Assert.True(Forms.Form1.pbDonate.Visible))
    End Sub

    <Fact>
    Public Sub DebugShowsColouredLinesInTheConsoleAndWritesTheLogFile()
        StartWith()
        ' Starting once with Debug=0 first means this readIni turns debug on from off.
        StartWith("Misc|Debug=1")
        OnUi(Sub()
                 Logger.WriteDebug("probe one", 1)
                 Dim rt = Forms.consoleout.rtConsole
                 Assert.True(Forms.consoleout.Visible)
                 ' "probe one" is nine characters; selecting them exposes their colour, and a line
                 ' written with 1 as the second argument shows in Lime.
                 rt.Select(rt.Text.IndexOf("probe one"), 9)
                 Assert.Equal(Color.Lime.ToArgb(), rt.SelectionColor.ToArgb())
                 Forms.consoleout.Close()
                 ' Closing the console does not stop logging: the console stays closed but the
                 ' line still reaches the log file.
                 Logger.WriteDebug("probe two", 1)
                 Assert.False(Forms.consoleout.Visible)
             End Sub)
        ' Max picks the file whose path sorts last.
        Dim file = Directory.GetFiles(Path.Combine(TestHost.Dir, "Logs")).Max()
        ' FileShare.ReadWrite lets the read succeed while the logger still has the file open.
        Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Dim text = reader.ReadToEnd()
            Assert.Contains("probe one", text)
            Assert.Contains("probe two", text)
        End Using

        StartWith()
        OnUi(Sub()
                 Logger.WriteDebug("probe three", 1)
                 ' Rereading without Debug turns logging off, and the console stays hidden.
                 Assert.False(Forms.consoleout.Visible Or Logger.DebugEnabled)
             End Sub)
    End Sub
End Class
