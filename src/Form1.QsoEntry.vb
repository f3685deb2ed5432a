Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.Linq
Imports System.IO
Imports System.Management
Imports System.Net.Sockets
Imports System.Net.Http

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.


#Region "Azimuth logic"
    '  Calculates the Azimuth between the locator in the config and the locator in the current QSO
    ' Check for nothing stupid is also done
    Private Function getAzimuth(ByVal targetLocator)
        ' Check if targetLocator is a valid locator by calling IsValidLocator
        If Not IsValidLocator(targetLocator) Then
            ' An invalid target or home locator both give 0, the same value as a bearing of due
            ' north.
            Return 0
        End If

        ' Check if the local locator is valid
        If Not IsValidLocator(locator) Then
            Return 0
        End If

        Dim sourceCoords = LocatorToLatLon(locator)
        Dim targetCoords = LocatorToLatLon(targetLocator)

        ' Extract latitude and longitude values from the source Locator
        Dim latitude1 As Double = sourceCoords.Latitude
        Dim longitude1 As Double = sourceCoords.Longitude

        ' Extract latitude and longitude values from the target Locator
        Dim latitude2 As Double = targetCoords.Latitude
        Dim longitude2 As Double = targetCoords.Longitude

        ' Calculate the azimuth and store it in the variable
        Dim azimuth As Double = helper.CalculateAzimuth(latitude1, longitude1, latitude2, longitude2)
        Return azimuth
    End Function

#End Region

    Private Sub tbCall_Leave(sender As Object, e As EventArgs) Handles tbCall.Leave
        qrzQuery(tbCall.Text)
    End Sub

    Private Sub pbClear_Click(sender As Object, e As EventArgs) Handles pbClear.Click
        clearQSOData()
    End Sub

    Public Sub clearQSOData()
        tbCall.Text = ""
        tbName.Text = ""
        tbQTH.Text = ""
        tbRSTRec.Text = "59"
        tbRSTSent.Text = "59"
        ' These indexes are set together with the "59" text above. signalValuesSSB is expected to
        ' hold "59" at index 8, or the first arrow or wheel step will jump to an unrelated report.
        currentReportIndexSent = 8
        currentReportIndexRvd = 8
        mini.tbCall.Text = ""
        mini.tbName.Text = ""
        tbComment.Text = ""
        mini.tbComment.Text = ""
        tbLocator.Text = ""
        mini.tbLocator.Text = ""
        tbAzimuth.Text = ""
        mini.tbAzimuth.Text = ""
    End Sub

    Private Sub TimerReconnectTelnet_Tick(sender As Object, e As EventArgs) Handles TimerReconnectTelnet.Tick

        ' Once connected the timer stops itself. Until then each tick restarts the cluster, unless
        ' the user stopped it by hand.
        If TelnetCluster.connected = True Then
            Logger.WriteDebug("Form1: TimerReconnectTelnet: We have connection. Stopping Timer", 1)
            TimerReconnectTelnet.Stop()
        Else
            If TelnetCluster.TelnetManuallyStopped = False Then
                Logger.WriteDebug("Form1: TimerReconnectTelnet: Trying to re-establish a connection", 0)
                TelnetCluster.StopTelnet()
                TelnetCluster.Start()
            End If
        End If
    End Sub


    Private Sub lblSendSpot_Click(sender As Object, e As EventArgs) Handles lblSendSpot.Click
        sendspot.CallerForm = Name
        sendspot.Show()
        sendspot.BringToFront()
    End Sub

