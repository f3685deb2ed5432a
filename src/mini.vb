' A borderless compact window that mirrors the main form's QSO entry fields and hands every
' logging action to Form1. Edits in the call, name, RST and comment boxes are copied into the
' same-named boxes on Form1, with the shared Form1.isSyncing flag set during each copy so that a
' change handler reacting to that copy does not echo it back. Saving, clearing, QRZ lookups, the
' QSO timer and azimuth sending are all calls into Form1. The window position and the on-top
' choice persist through Form1.SavePosition/RestorePosition and the "Misc"/"MiniOnTop" INI key.
' With no caption bar, moving uses the Win32 caption-drag message and resizing follows
' screen-space mouse deltas from a grip icon.
Imports System.Runtime.InteropServices


Public Class mini

    ''' <summary>
    ''' Used only with WM_NCLBUTTONDOWN/HT_CAPTION so that Windows runs its own window-move loop, as
    ''' if the user had grabbed a title bar.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' Must be called before that message: while pbMove still holds the mouse capture, the
    ''' simulated caption click would not start a drag.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ReleaseCapture")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    ''' <summary>
    ''' Set true only at the end of mini_Load, so Move events raised while the form is being set up,
    ''' including by RestorePosition, do not write the position back.
    ''' </summary>
    Private formLoaded As Boolean = False
    ''' <summary>
    ''' Indexes into Form1.signalValuesSSB for the sent and received reports. They start at 8
    ''' whatever text the box holds, so the first Up step shows entry 9 and the first Down step
    ''' shows entry 7. Both are kept within 0 to Count-1.
    ''' </summary>
    Private currentReportIndexSent As Integer = 8
    Private currentReportIndexRvd As Integer = 8

    ''' <summary>
    ''' When true, mini_Paint draws a yellow frame; TimerHighlight_Tick clears it and repaints, so
    ''' setting it and starting TimerHighlight gives a highlight that lasts one timer interval.
    ''' </summary>
    Public ShowBorder As Boolean = False
    ''' <summary>
    ''' Win32 message and hit-test code for a left-button press on a window's caption.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Integer = 161
    Public Const HT_CAPTION As Integer = 2

    ''' <summary>
    ''' Set while the left button is down on pbResize; the size and cursor position recorded at that
    ''' moment are the base for every later mouse move.
    ''' </summary>
    Private resizing As Boolean = False
    Private originalSize As Size
    Private originalMousePosition As Point

    ''' <summary>
    ''' Records TopMost as it was just before pbSettings_Click clears it.
    ''' </summary>
    Public ontopStateMini As Boolean

    Private Sub mini_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Removing the text, control box and border leaves no caption, which is why pbMove
        ' provides the drag handle.
        Me.Text = String.Empty
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.None
        Me.Refresh()
        Me.BackColor = Color.FromArgb(25, 35, 45)

        ' Runs before formLoaded becomes true, so the Move events it triggers are ignored by
        ' mini_Move.
        Form1.RestorePosition(Me, Application.ProductName)


        ' Copied once at load; this form does not refresh it afterwards.
        lblMiniFreq.Text = Form1.lblTXFreq.Text


        'read "on top" value from form1 ini file

        If helper.INI_ReadValueFromFile("Misc", "MiniOnTop", "", Form1.inifile) = "1" Then
            ' Only the stored value "1" enables on-top; a missing key, read with "" as the
            ' default, or any other value takes the Else branch. Exactly one of the two pin icons
            ' is visible, matching the state.
            Me.TopMost = True
            Me.BringToFront()
            pbOnTopInactive.Visible = False
            pbOnTopActive.Visible = True


        Else
            Me.TopMost = False
            pbOnTopInactive.Visible = True
            pbOnTopActive.Visible = False
        End If


        'set tooltips.
        ToolTip1.SetToolTip(pbOnTopActive, "Click to switch OFF 'on top'")
        ToolTip1.SetToolTip(pbOnTopInactive, "Click to switch ON 'on top'")
        ToolTip1.SetToolTip(pbMove, "Click and hold to move the window")
        ToolTip1.SetToolTip(pbClose, "Close mini window")
        ToolTip1.SetToolTip(pbSave, "Click to save the QSO")
        ToolTip1.SetToolTip(tbCall, "ENTER to save QSO, Tab to query QRZ.com (if enabled)")
        ToolTip1.SetToolTip(pbClear, "Nah, don't want to log! Click to clear qso-entry fields")
        ToolTip1.SetToolTip(LblTimeOn, "Holding back the time ;-) Click to start/stop the qso auto timer")
        ToolTip1.SetToolTip(lblSendSpot, "Yeah! Send spot via telnet dx cluster...")
        ToolTip1.SetToolTip(tbRSTRec, "use up/down or scroll to change")
        ToolTip1.SetToolTip(tbRSTSent, "use up/down or scroll to change")
        ToolTip1.SetToolTip(pbSettings, "open setup")
        ToolTip1.SetToolTip(pbMain, "opens/shows main window")

        ' Position saving on Move is enabled from here on.
        formLoaded = True
        lblBkCallsign.Text = Form1.myCallsign
        Form1.EnableDoubleBufferingForAllControls(Me)
    End Sub


    Private Sub mini_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If ShowBorder Then
            Dim pen As New Pen(Color.Yellow, 3)
            ' Inset by one pixel and shrunk by three so that the 3-pixel pen, centred on the
            ' outline, stays inside the client area; for a client width of 300 the frame runs from
            ' x 1 to 298.
            Dim rect As New Rectangle(1, 1, Me.ClientSize.Width - 3, Me.ClientSize.Height - 3)
            e.Graphics.DrawRectangle(pen, rect)
            pen.Dispose()
        End If
    End Sub


    Private Sub mini_Move(sender As Object, e As EventArgs) Handles MyBase.Move
        If formLoaded Then
            Form1.SavePosition(Me, Application.ProductName)
        End If
    End Sub


    Private Sub tbCall_KeyDown(sender As Object, e As KeyEventArgs) Handles tbCall.KeyDown
        ' Any key in the call box hides the previous-QSO hint.
        lblPrevQSO.Visible = False

        If e.KeyCode = Keys.Enter Then
            ' Stops the Enter key from reaching the TextBox, so no newline or beep follows the
            ' save.
            e.SuppressKeyPress = True
            Form1.saveQSO(Me)
        End If
    End Sub

    Private Sub pbSave_Click(sender As Object, e As EventArgs) Handles pbSave.Click
        Form1.saveQSO(Me)
    End Sub

    Private Sub mini_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Form1.SavePosition(Me, Application.ProductName)
    End Sub

    Private Sub pbOnTopActive_Click(sender As Object, e As EventArgs) Handles pbOnTopActive.Click
        Me.TopMost = False
        pbOnTopActive.Visible = False
        pbOnTopInactive.Visible = True
        ' Written at once so that the next mini_Load restores the same state.
        helper.INI_WriteValueToFile("Misc", "MiniOnTop", "0", Form1.inifile)
    End Sub

    Private Sub pbOnTopInactive_Click(sender As Object, e As EventArgs) Handles pbOnTopInactive.Click
        Me.TopMost = True
        pbOnTopActive.Visible = True
        pbOnTopInactive.Visible = False
        helper.INI_WriteValueToFile("Misc", "MiniOnTop", "1", Form1.inifile)
        Me.BringToFront()
    End Sub


    Private Sub Label2_Click(sender As Object, e As EventArgs)
        Form1.Show()
        Form1.WindowState = FormWindowState.Normal
        Form1.BringToFront()

    End Sub

    Private Sub pbMove_MouseDown(sender As Object, e As MouseEventArgs) Handles pbMove.MouseDown
        If e.Button = MouseButtons.Left Then ' Check if the left mouse button is pressed
            ReleaseCapture() ' Release the mouse capture from the form
            ' The mouse button is still down, so Windows keeps moving the window until it is
            ' released.
            SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0) ' Send a message to the form to drag it
        End If
    End Sub

    Private Sub pbClose_Click(sender As Object, e As EventArgs) Handles pbClose.Click


        ' With HideOnClose the form is only hidden. Otherwise, if the main window is hidden,
        ' closing here ends the whole program, asking first only when the call box is not empty;
        ' if the main window is visible, only this form closes.
        If Form1.HideOnClose Then
            Me.Hide()
        Else


            If Form1.Visible = False Then
                If tbCall.Text = "" OrElse MessageBox.Show("QSO not saved. Do you want to exit anyway?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    End
                End If
            Else
                Close()
            End If
        End If
    End Sub

    Private Sub tbCall_Leave(sender As Object, e As EventArgs) Handles tbCall.Leave
        ' Fires whenever focus leaves the box, for example by Tab, even if the text is empty.
        Form1.qrzQuery(tbCall.Text)
    End Sub

    Private Sub pbClear_Click(sender As Object, e As EventArgs) Handles pbClear.Click
        Form1.clearQSOData()
    End Sub

    Private Sub lblSendSpot_Click(sender As Object, e As EventArgs) Handles lblSendSpot.Click

        ' Set before Show so that the spot form knows which window opened it.
        sendspot.CallerForm = Me.Name ' Set a parameter
        sendspot.Show() ' Show the child form
        sendspot.BringToFront() ' Bring it to the front

    End Sub

    Private Sub LblTimeOn_Click(sender As Object, e As EventArgs) Handles LblTimeOn.Click
        ' The timer's Enabled state is the only thing deciding whether this click starts or stops
        ' it.
        If Form1.TimerQSOTime.Enabled Then
            Form1.StopQSOTimer()
        Else
            Form1.StartQSOTimer()
        End If
    End Sub


    ''' <summary>
    ''' Uppercases as the user types. Setting Text raises TextChanged again, but the second pass
    ''' finds nothing to change and stops. Setting Text also moves the caret, hence the saved
    ''' position: typing "dl1a" yields "DL1A" with the caret still at 4.
    ''' </summary>
    Private Sub tbCall_TextChanged(sender As Object, e As EventArgs) Handles tbCall.TextChanged
        ' Backup cursor position and selection
        Dim cursorPosition As Integer = tbCall.SelectionStart
        Dim selectionLength As Integer = tbCall.SelectionLength

        ' Convert lowercase letters to uppercase
        Dim inputText As String = tbCall.Text
        Dim upperCaseText As String = ""

        For Each c As Char In inputText
            If Char.IsLetter(c) AndAlso Char.IsLower(c) Then
                upperCaseText &= Char.ToUpper(c)
            Else
                upperCaseText &= c
            End If
        Next

        ' Update tbCall text if it changed
        If upperCaseText <> inputText Then
            tbCall.Text = upperCaseText
            ' Restore cursor position and selection
            tbCall.SelectionStart = cursorPosition
            tbCall.SelectionLength = selectionLength

        End If
        ' try to avoid endless loop of change text handler.

        If Not Form1.isSyncing Then
            ' The flag stays set only for the single assignment, so Form1's box is updated without
            ' its handler copying back into this one.
            Form1.isSyncing = True
            Form1.tbCall.Text = tbCall.Text
            Form1.isSyncing = False
        End If


        ' The lookup itself is left to Form1's searchTimer, which reads searchCall.
        Form1.searchCall = tbCall.Text
        Form1.searchTimer.Start()

    End Sub

    ''' <summary>
    ''' Same guarded copy as for the call sign, without case conversion.
    ''' </summary>
    Private Sub tbName_TextChanged(sender As Object, e As EventArgs) Handles tbName.TextChanged
        If Not Form1.isSyncing Then
            Form1.isSyncing = True
            Form1.tbName.Text = tbName.Text
            Form1.isSyncing = False
        End If

    End Sub


    Private Sub tbRSTRec_TextChanged(sender As Object, e As EventArgs) Handles tbRSTRec.TextChanged
        If Not Form1.isSyncing Then
            Form1.isSyncing = True
            Form1.tbRSTRec.Text = tbRSTRec.Text
            Form1.isSyncing = False
        End If

    End Sub


    Private Sub tbRSTSent_TextChanged(sender As Object, e As EventArgs) Handles tbRSTSent.TextChanged
        If Not Form1.isSyncing Then
            Form1.isSyncing = True
            Form1.tbRSTSent.Text = tbRSTSent.Text
            Form1.isSyncing = False
        End If

    End Sub

    ''' <summary>
    ''' One-shot: stopping first means the border is cleared once per highlight.
    ''' </summary>
    Private Sub TimerHighlight_Tick(sender As Object, e As EventArgs) Handles TimerHighlight.Tick
        TimerHighlight.Stop()
        ShowBorder = False
        Me.Invalidate()
    End Sub

    Private Sub tbName_KeyDown(sender As Object, e As KeyEventArgs) Handles tbName.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Form1.saveQSO(Me)
        End If
    End Sub

    Private Sub tbRSTRec_KeyDown(sender As Object, e As KeyEventArgs) Handles tbRSTRec.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Form1.saveQSO(Me)
        End If
        If e.KeyCode = Keys.Up Then

            ' Up moves to the next higher entry, Down to the lower one; at either end of the list
            ' the key does nothing.
            If currentReportIndexRvd < (Form1.signalValuesSSB.Count - 1) Then
                currentReportIndexRvd += 1
                tbRSTRec.Text = Form1.signalValuesSSB(currentReportIndexRvd)
            End If
        ElseIf e.KeyCode = Keys.Down Then

            If currentReportIndexRvd > 0 Then
                currentReportIndexRvd -= 1
                tbRSTRec.Text = Form1.signalValuesSSB(currentReportIndexRvd)
            End If
        End If

    End Sub

    ''' <summary>
    ''' One step per wheel event, whatever the size of Delta; positive Delta (wheel away from the
    ''' user) steps up.
    ''' </summary>
    Private Sub tbRSTRec_MouseWheel(sender As Object, e As MouseEventArgs) Handles tbRSTRec.MouseWheel
        If e.Delta > 0 Then

            If currentReportIndexRvd < (Form1.signalValuesSSB.Count - 1) Then
                currentReportIndexRvd += 1
                tbRSTRec.Text = Form1.signalValuesSSB(currentReportIndexRvd)
            End If
        ElseIf e.Delta < 0 Then

            If currentReportIndexRvd > 0 Then
                currentReportIndexRvd -= 1
                tbRSTRec.Text = Form1.signalValuesSSB(currentReportIndexRvd)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Same scheme as tbRSTRec, with its own index so the two reports move independently.
    ''' </summary>
    Private Sub tbRSTSent_KeyDown(sender As Object, e As KeyEventArgs) Handles tbRSTSent.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Form1.saveQSO(Me)
        End If
        If e.KeyCode = Keys.Up Then

            If currentReportIndexSent < (Form1.signalValuesSSB.Count - 1) Then
                currentReportIndexSent += 1
                tbRSTSent.Text = Form1.signalValuesSSB(currentReportIndexSent)
            End If
        ElseIf e.KeyCode = Keys.Down Then

            If currentReportIndexSent > 0 Then
                currentReportIndexSent -= 1
                tbRSTSent.Text = Form1.signalValuesSSB(currentReportIndexSent)
            End If
        End If

    End Sub


    Private Sub tbRSTSent_MouseWheel(sender As Object, e As MouseEventArgs) Handles tbRSTSent.MouseWheel
        If e.Delta > 0 Then

            If currentReportIndexSent < (Form1.signalValuesSSB.Count - 1) Then
                currentReportIndexSent += 1
                tbRSTSent.Text = Form1.signalValuesSSB(currentReportIndexSent)
            End If
        ElseIf e.Delta < 0 Then

            If currentReportIndexSent > 0 Then
                currentReportIndexSent -= 1
                tbRSTSent.Text = Form1.signalValuesSSB(currentReportIndexSent)
            End If
        End If

    End Sub

    Private Sub pbResize_MouseDown(sender As Object, e As MouseEventArgs) Handles pbResize.MouseDown
        resizing = True
        originalSize = Me.Size
        ' Screen coordinates are used because pbResize moves as the form grows, so positions
        ' relative to the grip would drift during the drag.
        originalMousePosition = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pbResize_MouseMove(sender As Object, e As MouseEventArgs) Handles pbResize.MouseMove
        If resizing Then
            Dim deltaX As Integer = Cursor.Position.X - originalMousePosition.X
            Dim deltaY As Integer = Cursor.Position.Y - originalMousePosition.Y
            ' The new size is the start size plus the total cursor movement: starting at 400x150,
            ' moving the cursor by +30, -10 gives 430x140.
            Me.Size = New Size(originalSize.Width + deltaX, originalSize.Height + deltaY)
            Me.PerformAutoScale()
            PositionIcons()
        End If
    End Sub

    Private Sub pbResize_MouseUp(sender As Object, e As MouseEventArgs) Handles pbResize.MouseUp
        resizing = False
        ' Once the drag ends, the panel is laid out again and the labels that show text are
        ' repainted at the final size.
        Me.Panel1.PerformLayout()
        Me.Panel1.Invalidate()
        Me.lblMiniFreq.Invalidate()
        Me.lblMode.Invalidate()
        Me.lblMsg.Invalidate()
        Me.LblTimeOn.Invalidate()
        Me.lblBkCallsign.Invalidate()
        Me.Refresh()
    End Sub

    Private Sub pbMain_Click(sender As Object, e As EventArgs) Handles pbMain.Click
        Form1.Show()
        Form1.WindowState = FormWindowState.Normal
        Form1.BringToFront()

    End Sub

    ''' <summary>
    ''' Does not move anything: it only invalidates the icon controls so that they repaint during a
    ''' live resize.
    ''' </summary>
    Private Sub PositionIcons()
        pbMain.Invalidate()

        pbClose.Invalidate()
        pbMove.Invalidate()

        pbOnTopActive.Invalidate()
        pbOnTopInactive.Invalidate()

        Me.lblSendSpot.Invalidate()
        pbSettings.Invalidate()

    End Sub

    Private Sub tbComment_TextChanged(sender As Object, e As EventArgs) Handles tbComment.TextChanged
        If Not Form1.isSyncing Then
            Form1.isSyncing = True
            Form1.tbComment.Text = tbComment.Text
            Form1.isSyncing = False
        End If
        ' Reset first so that the scroll bar disappears again when text is deleted. MeasureText is
        ' not limited to the box width, so only explicit line breaks make the text taller than the
        ' box.
        tbComment.ScrollBars = ScrollBars.None
        If TextRenderer.MeasureText(tbComment.Text, tbComment.Font).Height > tbComment.ClientSize.Height Then
            tbComment.ScrollBars = ScrollBars.Vertical
        End If
    End Sub

    Private Sub pbSettings_Click(sender As Object, e As EventArgs) Handles pbSettings.Click
        'store onTop state.
        ontopStateMini = Me.TopMost
        'temporarily drop onTop, otherwise settings might be hidden behind
        Me.TopMost = False
        ' The settings form is made topmost while this one drops it, so settings opens in front.
        settings.TopMost = True
        settings.Show()
    End Sub

    Private Sub tbAzimuth_KeyDown(sender As Object, e As KeyEventArgs) Handles tbAzimuth.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Enter alone never sends; the text must pass ValidateAzimuthInput first.
            If helper.ValidateAzimuthInput(tbAzimuth.Text) Then
                Form1.sendAZToPST(tbAzimuth.Text)
            End If
        End If
    End Sub

    Private Sub tbAzimuth_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbAzimuth.KeyPress
        ' Digits and control keys such as Backspace and Enter pass; every other typed character is
        ' dropped.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            ' If the character is not a digit and not a control character, ignore it
            e.Handled = True
        End If
    End Sub

    Private Sub lblBtnPSTGo_Click(sender As Object, e As EventArgs) Handles lblBtnPSTGo.Click
        If helper.ValidateAzimuthInput(tbAzimuth.Text) Then
            Form1.sendAZToPST(tbAzimuth.Text)
        End If
    End Sub

    Private Sub lblPrevQSO_Click(sender As Object, e As EventArgs) Handles lblPrevQSO.Click
        lblPrevQSO.Visible = False
        ' The hint is hidden on both forms so they stay in step.
        Form1.lblPrevQSO.Visible = False
    End Sub

    Private Sub lblPrevQSO_MouseLeave(sender As Object, e As EventArgs) Handles lblPrevQSO.MouseLeave
    End Sub

    Private Sub lblPrevQSO_MouseEnter(sender As Object, e As EventArgs) Handles lblPrevQSO.MouseEnter

        ' Changes the tooltip of tbCall, not of the label, adding the previous QSO text when there
        ' is any.
        If lblPrevQSO.Text <> "" Then
            ToolTip1.SetToolTip(tbCall, "ENTER to save QSO, Tab to query QRZ.com (if enabled)" & vbCrLf & "Previous QSO: " & lblPrevQSO.Text)
        Else
            ToolTip1.SetToolTip(tbCall, "ENTER to save QSO, Tab to query QRZ.com (if enabled)")
        End If
    End Sub

    Private Sub tbRSTSent_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbRSTSent.KeyPress

    End Sub

    Private Sub tbRSTRec_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbRSTRec.KeyPress

    End Sub


End Class
