' Drives the main log grid, the status message banner, the menus, the tray icon and the QSO timer,
' and mirrors most shown values onto the companion form held in mini. Grid events format cells for
' display, keep the QSO count label current, open a row context menu and delete the selected QSOs
' from the database and from QsoList. ShowStatusMessage and TimerMsg_Tick work as a pair: the
' first shows a coloured message and starts a four-tick countdown, and the second counts it down
' and then hides it. Closing events hide the window rather than close it when HideOnClose is set
' or the mini form is open. An ADIF writer turns every grid row into one tagged line, and a
' callsign lookup fills name, QTH, locator and azimuth from a dictionary of lookup results.
Imports System.Net.Http
Imports System.Text
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Data.Common
Imports System.Globalization


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Changes only the displayed text of TIME_ON, QSO_DATE, FREQ and FREQ_RX cells; the bound
    ''' values stay as they are. Any exception is logged and the cell keeps its default display.
    ''' </summary>
    Private Sub DataGridViewLog_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles DataGridViewLog.CellFormatting
        Dim dgv As DataGridView = CType(sender, DataGridView)

        ' Guards: column index must exist
        If e.ColumnIndex < 0 OrElse e.ColumnIndex >= dgv.Columns.Count Then
            e.FormattingApplied = False
            Exit Sub
        End If

        ' If the user is editing this exact cell, let the grid show raw editor (do not reformat)
        If dgv.IsCurrentCellInEditMode AndAlso dgv.CurrentCell IsNot Nothing AndAlso
           dgv.CurrentCell.RowIndex = e.RowIndex AndAlso dgv.CurrentCell.ColumnIndex = e.ColumnIndex Then
            e.FormattingApplied = False
            Exit Sub
        End If

        Dim colName As String = dgv.Columns(e.ColumnIndex).Name

        Try
            ' Additional guard in case an editing flag is set elsewhere
            If isEditingCell Then
                e.FormattingApplied = False
                Exit Sub
            End If

            ' Matching on the upper-case name lets the cases hold whatever casing the data source
            ' gives its columns.
            Select Case colName.ToUpperInvariant()
                Case "TIME_ON"
                    If e.Value Is Nothing Then Exit Select

                    ' If a TimeSpan value, display as hh:mm:ss
                    If TypeOf e.Value Is TimeSpan Then
                        ' A value of 14 hours, 5 minutes and 9 seconds shows as 14:05:09; the
                        ' backslashes escape the colons for the custom TimeSpan format.
                        e.Value = CType(e.Value, TimeSpan).ToString("hh\:mm\:ss")

                    Else
                        ' Try to parse a text(8) value (optional support)
                        Dim ts As TimeSpan
                        ' A text value such as "14:05" parses to 14:05:00. Text that doesn't parse
                        ' keeps its raw value, yet the cell is still marked as formatted below.
                        If TimeSpan.TryParse(e.Value.ToString(), ts) Then
                            e.Value = ts.ToString("hh\:mm\:ss")
                        End If
                    End If
                    e.FormattingApplied = True

                Case "QSO_DATE"
                    If e.Value Is Nothing Then Exit Select

                    ' If a DateTime value, display as yyyy-mm-dd
                    Dim dt As DateTime
                    ' The value goes through its string form, so both DateTime objects and
                    ' parsable date text are handled. When parsing fails, FormattingApplied stays
                    ' unset and the grid formats the raw value itself.
                    If DateTime.TryParse(e.Value.ToString(), dt) Then
                        e.Value = dt.ToString("yyyy-MM-dd")
                        e.FormattingApplied = True
                    End If

                Case "FREQ", "FREQ_RX"
                    ' Exit Sub here has the same effect as Exit Select, because nothing follows
                    ' the Select block.
                    If e.Value Is Nothing OrElse IsDBNull(e.Value) Then Exit Sub

                    Try
                        Dim freqValue As Double = 0

                        Dim rawValue = e.Value

                        If TypeOf rawValue Is Double Then
                            freqValue = CDbl(rawValue)
                        Else
                            ' Try parse with current culture
                            Dim svalue As String = rawValue.ToString().Trim()
                            ' A failed TryParse sets freqValue to 0, so the fallback starts from
                            ' zero. It retries with commas turned into dots under the invariant
                            ' culture, so "14,074" still reads as 14.074.
                            If Not Double.TryParse(svalue, System.Globalization.NumberStyles.Float,
                                               System.Globalization.CultureInfo.CurrentCulture,
                                               freqValue) Then
                                ' Try parse with invariant culture as fallback
                                Double.TryParse(svalue.Replace(",", "."), System.Globalization.NumberStyles.Float,
                                            System.Globalization.CultureInfo.InvariantCulture,
                                            freqValue)
                            End If
                        End If

                        ' Zero marks both a real zero and text that couldn't be parsed; in both
                        ' cases the grid shows the raw value. A stored 14.074 becomes 14074, which
                        ' shows as "14,074.000" under an English culture.
                        If freqValue <> 0 Then
                            freqValue *= 1000 ' Convert MHz to kHz
                            e.Value = freqValue.ToString("N3", System.Globalization.CultureInfo.CurrentCulture)
                            e.FormattingApplied = True
                        End If
                    Catch ex As Exception
                        Logger.WriteDebug($"CellFormatting FREQ error: {ex.Message}", 2)
                    End Try

            End Select
        Catch ex As Exception
            Logger.WriteDebug($"DataGridViewLog_CellFormatting error at row {e.RowIndex}, col {colName}: {ex.Message}", 2)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the grid finishes binding, so the named columns exist when they are hidden and
    ''' relabelled. It also refreshes the count, because a rebind can replace the whole list.
    ''' </summary>
    Private Sub DataGridViewLog_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs)
        Try
            ApplyGridFormatting()
            UpdateQSOCount()
        Catch ex As Exception
            Logger.WriteDebug($"DataBindingComplete error: {ex.Message}", 2)
        End Try
    End Sub

    Private Sub ApplyGridFormatting()


        ' Each column is looked up with Contains first, so a data source without one of these
        ' columns is simply skipped.
        Dim HiddenColumns() As String = {"ID", "GUID", "SRC", "CREATED_UTC", "STATION_CALLSIGN"}

        For Each colname In HiddenColumns
            If DataGridViewLog.Columns.Contains(colname) Then
                DataGridViewLog.Columns(colname).Visible = False
            End If
        Next

        If DataGridViewLog.Columns.Contains("QSO_DATE") Then
            DataGridViewLog.Columns("QSO_DATE").HeaderText = "QSO DATE"
        End If

        If DataGridViewLog.Columns.Contains("TIME_ON") Then
            DataGridViewLog.Columns("TIME_ON").HeaderText = "TIME ON"
        End If

        If DataGridViewLog.Columns.Contains("FREQ") Then
            With DataGridViewLog.Columns("FREQ")
                .HeaderText = "FREQ"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End With
        End If

        If DataGridViewLog.Columns.Contains("FREQ_RX") Then
            With DataGridViewLog.Columns("FREQ_RX")
                .HeaderText = "FREQ RX"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End With
        End If

    End Sub

    ''' <summary>
    ''' Adding or removing rows changes QsoList, so the label is refreshed on both events.
    ''' </summary>
    Private Sub DataGridViewLog_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DataGridViewLog.RowsAdded
        UpdateQSOCount()
    End Sub

    Private Sub DataGridViewLog_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles DataGridViewLog.RowsRemoved
        UpdateQSOCount()
    End Sub

    Private Sub UpdateQSOCount()
        ' Counts QsoList rather than the grid's rows, so the grid's empty new-row placeholder is
        ' never counted.
        LblQSOCount.Text = "QSOs: " & QsoList.Count.ToString()
    End Sub

    Private Sub DataGridViewLog_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewLog.CellMouseClick
        Try
            ' Selecting the clicked row and making it current first means the context menu and
            ' Ctrl+E, which reads CurrentRow, act on the row under the mouse. Exceptions are
            ' swallowed, so a failed click just shows no menu.
            If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 Then
                DataGridViewLog.ClearSelection()
                DataGridViewLog.Rows(e.RowIndex).Selected = True
                ' On the row header (column -1) the first shown column takes the current cell.
                DataGridViewLog.CurrentCell = DataGridViewLog.Rows(e.RowIndex).Cells(If(e.ColumnIndex >= 0, e.ColumnIndex, DataGridViewLog.FirstDisplayedScrollingColumnIndex))
                Dim cellRect As Rectangle = DataGridViewLog.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
                ' e.X and e.Y are relative to the clicked cell, so they are added to the cell's
                ' display rectangle before converting to screen coordinates.
                Dim pt As Point = DataGridViewLog.PointToScreen(New Point(cellRect.X + e.X, cellRect.Y + e.Y))
                ContextMenuStripGridRow.Show(pt)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Form1_SizeChanged(sender As Object, e As EventArgs) Handles MyBase.SizeChanged
        AutoResizeDataGridViewColumns()
    End Sub

    ''' <summary>
    ''' Fill mode spreads the columns across the grid's width. It is set again on every size change
    ''' of the form.
    ''' </summary>
    Private Sub AutoResizeDataGridViewColumns()
        ' Set the DataGridView AutoSizeColumnsMode property to Fill
        DataGridViewLog.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
    End Sub

    Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        saveQSO(Me)
    End Sub

    Private Sub PerformDeleteRows()
        Try
            ' Status code 3 is the gray info style of ShowStatusMessage.
            If DataGridViewLog.SelectedRows.Count = 0 Then
                ShowStatusMessage("No rows selected for deletion", 3)
                Return
            End If

            ' The selection is copied first, because removing entries from the bound list changes
            ' the grid's rows and selection while they are being walked.
            Dim rowsToDelete As New List(Of DataGridViewRow)
            For Each row As DataGridViewRow In DataGridViewLog.SelectedRows
                rowsToDelete.Add(row)
            Next

            Dim result = MessageBox.Show($"Do you really want to delete {rowsToDelete.Count} QSO(s)?", "Confirm Deletion", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If result <> DialogResult.Yes Then
                ShowStatusMessage("Deletion cancelled", 3)
                Return
            End If

            For Each row As DataGridViewRow In rowsToDelete
                Dim idValue = row.Cells("ID").Value
                Dim idLong As Long

                ' Rows whose ID is missing or not a whole number are skipped, with no database
                ' call and no list removal. The total shown afterwards is the number of rows
                ' selected.
                If idValue IsNot Nothing AndAlso Long.TryParse(idValue.ToString(), idLong) Then
                    dbLogger.DeleteQSO(idLong)

                    Dim entry = TryCast(row.DataBoundItem, QSOEntry)
                    If entry IsNot Nothing Then
                        QsoList.Remove(entry)
                    End If
                End If
            Next

            ShowStatusMessage($"{rowsToDelete.Count} QSO(s) deleted", 2)
        Catch ex As Exception
            Logger.WriteDebug($"Form1.PerformDeleteRows() error: {ex.Message}", 2)
        End Try
    End Sub


    Private Sub DataGridViewLog_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridViewLog.KeyDown
        If e.KeyCode = Keys.Delete Then
            PerformDeleteRows()
            ' Marking the key handled stops the grid from processing Delete itself after the
            ' confirmed deletion.
            e.Handled = True
        ElseIf e.Control AndAlso e.KeyCode = Keys.E Then
            OpenQSOEditForRow(DataGridViewLog.CurrentRow)
        End If
    End Sub

    ''' <summary>
    ''' The message and countdown go to both the main form and the mini form. Action 1 is green, 2
    ''' dark red, 3 dark gray and 4 yellow with black text; any other code keeps the previous
    ''' colours. Stopping the timer and resetting countdown first means a new message always
    ''' restarts the full display time.
    ''' </summary>
    Sub ShowStatusMessage(message As String, action As Short)
        TimerMsg.Stop()
        countdown = 4
        lblMsg.Text = message
        mini.lblMsg.Text = message
        Select Case action
            Case 1 'success green
                lblMsg.BackColor = Color.Green
                lblMsg.ForeColor = Color.White
                mini.lblMsg.BackColor = Color.Green
                mini.lblMsg.ForeColor = Color.White
                LblMsgCounter.BackColor = Color.Green
                mini.lblMsgCounter.BackColor = Color.Green
                LblMsgCounter.ForeColor = Color.White
                mini.lblMsgCounter.ForeColor = Color.White
            Case 2 'error red
                lblMsg.BackColor = Color.DarkRed
                lblMsg.ForeColor = Color.White
                mini.lblMsg.BackColor = Color.DarkRed
                mini.lblMsg.ForeColor = Color.White
                LblMsgCounter.BackColor = Color.DarkRed
                mini.lblMsgCounter.BackColor = Color.DarkRed
                LblMsgCounter.ForeColor = Color.White
                mini.lblMsgCounter.ForeColor = Color.White
            Case 3 'info gray
                lblMsg.BackColor = Color.DarkGray
                lblMsg.ForeColor = Color.White
                mini.lblMsg.BackColor = Color.DarkGray
                mini.lblMsg.ForeColor = Color.White
                LblMsgCounter.BackColor = Color.DarkGray
                mini.lblMsgCounter.BackColor = Color.DarkGray
                LblMsgCounter.ForeColor = Color.White
                mini.lblMsgCounter.ForeColor = Color.White
            Case 4 'warning yellow
                lblMsg.BackColor = Color.Yellow
                lblMsg.ForeColor = Color.Black
                mini.lblMsg.BackColor = Color.Yellow
                mini.lblMsg.ForeColor = Color.Black
                LblMsgCounter.BackColor = Color.Yellow
                mini.lblMsgCounter.BackColor = Color.Yellow
                LblMsgCounter.ForeColor = Color.Black
                mini.lblMsgCounter.ForeColor = Color.Black
        End Select
        lblMsg.Visible = True
        mini.lblMsg.Visible = True
        LblMsgCounter.Visible = True
        mini.lblMsgCounter.Visible = True
        LblMsgCounter.Text = countdown.ToString
        mini.lblMsgCounter.Text = countdown.ToString


        ' With countdown at 4, the counter shows 4, then 3, 2 and 1 on successive ticks, and the
        ' fourth tick hides the message.
        TimerMsg.Start()
    End Sub

    ''' <summary>
    ''' Removes the first line that contains the GUID text and rewrites the file. This depends on
    ''' each record sitting on its own line, as writeAdifFileFromGrid writes them. When no line
    ''' matches, Find returns Nothing and the file is left untouched.
    ''' </summary>
    Private Sub RemoveRowFromAdifFile(ByVal adiffile As String, ByVal rowGuid As String)
        'opens the ADIF file and removes the row

        Dim rowtoremove As String = ""

        Dim lines As List(Of String) = System.IO.File.ReadAllLines(adiffile).ToList()

        rowtoremove = lines.Find(Function(line) line.Contains(rowGuid))

        If rowtoremove IsNot Nothing Then
            lines.Remove(rowtoremove)
            System.IO.File.WriteAllLines(adiffile, lines)
        End If

    End Sub

    ''' <summary>
    ''' Writes a fixed header ending in &lt;EOH&gt;, then one record per grid row. The USERDEF1
    ''' header line declares the GUID field that each record carries. Using disposes the writer, so
    ''' the file is flushed and closed before the success message is shown.
    ''' </summary>
    Private Sub writeAdifFileFromGrid(ByVal filename As String)
        'restructure grid to ADIF file


        Using writer As New StreamWriter(filename)

            ' write a complete ADIF file default header
            writer.WriteLine("ADIF Export from Twigger")
            writer.WriteLine("Copyright 2024 by Jane Doe, N0CALL")
            writer.WriteLine("<PROGRAMID:7>TWIGGER")
            writer.WriteLine("<PROGRAMVERSION:5>1.0.1")
            writer.WriteLine("<ADIF_VER:5>3.0.4")
            writer.WriteLine("<USERDEF1:4:S>GUID")
            writer.WriteLine("<EOH>")


            ' write all records from grid
            For Each row As DataGridViewRow In DataGridViewLog.Rows
                ' The grid's placeholder row for new entries holds no QSO and is left out.
                If Not row.IsNewRow Then
                    Dim line As String = BuildAdifLine(row)
                    writer.WriteLine(line)
                End If
            Next
        End Using

        ShowStatusMessage("ADIF-File saved", 1)

    End Sub

    ''' <summary>
    ''' Each field is written as &lt;NAME:length&gt;value, where length is the character count of
    ''' the value's text; a six-character call, for example, is written as &lt;CALL:6&gt; followed
    ''' by the call. The length and the written text both come from current-culture formatting, so
    ''' they agree for numeric cells too. The record ends with &lt;EOR&gt;.
    ''' </summary>
    Private Function BuildAdifLine(row As DataGridViewRow) As String
        Dim sb As New StringBuilder
        sb.AppendFormat("<CALL:{0}>{1} ", row.Cells("CALL").Value.ToString().Length, row.Cells("CALL").Value)
        sb.AppendFormat("<QSO_DATE:{0}>{1} ", row.Cells("QSO_DATE").Value.ToString().Length, row.Cells("QSO_DATE").Value)
        sb.AppendFormat("<TIME_ON:{0}>{1} ", row.Cells("TIME_ON").Value.ToString().Length, row.Cells("TIME_ON").Value)
        sb.AppendFormat("<FREQ:{0}>{1} ", row.Cells("FREQ").Value.ToString().Length, row.Cells("FREQ").Value)
        sb.AppendFormat("<BAND:{0}>{1} ", row.Cells("BAND").Value.ToString().Length, row.Cells("BAND").Value)
        sb.AppendFormat("<MODE:{0}>{1} ", row.Cells("MODE").Value.ToString().Length, row.Cells("MODE").Value)
        sb.AppendFormat("<NAME:{0}>{1} ", row.Cells("NAME").Value.ToString().Length, row.Cells("NAME").Value)
        sb.AppendFormat("<COMMENT:{0}>{1} ", row.Cells("COMMENT").Value.ToString().Length, row.Cells("COMMENT").Value)
        sb.AppendFormat("<QTH:{0}>{1} ", row.Cells("QTH").Value.ToString().Length, row.Cells("QTH").Value)
        sb.AppendFormat("<RST_RCVD:{0}>{1} ", row.Cells("RST_RCVD").Value.ToString().Length, row.Cells("RST_RCVD").Value)
        sb.AppendFormat("<RST_SENT:{0}>{1} ", row.Cells("RST_SENT").Value.ToString().Length, row.Cells("RST_SENT").Value)
        sb.AppendFormat("<FREQ_RX:{0}>{1} ", row.Cells("FREQ_RX").Value.ToString().Length, row.Cells("FREQ_RX").Value)
        sb.AppendFormat("<BAND_RX:{0}>{1} ", row.Cells("BAND_RX").Value.ToString().Length, row.Cells("BAND_RX").Value)
        sb.AppendFormat("<STATION_CALLSIGN:{0}>{1} ", row.Cells("STATION_CALLSIGN").Value.ToString().Length, row.Cells("STATION_CALLSIGN").Value)
        sb.AppendFormat("<GUID:{0}>{1} ", row.Cells("GUID").Value.ToString().Length, row.Cells("GUID").Value)
        sb.AppendFormat("<ANT_AZ:{0}>{1} ", row.Cells("ANT_AZ").Value.ToString().Length, row.Cells("ANT_AZ").Value)
        sb.Append("<EOR>")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Counts down once per tick. At zero it hides both banners and counters, stops itself and
    ''' resets countdown to 4, ready for the next ShowStatusMessage.
    ''' </summary>
    Private Sub TimerMsg_Tick(sender As Object, e As EventArgs) Handles TimerMsg.Tick
        countdown -= 1
        LblMsgCounter.Text = countdown.ToString()
        mini.lblMsgCounter.Text = countdown.ToString()

        If countdown <= 0 Then
            TimerMsg.Stop()
            lblMsg.Visible = False
            mini.lblMsg.Visible = False
            LblMsgCounter.Text = ""
            mini.lblMsgCounter.Text = ""
            LblMsgCounter.Visible = False
            mini.lblMsgCounter.Visible = False
            countdown = 4
        End If

    End Sub

    Private Sub lblMode_TextChanged(sender As Object, e As EventArgs) Handles lblMode.TextChanged

        ' Voice modes get the report 59 and CW modes get 599. Only the voice branch also sets both
        ' report indices to 8; for CW modes, and any other mode, the indices keep their values.
        Select Case lblMode.Text
            Case "USB", "LSB"
                tbRSTRec.Text = "59"
                tbRSTSent.Text = "59"
                currentReportIndexSent = 8
                currentReportIndexRvd = 8

            Case "CWU", "CWL", "CW"
                tbRSTRec.Text = "599"
                tbRSTSent.Text = "599"

        End Select

        mini.lblMode.Text = lblMode.Text

    End Sub

    Private Sub ToolStripMenuItemOnTop_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOnTop.Click

        ' The new state is saved as "0" or "1" under Misc/OnTop in the INI file, and the menu
        ' item's colour shows which state is active.
        If Me.TopMost Then
            INI_WriteValueToFile("Misc", "OnTop", "0", inifile)
            Me.TopMost = False
            ToolStripMenuItemOnTop.BackColor = Color.DimGray

        Else
            INI_WriteValueToFile("Misc", "OnTop", "1", inifile)
            Me.TopMost = True
            Me.BringToFront()
            ToolStripMenuItemOnTop.BackColor = Color.CadetBlue

        End If
    End Sub

    Private Sub ToolStripMenuItemSetup_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSetup.Click
        ' The current TopMost value is kept in ontopState before this form drops it, so the
        ' settings window can appear above it.
        ontopState = Me.TopMost
        Me.TopMost = False
        settings.TopMost = True
        settings.Show()


    End Sub

    Private Sub ToolStripMenuItemExit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExit.Click
        Close()
    End Sub

    Private Sub ToolStripMenuItemAbout_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAbout.Click
        about.Show()
        about.TopMost = True
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Save Form Position Hidden to INI File
        SavePosition(Me, Application.ProductName)
        ' As the tray menu's Exit does: an icon still shown at the end hangs Mono's shutdown.
        tray.Visible = False

    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        'form1 is closing


        ' Under Mono a change of ShowInTaskbar remakes the window: made before the hide, it stays hidden,
        ' and a Manual start position keeps its place.
        StartPosition = FormStartPosition.Manual
        ' Only a user's close hides the window; a shutdown or an application exit closes it.
        If HideOnClose And e.CloseReason = CloseReason.UserClosing Then
            'Cancel the Closing event
            e.Cancel = True
            ShowInTaskbar = False
            Me.Hide()
        Else
            ' A user's close with the mini form open is also turned into a hide.
            If mini.Visible And e.CloseReason = CloseReason.UserClosing Then
                'Cancel the Closing event
                e.Cancel = True
                ShowInTaskbar = False
                Me.Hide()
            Else
                ' A non-empty call box counts as an unsaved QSO. Answering anything but Yes
                ' cancels the exit.
                If tbCall.Text <> "" Then
                    If MessageBox.Show("QSO not saved. Do you want to exit anyway?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
                Logger.WriteDebug("Form1: Application exit. Bye & 73 de Jane Doe, N0CALL", 3)

            End If
        End If

    End Sub


    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' On minimize, HideInTaskbar decides whether the minimized window keeps its taskbar
        ' button.
        If Me.WindowState = FormWindowState.Minimized Then
            If HideInTaskbar Then

                Me.ShowInTaskbar = False
            Else
                Me.ShowInTaskbar = True

            End If
        End If

    End Sub

    Private Sub lblTXFreq_TextChanged(sender As Object, e As EventArgs) Handles lblTXFreq.TextChanged
        mini.lblMiniFreq.Text = lblTXFreq.Text
    End Sub

    Private Sub tray_MouseClick(sender As Object, e As MouseEventArgs) Handles tray.MouseClick

        'show right-click menu in Trayform
        If e.Button = MouseButtons.Right Then
            Logger.WriteDebug("trayicon - right mouse clicked", 0)
            ' A tray form left open (no Deactivate without a window manager) shows no menu again.
            trayform.Close()
            trayform.Show()
            trayform.Activate()
            trayform.Width = 1
            trayform.Height = 1

        Else
            'open the main form when you click on the trayicon with the left mouse button
            Logger.WriteDebug("trayicon - left mouse clicked", 0)
            ' Visible, Normal, BringToFront and Activate in this order restore a form that was
            ' hidden or minimized; the double-click handler below does the same.
            Me.Visible = True

            Me.WindowState = FormWindowState.Normal
            Me.BringToFront()
            Me.Activate()

        End If

    End Sub

    Private Sub tray_DoubleClick(sender As Object, e As EventArgs) Handles tray.DoubleClick

        'open the main form when you double click on the trayicon
        Logger.WriteDebug("trayicon - mouse double clicked", 0)

        Me.Visible = True

        Me.WindowState = FormWindowState.Normal
        Me.BringToFront()
        Me.Activate()

    End Sub

    ''' <summary>
    ''' Runs after the first display, so the hide isn't undone by the call that shows the form at
    ''' startup.
    ''' </summary>
    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If hidemain Then
            Me.Hide()
        End If
    End Sub


    ''' <summary>
    ''' A false state paints the indicator orange-red and restores the window. The window is brought
    ''' to the front only when the settings form is hidden and not minimized.
    ''' </summary>
    Public Sub setUDPState(state As Boolean)
        'set udplistener state-icon on trayicon and form-icon
        'state=true listener running
        'state=false listener stopped or any error

        Try

            If state = True Then
                Logger.WriteDebug("form1 - setUDPState to true", 0)
                lblUDPinfo.ForeColor = Color.Lime
            Else
                lblUDPinfo.ForeColor = Color.OrangeRed
                Logger.WriteDebug("Form1-setUDPState() to " & state, 0)
                Me.WindowState = FormWindowState.Normal
                ' Not binds more loosely than =, so the second test reads as Not (WindowState =
                ' Minimized).
                If Not settings.Visible And Not settings.WindowState = FormWindowState.Minimized Then
                    Me.BringToFront()

                End If

            End If

        Catch ex As Exception
            MsgBox("Exception setUDPState. ex=" & ex.Message)
            Logger.WriteDebug("Form1 setUDPState() Exception. ex=" & ex.Message, 0)
        End Try

    End Sub

    Private Sub lblLoadedAdifFile_Click(sender As Object, e As EventArgs) Handles lblLoadedAdifFile.Click


    End Sub

    Private Sub LabelTime_TextChanged(sender As Object, e As EventArgs) Handles LabelTime.TextChanged
        mini.LblTimeOn.Text = LabelTime.Text
    End Sub
    ''' <summary>
    ''' StopQSOTimer and StartQSOTimer are mirror images: each leaves only the opposite button
    ''' enabled and colours the time on both forms, gray when stopped and yellow while running.
    ''' </summary>
    Sub StopQSOTimer()
        TimerQSOTime.Stop()
        pbTimePlay.Enabled = True
        pbTimeStop.Enabled = False
        LabelTime.ForeColor = Color.Gray
        mini.LblTimeOn.ForeColor = Color.Gray

    End Sub

    Sub StartQSOTimer()
        TimerQSOTime.Start()
        pbTimePlay.Enabled = False
        pbTimeStop.Enabled = True
        LabelTime.ForeColor = Color.Yellow
        mini.LblTimeOn.ForeColor = Color.Yellow


    End Sub

    Private Sub pbTimeStop_Click(sender As Object, e As EventArgs) Handles pbTimeStop.Click
        StopQSOTimer()

    End Sub

    Private Sub pbTimePlay_Click(sender As Object, e As EventArgs) Handles pbTimePlay.Click
        StartQSOTimer()

    End Sub


    ''' <summary>
    ''' Does nothing unless lookups are enabled and a callsign is given. The parameter has no
    ''' declared type, so the comparison with "" goes through late binding.
    ''' </summary>
    Sub qrzQuery(qrzcallsign)
        'Sub queries qrz.com for callsign information

        If qrzenabled AndAlso qrzcallsign <> "" Then

            Dim qrzname As String = ""
            Dim qrzaddr As String = ""
            Dim qrzlocator As String = ""

            Dim qrzdata As Dictionary(Of String, String) = QrzLookup.GetQrzData(qrzcallsign)
            Dim qrzError As String = QrzLookup.myGetDicValue(qrzdata, "error")

            ' An error text containing "incorrect" marks a failed connection: it is logged, shown
            ' in red, reported as an error status and ends the lookup, so no fields are changed.
            If InStr(qrzError, "incorrect") > 0 Then
                Logger.WriteDebug("qrzQuery -Error connecting qrz.com: " & qrzError, 2)
                ShowStatusMessage("Error qrz.com connection", 2)
                writeConnStatus("error", "", "QRZ")
                Exit Sub
            End If

            Dim fname As String = QrzLookup.myGetDicValue(qrzdata, "fname")
            Dim lastname As String = QrzLookup.myGetDicValue(qrzdata, "name")
            Dim addr2 As String = QrzLookup.myGetDicValue(qrzdata, "addr2")
            Dim country As String = QrzLookup.myGetDicValue(qrzdata, "country")

            qrzlocator = QrzLookup.myGetDicValue(qrzdata, "grid")

            If Not String.IsNullOrEmpty(qrzlocator) Then

                Dim azi As Integer
                Try
                    ' Math.Round uses banker's rounding, so 44.5 becomes 44 and 45.5 becomes 46.
                    ' Any failure to work out a bearing shows 0 instead.
                    azi = Math.Round(getAzimuth(qrzlocator))
                Catch ex As Exception
                    azi = 0
                End Try

                tbAzimuth.Text = azi
                mini.tbAzimuth.Text = azi

            End If

            If fname = "" Then
            Else
                qrzname = fname
            End If
            If lastname = "" Then
            Else
                ' The first and last names are joined with a space and trimmed, so when only one
                ' of them is given no stray space is left.
                qrzname = (qrzname & " " & lastname).Trim()
            End If

            tbName.Text = qrzname
            mini.tbName.Text = qrzname

            If addr2 = "" Then
            Else
                qrzaddr = addr2
            End If
            If country = "" Then
            Else
                ' With an addr2 of "Springfield" and a country of "Canada", the QTH becomes
                ' "Springfield, Canada".
                qrzaddr = qrzaddr & ", " & country
            End If

            tbQTH.Text = qrzaddr

            tbLocator.Text = qrzlocator

            ' Reaching this line means the lookup returned no connection error, so the status goes
            ' back to running.
            writeConnStatus("running", "", "QRZ")
        End If

    End Sub


End Class