#Region "Data syncing with MiniForm"

    '------------------------------------------------------------------------------
    ' DATA sync between MiniForm and Form1

    Private Sub tbCall_TextChanged(sender As Object, e As EventArgs) Handles tbCall.TextChanged
        ' isSyncing is public and shared by all synced boxes, so the mini window can set it while
        ' writing here. While it is set, a change is not copied back, which stops the two windows
        ' from updating each other in a loop.
        If Not isSyncing Then
            isSyncing = True
            mini.tbCall.Text = tbCall.Text ' Sync MiniForm with Form1
            isSyncing = False
        End If

        '#################################################################################################################################################

        Dim cursorPosition As Integer = tbCall.SelectionStart
        Dim selectionLength As Integer = tbCall.SelectionLength

        Dim originalText As String = tbCall.Text
        Dim upperCaseText As String = ""

        ' Convert lowercase letters to uppercase
        For Each c As Char In originalText
            ' Only lowercase letters change; digits, "/" and other characters pass through as
            ' typed.
            If Char.IsLetter(c) AndAlso Char.IsLower(c) Then
                upperCaseText &= Char.ToUpper(c)
            Else
                upperCaseText &= c
            End If
        Next

        ' Check whether conversion is needed
        If upperCaseText <> originalText Then
            ' Change the text, keeping the selection
            tbCall.Text = upperCaseText
            ' Setting Text above raises TextChanged again. The nested call finds nothing to
            ' convert, so it goes only one level deep, and that call is the one that passes the
            ' uppercase text to the mini window.
            tbCall.SelectionStart = cursorPosition
            tbCall.SelectionLength = selectionLength
        End If

        '#################################################################################################################################################


        ' Used in the searchCall. Check below in the code!
        searchCall = tbCall.Text

        ' -------------------------------------------------------------------------------------------------------------------------------------------------
        ' Start timer, which checks the DB / DGW if there is a previous QSO
        searchTimer.Stop()
        ' Stopping and then starting resets the interval. The search runs once typing pauses, not
        ' on every keystroke.
        searchTimer.Start()
        ' -------------------------------------------------------------------------------------------------------------------------------------------------

    End Sub

#End Region

    ' SEARCHCALLSIGN #########################################################################################################################################

#Region "Check if Call/Band is already in DGW - dupe check"

    Private Sub searchTimer_Tick(sender As Object, e As EventArgs) Handles searchTimer.Tick
        '#################################################################################################################################################
        ' Timer must be stopped, otherwise a new search could run during an existing search, which could cause the program to get stuck.
        searchTimer.Stop()

        Try
            ' Calls shorter than three characters skip the QRZ query, the dupe check and the
            ' locator lookup.
            If tbCall.Text.Length < 3 Then Return

            Dim rxBand As String = getBand(If(radioConn = "OmniRig", MyOmniRig.RXFreq, TCIinterface.RXFreq))
            ' This local shadows the public searchCall field, which is set only in
            ' tbCall_TextChanged.
            Dim searchCall As String = tbCall.Text.Trim().ToUpper()

            Logger.WriteDebug($"Form1: searchTimer.Tick() - searching call={searchCall} band={rxBand}", 0)

            ' Zusätzliche QRZ Abfrage
            qrzQuery(searchCall)

            Dim callsignInfo = GetDetailsByCallsign(searchCall)

            ' This local shadows the locator field. getAzimuth still uses the field as the home
            ' locator and this value as the target.
            Dim locator = LatLonToLocator(callsignInfo.Latitude, callsignInfo.Longitude)
            Dim azimuthInt As Integer

            ' A locator already in the box is never replaced. When the box is empty, the computed
            ' bearing is shown; the azimuth of a previous QSO (SearchInDataGridView below) wins.
            If tbLocator.Text = vbNullString Then
                tbLocator.Text = locator
                ' getAzimuth returns 0 for an invalid locator, so 0 is shown in that case.
                ' Math.Round rounds halves to even: 44.5 gives 44 and 45.5 gives 46.
                azimuthInt = Math.Round(getAzimuth(locator))

                tbAzimuth.Text = azimuthInt.ToString()

                ' Sync MiniForm with Form1
                mini.tbAzimuth.Text = azimuthInt.ToString()
            End If

            ' Check if the caller is already in the DGV
            SearchInDataGridView(searchCall, rxBand)

        Catch ex As Exception
            Logger.WriteDebug($"searchTimer.Tick() exception: {ex.Message}", 2)
        End Try
        '#################################################################################################################################################

    End Sub

    Private Sub SearchInDataGridView(ByVal searchCall As String, ByVal searchBand As String)
        Try

            '#################################################################################################################################################

            If String.IsNullOrWhiteSpace(searchCall) OrElse String.IsNullOrWhiteSpace(searchBand) Then
                Return
            End If

            '#################################################################################################################################################
            ' Check whether QSO with this call and band already exists, but don't save
            '#################################################################################################################################################

            Dim todayUtc As String = DateTime.UtcNow.ToString("yyyyMMdd")

            ' The dupe rule is same callsign (case-insensitive), same band (exact match) and same
            ' UTC day. QSO_DATE is compared as "yyyyMMdd", like 20240315. Only the
            ' in-memory QsoList is searched, not the database.
            Dim existingQSO As QSOEntry = QsoList.FirstOrDefault(Function(x) x.Callsign.Equals(searchCall, StringComparison.OrdinalIgnoreCase) AndAlso
                                                               x.BAND.Equals(searchBand) AndAlso
                                                               x.QSO_DATE?.ToString("yyyyMMdd") = todayUtc)

            '------------------------------------------------------------------------------

            If existingQSO IsNot Nothing Then
                ' Call is a DUPE
                Logger.WriteDebug($"Form1: SearchInDataGridView() DUPE found call={existingQSO.Callsign} band={existingQSO.BAND}", 2)
                ShowStatusMessage($"Dupe {existingQSO.BAND} Time: {existingQSO.TIME_ON}", 4)

                ' Set azimuth from previous QSO (if enabled in the settings)
                If UseAZPrevQSO = True Then
                    ' The previous azimuth is copied only when the setting is on and the stored
                    ' value is not blank.
                    If Not String.IsNullOrWhiteSpace(existingQSO.ANT_AZ) Then
                        tbAzimuth.Text = existingQSO.ANT_AZ

                        ' Sync MiniForm with Form1
                        mini.tbAzimuth.Text = existingQSO.ANT_AZ
                    End If
                End If
            Else
                ' Call is not a DUPE
                Logger.WriteDebug("Form1: SearchInDataGridView() no dupe found (for today)", 1)
            End If
        Catch ex As Exception
            Logger.WriteDebug($"Form1: SearchInDataGridView() exception: {ex.Message}", 2)
        End Try
    End Sub

#End Region

    ' RST_REC ################################################################################################################################################

#Region "Signal report handling"


    Private Sub tbRSTRec_KeyDown(sender As Object, e As KeyEventArgs) Handles tbRSTRec.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            e.SuppressKeyPress = True  ' Prevents the "ding" sound.
            saveQSO(Me)
        End If

        ' Check if the Up arrow key has been pressed
        If e.KeyCode = Keys.Up Then
            ' The index stays within 0 to Count-1. Up and wheel-up move towards the end of the
            ' list, down moves towards the start, and at either end the key is ignored.
            If currentReportIndexRvd < signalValuesSSB.Count - 1 Then
                currentReportIndexRvd += 1
                ' Update RSTRec with the new value
                tbRSTRec.Text = signalValuesSSB(currentReportIndexRvd)
            End If
            ' Check if the Down arrow key has been pressed
        ElseIf e.KeyCode = Keys.Down Then
            If currentReportIndexRvd > 0 Then
                currentReportIndexRvd -= 1
                ' Update RSTRec with the new value
                tbRSTRec.Text = signalValuesSSB(currentReportIndexRvd)
            End If
        End If

    End Sub

    Private Sub tbRSTRec_MouseWheel(sender As Object, e As MouseEventArgs) Handles tbRSTRec.MouseWheel
        If e.Delta > 0 Then
            If currentReportIndexRvd < signalValuesSSB.Count - 1 Then
                currentReportIndexRvd += 1
                ' Update RSTRec with the new value
                tbRSTRec.Text = signalValuesSSB(currentReportIndexRvd)
            End If
        ElseIf e.Delta < 0 Then
            If currentReportIndexRvd > 0 Then
                currentReportIndexRvd -= 1
                ' Update RSTRec with the new value
                tbRSTRec.Text = signalValuesSSB(currentReportIndexRvd)
            End If
        End If
    End Sub

    Private Sub tbRSTSent_KeyDown(sender As Object, e As KeyEventArgs) Handles tbRSTSent.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            e.SuppressKeyPress = True  ' Prevents the "ding" sound.
            saveQSO(Me)
        End If

        ' Check if the Up arrow key has been pressed
        If e.KeyCode = Keys.Up Then
            If currentReportIndexSent < signalValuesSSB.Count - 1 Then
                currentReportIndexSent += 1
                ' Update RSTSent with the new value
                tbRSTSent.Text = signalValuesSSB(currentReportIndexSent)
            End If
            ' Check if the Down arrow key has been pressed
        ElseIf e.KeyCode = Keys.Down Then
            If currentReportIndexSent > 0 Then
                currentReportIndexSent -= 1
                ' Update RSTSent with the new value
                tbRSTSent.Text = signalValuesSSB(currentReportIndexSent)
            End If
        End If


    End Sub

    Private Sub tbRSTSent_MouseWheel(sender As Object, e As MouseEventArgs) Handles tbRSTSent.MouseWheel
        If e.Delta > 0 Then
            If currentReportIndexSent < signalValuesSSB.Count - 1 Then
                currentReportIndexSent += 1
                ' Update RSTSent with the new value
                tbRSTSent.Text = signalValuesSSB(currentReportIndexSent)
            End If
        ElseIf e.Delta < 0 Then
            If currentReportIndexSent > 0 Then
                currentReportIndexSent -= 1
                ' Update RSTSent with the new value
                tbRSTSent.Text = signalValuesSSB(currentReportIndexSent)
            End If
        End If
    End Sub

#End Region

    Private Sub tbName_KeyDown(sender As Object, e As KeyEventArgs) Handles tbName.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            e.SuppressKeyPress = True  ' Prevents the "ding" sound.
            saveQSO(Me)
        End If

    End Sub

    Private Sub tbQTH_KeyDown(sender As Object, e As KeyEventArgs) Handles tbQTH.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            e.SuppressKeyPress = True  ' Prevents the "ding" sound.
            saveQSO(Me)
        End If
    End Sub

    Private Sub tbRSTRec_TextChanged(sender As Object, e As EventArgs) Handles tbRSTRec.TextChanged
        If Not isSyncing Then
            isSyncing = True
            ' Sync MiniForm with Form1
            mini.tbRSTRec.Text = tbRSTRec.Text
            isSyncing = False
        End If
    End Sub

    '------------------------------------------------------------------------------

    Private Sub tbRSTSent_TextChanged(sender As Object, e As EventArgs) Handles tbRSTSent.TextChanged
        If Not isSyncing Then
            isSyncing = True
            mini.tbRSTSent.Text = tbRSTSent.Text ' Sync MiniForm with Form1
            isSyncing = False
        End If
    End Sub

    Private Sub tbName_TextChanged(sender As Object, e As EventArgs) Handles tbName.TextChanged
        If Not isSyncing Then
            isSyncing = True
            mini.tbName.Text = tbName.Text ' Sync MiniForm with Form1
            isSyncing = False
        End If
    End Sub

    Private Sub ToolStripMenuItemExport_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExport.Click
        Dim frmExportExcel As New export(dbLogger) With {
        .StartPosition = FormStartPosition.CenterParent
    }
        frmExportExcel.ShowDialog(Me)
    End Sub

    Private Sub LblSpotted_Click(sender As Object, e As EventArgs) Handles LblSpotted.Click
        LblSpotted.Text = ""
    End Sub

    Private Sub ToolStripMenuItemSendSpot_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSendSpot.Click
        Try
            Dim selectedRow As DataGridViewRow = DataGridViewLog.CurrentRow

            If selectedRow Is Nothing Then
                MessageBox.Show("Please select a QSO first.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' Validate Callsign
            Dim selectedCall As String = ""
            If selectedRow.Cells("Callsign").Value IsNot Nothing Then
                selectedCall = selectedRow.Cells("Callsign").Value.ToString().Trim().ToUpper()
            End If

            If String.IsNullOrEmpty(selectedCall) Then
                MessageBox.Show("No valid CALL in the selected QSO.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Validate and convert frequency
            Dim freqVal As Double
            ' A null cell gives Nothing to TryParse, which fails and shows the invalid-frequency
            ' message.
            If Not Double.TryParse(selectedRow.Cells("FREQ").Value?.ToString(), Globalization.NumberStyles.Any,
                               Globalization.CultureInfo.InvariantCulture, freqVal) Then
                MessageBox.Show("Invalid frequency in selected QSO.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' FREQ (MHz) is multiplied by 1000 for the spot window (kHz). For example, "14.0745"
            ' becomes "14074.50". NumberStyles.Any with the invariant culture reads "," as a thousands
            ' separator, so "14,074" parses as 14074.
            Dim freqKHz As String = (freqVal * 1000).ToString("F2", Globalization.CultureInfo.InvariantCulture)

            ' Show and fill the SENDSPOT window
            sendspot.Show()
            sendspot.tbCallsign.Text = selectedCall
            sendspot.tbFreq.Text = freqKHz

            Logger.WriteDebug($"ToolStripMenuItemSendSpot_Click(): Spot prepared for {selectedCall} @ {freqKHz} kHz", 4)

        Catch ex As Exception
            Logger.WriteDebug($"ToolStripMenuItemSendSpot_Click() error: {ex.Message}", 2)
            MessageBox.Show($"Error preparing spot: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ToolStripMenuItemDeleteQSO_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemDeleteQSO.Click
        Try
            If DataGridViewLog.CurrentRow Is Nothing Then Exit Sub
            Dim q As QSOEntry = TryCast(DataGridViewLog.CurrentRow.DataBoundItem, QSOEntry)

            If q Is Nothing Then
                Logger.WriteDebug("DeleteQSO_Click(): No valid QSO selected", 3)
                Exit Sub
            End If

            Dim dr As DialogResult = MessageBox.Show(
            $"Do you want to delete the QSO with {q.Callsign} ({q.QSO_DATE} {q.TIME_ON})?",
            "Confirm delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If dr = DialogResult.Yes Then
                ' DB delete
                dbLogger.DeleteQSO(q.ID)

                ' List delete (UI updates automatically)
                QsoList.Remove(q)

                Logger.WriteDebug($"Deleted QSO {q.Callsign} (ID={q.ID})", 1)
                ShowStatusMessage($"QSO {q.Callsign} deleted", 2)
            End If

        Catch ex As Exception
            Logger.WriteDebug($"ToolStripMenuItemDeleteQSO_Click() error: {ex.Message}", 2)
            MessageBox.Show($"Error deleting QSO: {ex.Message}", "Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ToolStripMenuItemMini_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemMini.Click
        ' When the mini window is already open, its border is highlighted to draw attention to it;
        ' Show is still called either way.
        If mini.Visible Then
            mini.ShowBorder = True
            mini.Invalidate()
            mini.TimerHighlight.Start()

        End If
        mini.Show()

    End Sub

    Private Sub tbComment_TextChanged(sender As Object, e As EventArgs) Handles tbComment.TextChanged
        If Not isSyncing Then
            isSyncing = True
            mini.tbComment.Text = tbComment.Text ' Sync MiniForm with Form1
            isSyncing = False
        End If

        ' Scrollbars are reset first so they appear only while the text is too tall. MeasureText
        ' does not wrap, so the height grows only with explicit line breaks.
        tbComment.ScrollBars = System.Windows.Forms.ScrollBars.None
        Dim textSize As Size = TextRenderer.MeasureText(tbComment.Text, tbComment.Font)

        ' Wenn der Text größer ist als die TextBox, zeige die Scrollbar
        If textSize.Height > tbComment.ClientSize.Height Then
            tbComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        test1.Show()
    End Sub

#Region "UDPSend"

    Public Sub sendAZToPST(ByVal azStr As String)
        If pstenabled = True Then
            ' 999 marks "not parsed". Any parse failure leaves it, including an OverflowException
            ' when the Integer result does not fit in a Short, and no azimuth is sent. A typed
            ' "999" is dropped the same way.
            Dim az As Short = 999

            Try
                az = Integer.Parse(azStr)
            Catch ex As Exception
            End Try

            ' Check if parsing succeeded
            If az <> 999 Then
                UDPSend.SendAzimuth(az)
            End If
        End If
    End Sub

    Private Sub tbAzimuth_KeyDown(sender As Object, e As KeyEventArgs) Handles tbAzimuth.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then

            e.SuppressKeyPress = True  ' Prevents the "ding" sound.

            If helper.ValidateAzimuthInput(tbAzimuth.Text) Then

                sendAZToPST(tbAzimuth.Text)
            End If


        End If
    End Sub

    Private Sub tbAzimuth_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbAzimuth.KeyPress
        ' Only digits and control keys such as Backspace get through. Pasted text skips KeyPress,
        ' which is why ValidateAzimuthInput is still checked before sending.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub lblBtnPSTGo_Click(sender As Object, e As EventArgs) Handles lblBtnPSTGo.Click
        If helper.ValidateAzimuthInput(tbAzimuth.Text) Then

            sendAZToPST(tbAzimuth.Text)
        End If
    End Sub


#End Region

#Region "UDPreceive"
    Private Sub startUDPListener()

        Logger.WriteDebug("Main1: startUDPListener", 1)
        writeConnStatus("", "", "UDPReceive")

        Try

            ' Validate IP and port before continuing
            If Not IsIPAddressValid(RUDPIP.ToString) Or Not (isValidPort(RUDPPort)) Then
                Logger.WriteDebug("Main1: startUDPListener - IP or port invalid", 2)

                MsgBox("Error starting UDP receiver. IP or Port invalid!")
                Exit Sub
            End If

            ' Listen on the configured IP address and port
            RUDPClient = New UdpClient(New System.Net.IPEndPoint(RUDPIP, RUDPPort))

            ' UDPListener starten und im Hintergrund laufen lassen
            Logger.WriteDebug("Main1: startUDPListener run udplistener async on IP " & RUDPIP.ToString & " on port " & RUDPPort, 1)

            writeConnStatus("running", "", "UDPReceive")

            ' Wait(1) returns after at most one millisecond, so the form thread is not held while
            ' the listener keeps running.
            udpListener().Wait(1)

        Catch ex As Exception
            writeConnStatus("error", "", "UDPReceive")
            Logger.WriteDebug("Main1: startUDPListener - EXCEPTION: " & ex.Message, 2)

        End Try

    End Sub

#End Region

#Region "CountryInfo"

    ''' <summary>
    ''' Builds one CountryInfo per header line of the embedded country file, in file order. It also
    ''' updates a label, so it must run on the UI thread.
    ''' </summary>
    Public Function LoadCountryDataFromFile() As List(Of CountryInfo)
        Dim countryDataList As New List(Of CountryInfo)()

        ' Hole den eingebetteten Ressourcenstream aus der Assembly
        Using resourceStream As Stream = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Twigger.cty.dat")
            ' If the embedded resource name does not match, GetManifestResourceStream returns
            ' Nothing and the StreamReader constructor throws ArgumentNullException.
            Using reader As New StreamReader(resourceStream)
                Dim currentMainPrefix As String = ""
                Dim currentCountryName As String = ""
                Dim currentAlternatePrefixes As New List(Of String)() ' Neu: Alternative Prefixe
                Dim currentLatitude As Double ' Neu: Latitude aktueller Eintrag
                Dim currentLongitude As Double ' Neu: Longitude aktueller Eintrag


                While Not reader.EndOfStream
                    Dim line As String = reader.ReadLine().Trim()
                    ' Any line containing a colon starts a new country. Every other line is read
                    ' as comma-separated prefixes continuing the current one, with a trailing ";"
                    ' stripped from each.
                    If line.Contains(":") Then
                        ' Neue Zeile enthält Hauptpräfix, Landesname und Alternative Prefixe
                        If currentAlternatePrefixes.Count > 0 Then
                            ' Den vorherigen Eintrag abschließen und zum Ergebnis hinzufügen
                            currentAlternatePrefixes = currentAlternatePrefixes.Where(Function(p) Not String.IsNullOrWhiteSpace(p)).ToList()
                            ' An entry is written out only when the next header line arrives, or
                            ' after the loop for the last one. The count check skips the first
                            ' header, where nothing has been collected yet. Blank prefixes are
                            ' filtered after that check, so an entry can still be added with an
                            ' empty prefix list.
                            countryDataList.Add(New CountryInfo(currentMainPrefix, currentCountryName, New List(Of String)(currentAlternatePrefixes), currentLatitude, currentLongitude))
                        End If

                        currentAlternatePrefixes.Clear()
                        ' A header line must split into at least eight colon-separated fields with
                        ' numeric fields 4 and 5. Otherwise Split indexing or Double.Parse throws,
                        ' and nothing here catches it, so the whole load fails.
                        Dim parts() As String = line.Split(":"c)
                        currentMainPrefix = parts(0).Trim()
                        currentCountryName = parts(3).Trim() ' Landesname
                        currentLatitude = Double.Parse(parts(4).Trim(), Globalization.CultureInfo.InvariantCulture)
                        ' The longitude column is negated on read, so CountryInfo uses the
                        ' opposite sign to the file; a field of "75.00" is stored as -75.0.
                        currentLongitude = -Double.Parse(parts(5).Trim(), Globalization.CultureInfo.InvariantCulture)
                        currentAlternatePrefixes.Add(parts(7).Trim())

                    Else
                        ' Zeile enthält Alternative Prefixe
                        currentAlternatePrefixes.AddRange(line.Split(","c).Select(Function(p) p.Trim().TrimEnd(";"c)))
                    End If
                End While

                ' Den letzten Eintrag zum Ergebnis hinzufügen
                If currentAlternatePrefixes.Count > 0 Then
                    currentAlternatePrefixes = currentAlternatePrefixes.Where(Function(p) Not String.IsNullOrWhiteSpace(p)).ToList()
                    countryDataList.Add(New CountryInfo(currentMainPrefix, currentCountryName, New List(Of String)(currentAlternatePrefixes), currentLatitude, currentLongitude))
                End If
            End Using
        End Using
        lblCountryCount.Text = "Countries loaded: " & countryDataList.Count
        Return countryDataList

    End Function

#End Region

#Region "Get the Donate link"

    Private Sub pbDonate_Click(sender As Object, e As EventArgs) Handles pbDonate.Click
        Dim url As String = "https://www.paypal.com/donate/?business=YOUR_PAYPAL_BUSINESS_ID&no_recurring=0&item_name=Twigger&currency_code=EUR"
        Try

            Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})

        Catch ex As Exception
            MessageBox.Show("Error opening URL: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

    Private Sub lblPrevQSO_Click(sender As Object, e As EventArgs) Handles lblPrevQSO.Click
        lblPrevQSO.Visible = False

        ' Sync MiniForm with Form1
        mini.lblPrevQSO.Visible = False

    End Sub

    Private Sub lblPrevQSO_MouseLeave(sender As Object, e As EventArgs) Handles lblPrevQSO.MouseLeave
    End Sub

    Private Sub lblPrevQSO_MouseEnter(sender As Object, e As EventArgs) Handles lblPrevQSO.MouseEnter
        If lblPrevQSO.Text <> "" Then
            ToolTip1.SetToolTip(Me.tbCall, "ENTER to save QSO, Tab to query QRZ.com (if enabled)" & vbCrLf &
                                "Previous QSO: " & lblPrevQSO.Text)
        Else
            ToolTip1.SetToolTip(Me.tbCall, "ENTER to save QSO, Tab to query QRZ.com (if enabled)")
        End If

    End Sub

    Private Sub tbRSTSent_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbRSTSent.KeyPress

    End Sub

    Private Sub tbRSTRec_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbRSTRec.KeyPress

    End Sub

#Region "Import Contest Log (ADIF)"

    Private Sub ToolStripMenuItemImport_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemImport.Click
        Dim frmImportADIF As New Import(dbLogger) With {
        .StartPosition = FormStartPosition.CenterParent
    }
        frmImportADIF.ShowDialog(Me)
    End Sub

#End Region

#Region "Shortcut to edit QSO w/ CTRL-E"

    Private Sub ToolStripMenuItemEditQSO_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemEditQSO.Click
        Dim row As DataGridViewRow = DataGridViewLog.CurrentRow
        If row Is Nothing Then Return
        OpenQSOEditForRow(row)
    End Sub

#End Region

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components holds designer-created objects such as the timers and tooltip, so they
            ' are released with the form.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
