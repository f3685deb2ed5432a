' Logs a QSO entered in the main window or the mini window. saveQSO reads the entry fields, builds
' a new LogData in logDataNew, hands it to the SQLite writer, starts optional background uploads
' to QRZ.com and Club Log, and then clears both windows' inputs. WriteAdifFile appends logDataNew
' to a file as one ADIF record, adding a header when the file is empty. It can also send the
' record over UDP, and it starts the clock timer whose ticks supply the QSO time. ExtractADIFField
' and ParseADIFLine read records back by their length-prefixed tags. Insert and update handlers
' set scrollTargetId and refresh the grid on the UI thread; ScrollToQSO uses that id once and then
' resets it.
Imports System.Net
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' Generell

    Public Sub UploadQSOToClublog(log As LogData, email As String, password As String, callsign As String)
        ' Builds a one-record ADIF document from log, wraps it with the credentials in a
        ' multipart/form-data body, posts it to Club Log's realtime endpoint and logs the result.
        ' WebException is caught here; saveQSO runs this on a Task with its own catch for any
        ' other exception.
        Logger.WriteDebug("Form1: UploadQSOToClublog() start", 1)

        Dim apiKey As String = "YOUR_CLUBLOG_API_KEY" ' Clublog API-Key

        ' All three credentials must be non-empty; otherwise nothing is sent and only a log entry
        ' is written.
        If String.IsNullOrEmpty(email) Or String.IsNullOrEmpty(password) Or String.IsNullOrEmpty(callsign) Then
            Logger.WriteDebug("Form1: UploadQSOToClublog() finish NOT OK. Email, Password or Callsign is missing!", 2)
            Return
        End If

        ' ADIF of QSO generieren
        Dim adiftext As New StringBuilder
        ' The header ends at <EOH> and the single record follows it. Each field is written as
        ' <NAME:length>value, where length is the character count of the value; for example, band
        ' "20M" gives <BAND:3>20M.
        adiftext.Append("<ADIF_VER:5>3.1.0" & vbCrLf)
        adiftext.Append("<EOH>" & vbCrLf)
        adiftext.Append("<CALL:" & log.Callsign.Length & ">" & log.Callsign & " ")
        adiftext.Append("<BAND:" & log.Band.Length & ">" & log.Band & " ")
        adiftext.Append("<MODE:" & log.Mode.Length & ">" & log.Mode & " ")
        ' QSO_DATE and TIME_ON are declared as 8 and 6 characters, so DateStartAdif and
        ' TimeStartAdif are expected to be exactly that long.
        adiftext.Append("<QSO_DATE:8>" & log.DateStartAdif & " ")
        adiftext.Append("<TIME_ON:6>" & log.TimeStartAdif & " ")
        adiftext.Append("<RST_SENT:" & log.RSTSent.Length & ">" & log.RSTSent & " ")
        adiftext.Append("<RST_RCVD:" & log.RSTRec.Length & ">" & log.RSTRec & " ")
        ' A comma decimal separator is swapped for a point before the length is measured, so the
        ' tag matches the value; for example, "14,074" becomes <FREQ:6>14.074.
        adiftext.Append("<FREQ:" & log.TXFreqAdif.Replace(",", ".").Length & ">" & log.TXFreqAdif.Replace(",", ".") & " ")
        ' STATION_CALLSIGN comes from the callsign argument, i.e. the operator's own call, not the
        ' worked station's.
        adiftext.Append("<STATION_CALLSIGN:" & callsign.Length & ">" & callsign & " ")
        adiftext.Append("<EOR>")


        ' Multipart-Form-Data erstellen
        Dim boundary As String = "----WebKitFormBoundary" & Guid.NewGuid().ToString("N")
        ' The boundary gets a fresh GUID for each request, so it is unlikely to appear in the ADIF
        ' text or the credentials. Each part is the boundary line, a Content-Disposition naming
        ' the field, a blank line and then the value; the final boundary ends with "--".
        Dim pf As New StringBuilder
        pf.Append("--" & boundary & vbCrLf)
        pf.Append("Content-Disposition: form-data; name=""email""" & vbCrLf & vbCrLf)
        pf.Append(email & vbCrLf)
        pf.Append("--" & boundary & vbCrLf)
        pf.Append("Content-Disposition: form-data; name=""password""" & vbCrLf & vbCrLf)
        pf.Append(password & vbCrLf)
        pf.Append("--" & boundary & vbCrLf)
        pf.Append("Content-Disposition: form-data; name=""callsign""" & vbCrLf & vbCrLf)
        pf.Append(callsign & vbCrLf)
        pf.Append("--" & boundary & vbCrLf)
        pf.Append("Content-Disposition: form-data; name=""api""" & vbCrLf & vbCrLf)
        pf.Append(apiKey & vbCrLf)
        pf.Append("--" & boundary & vbCrLf)
        pf.Append("Content-Disposition: form-data; name=""adif""" & vbCrLf & vbCrLf)
        pf.Append(adiftext.ToString & vbCrLf)
        pf.Append("--" & boundary & "--" & vbCrLf)

        ' The body is encoded to UTF-8 once, so its exact byte count is known before ContentLength
        ' is set.
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(pf.ToString)

        ' URL der Clublog-API
        Dim url As String = "https://clublog.org/realtime.php"

        Try
            ' Anfrage senden
            Dim request As HttpWebRequest = WebRequest.Create(url)
            request.Method = "POST"
            request.ContentType = "multipart/form-data; boundary=" & boundary
            ' ContentLength must equal the number of bytes written to the request stream below.
            request.ContentLength = data.Length

            ' Sende Daten an die API
            Using stream As System.IO.Stream = request.GetRequestStream()
                ' Disposing the request stream completes the body; GetResponse is only called
                ' after that.
                stream.Write(data, 0, data.Length)
            End Using


            ' HTTP-Antwort erhalten
            Using response As HttpWebResponse = request.GetResponse()
                Using reader As New System.IO.StreamReader(response.GetResponseStream())

                    ' gesamter Text
                    Dim responseText As String = reader.ReadToEnd()
                    ' HTTP-Antwort auswerten
                    Logger.WriteDebug("Form1: HTTP Response Status Code=" + response.StatusCode.ToString, 4)
                    Logger.WriteDebug("Form1: HTTP Response Status Description=" + response.StatusDescription, 4)

                    ' Success is judged only by whether the body contains "OK"; the HTTP status
                    ' code is just logged.
                    If (responseText.Contains("OK")) Then
                        Logger.WriteDebug("Form1: UploadQSOToClublog() finish OK", 1)
                    Else
                        Logger.WriteDebug("Form1: UploadQSOToClublog() finish NOT OK. response=" + responseText, 2)
                    End If

                End Using
            End Using

        Catch ex As WebException
            ' Fehler bei der Anfrage an die API

            ' Überprüfen, ob eine HttpWebResponse vorhanden ist
            If ex.Response IsNot Nothing Then
                ' Non-success HTTP statuses arrive as a WebException with the server's response
                ' attached. Its body, status and headers are logged before the general message.
                Using response As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                    Using reader As New System.IO.StreamReader(response.GetResponseStream())
                        ' Ganzen Fehlertexts lesen
                        Dim errorText As String = reader.ReadToEnd()

                        '  Details zur Fehlermeldung
                        Logger.WriteDebug("Form1: HTTP Error Response=" + errorText, 2)
                        Logger.WriteDebug("Form1: HTTP Error Status Code=" + response.StatusCode.ToString, 2)
                        Logger.WriteDebug("Form1: HTTP Error Status Description=" + response.StatusDescription, 2)
                        Logger.WriteDebug("Form1: HTTP Error Headers=" + response.Headers.ToString, 2)
                    End Using
                End Using
            End If

            ' This is logged for every WebException, including ones without a response, such as a
            ' failed connection.
            Logger.WriteDebug("Form1: Exception UploadQSOToClublog() ex=" + ex.Message, 2)

        End Try


    End Sub


    Public Sub WriteAdifFileDaily()
        ' Writes logDataNew to the file named by helper.getADIFfilename and sends it over UDP as
        ' well, so logDataNew must already hold the QSO that saveQSO built.
        Logger.WriteDebug("Form1:  WriteAdifFileDaily() call=" + logDataNew.Callsign, 0)

        Dim filename As String = helper.getADIFfilename()

        WriteAdifFile(filename, True)

        ' The status message appears even when WriteAdifFile caught and logged an exception.
        ShowStatusMessage("QSO saved", 1)

    End Sub

    ''' <summary>
    ''' A QSO received over UDP gets its country (with the cached QRZ data of its call, where there is
    ''' some) and is stored in SQLite like a QSO logged here.
    ''' </summary>
    Public Sub SaveIncomingQsoCountry(qso As LogData)
        CountryService.Enrich(qso, QrzLookup.GetCachedLookup(qso.Callsign))
        ' The QSO is stored through the same non-blocking writer that saveQSO uses.
        dbLogger.WriteQSOToSQLiteNonBlocking(qso)
    End Sub


    Public Sub WriteAdifFile(filename As String, sendUDP As Boolean)

        Try

            ' The record always comes from the logDataNew field, not from a parameter. Any
            ' exception, including I/O errors, is caught and only logged.
            Logger.WriteDebug("Form1: WriteAdifFile() call=" + logDataNew.Callsign + " filename=" + filename, 0)

            ' With True the writer appends, creating the file if needed. BaseStream.Length is 0
            ' only for a new or empty file, so the header is written once, at the top.
            Using txtWriter As System.IO.StreamWriter = New System.IO.StreamWriter(filename, True)
                If txtWriter.BaseStream.Length = 0 Then
                    txtWriter.WriteLine("ADIF Export from Twigger")
                    txtWriter.WriteLine("Copyright 2024 by Max Muster, XX0ABC")
                    txtWriter.WriteLine()
                    ' PROGRAMID and PROGRAMVERSION take the assembly's product name and version,
                    ' each with its character length.
                    txtWriter.WriteLine("<PROGRAMID:" & System.Windows.Forms.Application.ProductName.Length & ">" + System.Windows.Forms.Application.ProductName)
                    txtWriter.WriteLine("<PROGRAMVERSION:" & System.Windows.Forms.Application.ProductVersion.Length & ">" + System.Windows.Forms.Application.ProductVersion)
                    txtWriter.WriteLine("<ADIF_VER:5>3.0.4")
                    ' USERDEF1 declares the custom field GUID as type S (string), which defines
                    ' the <GUID:n> tag used in each record.
                    txtWriter.WriteLine("<USERDEF1:4:S>GUID")
                    txtWriter.WriteLine("<EOH>")
                End If

                ' Every value below has .Length taken, so a Nothing in any of them throws; the
                ' Catch then logs it and no record line is written.
                Dim call_ As String = logDataNew.Callsign
                Dim date_ As String = logDataNew.DateStartAdif
                Dim time_ As String = logDataNew.TimeStartAdif
                Dim mode_ As String = logDataNew.Mode
                Dim band_ As String = logDataNew.Band
                Dim bandRX_ As String = logDataNew.BandRX
                ' Both TX and RX frequencies get the comma-to-point swap before their lengths are
                ' measured.
                Dim freq_ As String = logDataNew.TXFreqAdif.Replace(",", ".")
                Dim freqRX_ As String = logDataNew.RXFreqAdif.Replace(",", ".")
                Dim rstrec As String = logDataNew.RSTRec
                Dim rstsent As String = logDataNew.RSTSent
                Dim name As String = logDataNew.Name
                Dim comment As String = logDataNew.Comment
                Dim qth As String = logDataNew.QTH
                Dim guid As String = logDataNew.GUID

                Dim AntAZ As String = logDataNew.AntAZ

                ' The whole QSO goes on one line ending in <EOR>, matching ParseADIFLine, which
                ' works on a single line. Field order does not matter on reading, because
                ' ExtractADIFField searches by tag name.
                txtWriter.WriteLine("<CALL:" & call_.Length & ">" & call_ & " <QSO_DATE:8>" & date_ & " <TIME_ON:6>" & time_ & " <FREQ:" & freq_.Length & ">" & freq_ & " <BAND:" & band_.Length & ">" & band_ &
                                    " <NAME:" & name.Length & ">" & name & " <QTH:" & qth.Length & ">" & qth & " <MODE:" & mode_.Length & ">" & mode_ &
                                    " <RST_RCVD:" & rstrec.Length & ">" & rstrec & " <RST_SENT:" & rstsent.Length & ">" & rstsent & " <FREQ_RX:" & freqRX_.Length & ">" & freqRX_ &
                                    " <BAND_RX:" & bandRX_.Length & ">" & bandRX_ & " <STATION_CALLSIGN:" & myCallsign.Length & ">" & myCallsign & "<GUID:" & guid.Length & ">" & guid & " <COMMENT:" & comment.Length & ">" & comment &
                                    " <ANT_AZ:" & AntAZ.Length & ">" & AntAZ & "<EOR>")

                ' The UDP send happens inside the same Using, so a failure there is caught and
                ' logged, while the record line is still flushed when the writer is disposed.
                If (sendUDP) Then
                    'Daten per UDP senden
                    UDPSend.sendTxt(helper.GetXMLForUDP(logDataNew))
                End If

                ' Zeit-Timer starten
                If (TimerQSOTime.Enabled = False) Then
                    ' The timer is started only if it is stopped. Its Tick keeps dtQSODateTime at
                    ' current UTC, which saveQSO takes as the QSO time.
                    TimerQSOTime.Start()
                End If
            End Using

        Catch ex As Exception
            Logger.WriteDebug("Form1: WriteAdifFile() Exception=" + ex.Message, 2)
        End Try

    End Sub


    ' --------------------
    ' QSO zur Logdatei speichern
    ' --------------------

    'ueberladung bei uebergabe mini form
    Public Sub saveQSO(frm As System.Windows.Forms.Form)

        ' Fields are read from the form whose Name is "Form1" or "mini". For any other name they
        ' all stay empty, and the callsign check below stops the save.
        Dim call_ As String = ""
        Dim rstrec As String = ""
        Dim rstsent As String = ""
        Dim name As String = ""
        Dim qth As String = ""
        Dim comment As String = ""
        Dim antaz As String = ""


        If (frm.Name = "Form1") Then
            call_ = tbCall.Text
            rstrec = tbRSTRec.Text
            rstsent = tbRSTSent.Text
            name = tbName.Text
            qth = tbQTH.Text
            comment = tbComment.Text
            antaz = tbAzimuth.Text
        ElseIf (frm.Name = "mini") Then
            call_ = mini.tbCall.Text
            rstrec = mini.tbRSTRec.Text
            rstsent = mini.tbRSTSent.Text
            name = mini.tbName.Text
            qth = tbQTH.Text
            comment = mini.tbComment.Text
            antaz = mini.tbAzimuth.Text
        End If

        ' Kommentar Bereinigen
        comment = comment.Replace(Environment.NewLine, " ").Replace(vbCrLf, " ")
        ' Line breaks are turned into spaces because the ADIF record is written on a single line:
        ' Environment.NewLine and CRLF are replaced first, then any lone CR or LF.
        comment = comment.Replace(vbCr, " ").Replace(vbLf, " ")

        If (call_ = "") Then
            ShowStatusMessage("Missing callsign", 2)
            Exit Sub
        End If

        ' Calls shorter than three characters are refused; for example, "K1" stops here with a
        ' status message and nothing is stored.
        If (call_.Length < 3) Then
            ShowStatusMessage("Callsign too short", 2)
            Exit Sub
        End If


        ' A new LogData is created for each QSO, so earlier objects still held by background
        ' uploads are not changed.
        Me.logDataNew = New LogData()
        Me.logDataNew.Callsign = call_
        Me.logDataNew.RSTRec = rstrec
        Me.logDataNew.RSTSent = rstsent
        ' The QSO time is the picker value that TimerQSOTime keeps at UTC.
        Me.logDataNew.QSODateTime = dtQSODateTime.Value
        Me.logDataNew.Name = name
        Me.logDataNew.Comment = comment
        Me.logDataNew.QTH = qth
        Me.logDataNew.AntAZ = antaz

        ' Frequencies and mode come from the active radio interface. If radioConn is neither "TCI"
        ' nor "OmniRig" they are not set here, and a TXFreq of 0 ends the save below.
        If (radioConn = "TCI") Then
            Me.logDataNew.TXFreq = TCIinterface.TXFreq
            Me.logDataNew.RXFreq = TCIinterface.RXFreq
            Me.logDataNew.Mode = TCIinterface.modeadif
        ElseIf (radioConn = "OmniRig") Then
            Me.logDataNew.TXFreq = MyOmniRig.TXFreq
            Me.logDataNew.RXFreq = MyOmniRig.RXFreq
            Me.logDataNew.Mode = MyOmniRig.modeadif
        End If

        ' A zero TX frequency stops the save with a message box before anything is stored or
        ' uploaded. The input fields are left as they are, so the operator can retry.
        If (logDataNew.TXFreq = 0) Then   'freq=0 kann nicht richtig sein, skippen
            MsgBox("Frequency missing, logging not available!")
            Exit Sub
        End If

        ' Each QSO gets a new GUID, which stays with the record and is written to the ADIF GUID
        ' field.
        Me.logDataNew.GUID = Guid.NewGuid().ToString()
        Logger.WriteDebug("Form1: saveQSO() call=" + logDataNew.Callsign, 0)


        'non blocking Write to SQLite
        dbLogger.WriteQSOToSQLiteNonBlocking(logDataNew)
        ' The uploads take this QSO, even when the next one is saved before they start.
        Dim savedQso As LogData = logDataNew

        ' QSO upload to QRZ.com
        If (qrzupload) Then
            ' The lambdas capture the local savedQso rather than the logDataNew field. Each upload
            ' runs on an unawaited thread-pool task with its own Try, so a failure is only logged
            ' and never blocks the UI.
            Task.Run(Sub()
                         Try
                             UploadQSOToQRZ(savedQso, qrzapikey, myCallsign)
                         Catch ex As Exception
                             Logger.WriteDebug("Form1: Task.Run UploadQSOToQRZ() exception=" + ex.Message, 2)
                         End Try
                     End Sub)
        End If

        ' QSO upload to Clublog.org
        If (clublogupload) Then
            Task.Run(Sub()
                         Try
                             UploadQSOToClublog(savedQso, clublogemail, clublogpassword, myCallsign)
                         Catch ex As Exception
                             Logger.WriteDebug("Form1: Task.Run UploadQSOToClublog() exception=" + ex.Message, 2)
                         End Try
                     End Sub)
        End If


        ' Each window's previous-call label takes its own call box text before the boxes are
        ' cleared below.
        mini.lblPrevQSO.Text = mini.tbCall.Text
        mini.lblPrevQSO.Visible = True
        Me.lblPrevQSO.Text = Me.tbCall.Text
        Me.lblPrevQSO.Visible = True


        ' Eingabefelder zurücksetzen
        Me.tbCall.Text = ""
        ' Both windows are reset together, so they show the same empty entry whichever one was
        ' used to log.
        mini.tbCall.Text = ""
        Me.tbName.Text = ""
        mini.tbName.Text = ""
        ' Reports go back to "59" in both windows, and both report indexes are set to 8 along with
        ' the text.
        Me.tbRSTSent.Text = "59"
        mini.tbRSTSent.Text = "59"
        Me.tbRSTRec.Text = "59"
        mini.tbRSTRec.Text = "59"
        currentReportIndexSent = 8
        currentReportIndexRvd = 8
        Me.tbQTH.Text = ""
        Me.tbAzimuth.Text = ""
        mini.tbAzimuth.Text = ""
        Me.tbComment.Text = ""
        mini.tbComment.Text = ""
        Me.tbLocator.Text = ""
        mini.tbLocator.Text = ""

        If (frm.Name = "Form1") Then
            call_ = tbCall.Text
            ' BeginInvoke defers the focus change until the current key handling has finished, so
            ' the caret lands in the call box of the window that was used.
            Me.BeginInvoke(Sub() Me.tbCall.Focus())
        ElseIf (frm.Name = "mini") Then
            call_ = mini.tbCall.Text
            mini.BeginInvoke(Sub() mini.tbCall.Focus())
        End If

    End Sub


    ' OnQSOInserted event handler
    ' Aufgrund des Events über Inserts wird im Hauptlog mit der ID das Programm zum QSO gescrollt
    Private Sub OnQSOInserted(callsign As String, newId As Long)
        ' The handler may be raised off the UI thread. scrollTargetId is set first, then
        ' RefreshLogIncremental runs on the UI thread, using BeginInvoke when needed.
        Logger.WriteDebug($"Form1.OnQSOInserted(): New QSO inserted ({callsign}), id={newId}", 1)
        scrollTargetId = newId
        If Me.InvokeRequired Then
            ' Ensure we marshal the call to the UI thread so UI updates happen on the correct thread
            Me.BeginInvoke(Sub()
                               RefreshLogIncremental()
                           End Sub)
        Else
            ' We are already on the UI thread, call directly
            RefreshLogIncremental()
        End If
    End Sub

    ' OnQSOUpdated event handler
    Private Sub OnQSOUpdated(Id As Long)
        ' This uses the same pattern as insert: the updated id becomes the scroll target, so the
        ' grid returns to that row after the refresh.
        Logger.WriteDebug($"Form1.OnQSOUpdated(): QSO updated id={Id}", 1)
        ' Refresh the grid
        scrollTargetId = Id ' nach Aktion wieder scrollen, wenn von Hand die Refresh Tabelle gedrückt wurde

        If Me.InvokeRequired Then
            ' Ensure we marshal the call to the UI thread so UI updates happen on the correct thread
            Me.BeginInvoke(Sub()
                               RefreshLogIncremental()
                           End Sub)
        Else
            ' We are already on the UI thread, call directly
            RefreshLogIncremental()
        End If
    End Sub

    ' Springe zu QSO

    Private Sub ScrollToQSO()
        ' ScrollToQSO does nothing while scrollTargetId is 0 or below. Otherwise it selects and
        ' shows the row whose ID matches, and it resets scrollTargetId to -1 whether or not the
        ' row is found or an error occurs, so a later refresh does not jump again.
        Try
            If scrollTargetId <= 0 Then Exit Sub
            If DataGridViewLog Is Nothing OrElse DataGridViewLog.Rows.Count = 0 Then
                scrollTargetId = -1
                Exit Sub
            End If

            For Each row As DataGridViewRow In DataGridViewLog.Rows
                Dim idVal As Object = row.Cells("ID").Value
                Dim idLong As Long
                ' Rows with a missing, DBNull or non-numeric ID are skipped. The ID is parsed from
                ' its string form, so numeric and text ID columns both work.
                If idVal IsNot Nothing AndAlso Not IsDBNull(idVal) AndAlso Long.TryParse(idVal.ToString(), idLong) Then
                    If idLong = scrollTargetId Then
                        ' Row selektieren
                        DataGridViewLog.ClearSelection()
                        row.Selected = True

                        ' Zelle fokussieren, damit der vertikale Scroll stabil bleibt
                        Dim selCol = DataGridViewLog.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(c) c.Visible)
                        ' The first visible column's cell becomes CurrentCell, since a hidden
                        ' column's cell cannot be current.
                        If selCol IsNot Nothing Then
                            DataGridViewLog.CurrentCell = row.Cells(selCol.Index)
                        End If

                        ' Sicherstellen, dass die Row im Viewport ist (3 Zeilen unterhalb der obersten sichtbaren Row)
                        Dim firstVisibleIndex As Integer = Math.Max(row.Index - 3, 0)
                        ' The target row is placed three rows below the top; for example, row 10
                        ' puts row 7 at the top, and rows 0 to 2 put row 0 there.
                        ' firstVisibleIndex never exceeds row.Index, so this check always holds
                        ' here.
                        If firstVisibleIndex < DataGridViewLog.Rows.Count Then
                            DataGridViewLog.FirstDisplayedScrollingRowIndex = firstVisibleIndex
                        End If

                        Logger.WriteDebug($"Scrolled to QSO ID={scrollTargetId} row={row.Index}", 3)
                        Exit For
                    End If
                End If
            Next

            scrollTargetId = -1 ' reset
        Catch ex As Exception
            Logger.WriteDebug($"ScrollToQSO() error: {ex.Message}", 2)
            scrollTargetId = -1
        End Try
    End Sub

    ' reagieren auf die Enter-Taste wenn Rufzeicheneingabe fertig ist.
    Private Sub tbCall_KeyDown(sender As Object, e As KeyEventArgs) Handles tbCall.KeyDown
        ' Any key in the call box hides the previous-call label, so it shows only until the next
        ' call is typed.
        lblPrevQSO.Visible = False

        ' Enter saves the QSO, and SuppressKeyPress keeps that key from being passed on to the
        ' text box.
        If (e.KeyCode = Keys.Enter) Then
            'eintragen
            e.SuppressKeyPress = True
            saveQSO(Me)

        End If
    End Sub

    ''' <summary>
    ''' Returns 16 values in a fixed order: call, date, time, freq, band, mode, name, comment, QTH,
    ''' RST received, RST sent, RX freq, RX band, station call, GUID and antenna azimuth. Callers
    ''' index by position, and a missing tag gives "".
    ''' </summary>
    Private Function ParseADIFLine(line As String) As String() 'data splitten
        Dim fields() As String = Nothing
        Try

            ' Werte extrahieren
            Dim call_ As String = ExtractADIFField(line, "CALL")
            Dim date_ As String = ExtractADIFField(line, "QSO_DATE")
            Dim time_ As String = ExtractADIFField(line, "TIME_ON")
            Dim freq_ As String = ExtractADIFField(line, "FREQ")
            Dim band_ As String = ExtractADIFField(line, "BAND")
            Dim mode_ As String = ExtractADIFField(line, "MODE")
            Dim name As String = ExtractADIFField(line, "NAME")
            Dim comment As String = ExtractADIFField(line, "COMMENT")
            Dim qth As String = ExtractADIFField(line, "QTH")
            Dim rrcvd As String = ExtractADIFField(line, "RST_RCVD")
            Dim rsent As String = ExtractADIFField(line, "RST_SENT")
            Dim freqRX_ As String = ExtractADIFField(line, "FREQ_RX")
            Dim bandRX_ As String = ExtractADIFField(line, "BAND_RX")
            Dim stationCallsign As String = ExtractADIFField(line, "STATION_CALLSIGN")
            Dim guid As String = ExtractADIFField(line, "GUID")
            Dim antAz As String = ExtractADIFField(line, "ANT_AZ")

            ' Array mit den extrahierten Werten erstellen
            fields = {call_, date_, time_, freq_, band_, mode_, name, comment, qth, rrcvd, rsent, freqRX_, bandRX_, stationCallsign, guid, antAz}


        Catch ex As Exception
            ' Any exception, such as a declared length running past the end of the line, shows a
            ' message box and returns Nothing.
            MessageBox.Show("Fehler beim Parsen der ADIF-Zeile: " + ex.Message)
            Return Nothing
        End Try

        Return fields

    End Function

    ''' <summary>
    ''' Searches case-sensitively for "&lt;NAME:". The colon keeps names that share a prefix apart,
    ''' so FREQ does not match FREQ_RX. The digits before "&gt;" give the length, and that many
    ''' characters after "&gt;" are returned trimmed; for example, "&lt;BAND:3&gt;20M &lt;EOR&gt;"
    ''' gives lengthStr "3" and returns "20M". A tag with a type suffix such as "&lt;NAME:4:S&gt;"
    ''' has an unparsable length and gives "".
    ''' </summary>
    Private Function ExtractADIFField(line As String, fieldName As String) As String
        Dim startTag As String = "<" & fieldName & ":"
        Dim endTag As String = ">"
        Dim startIndex As Integer = line.IndexOf(startTag)
        If startIndex = -1 Then
            Return ""
        End If

        startIndex += startTag.Length
        Dim endIndex As Integer = line.IndexOf(endTag, startIndex)
        If endIndex = -1 Then
            Return ""
        End If

        Dim lengthStr As String = line.Substring(startIndex, endIndex - startIndex)
        Dim length As Integer = 0
        If (Int32.TryParse(lengthStr, length)) Then
            ' Substring throws if the declared length runs past the end of the line; ParseADIFLine
            ' catches that.
            Return line.Substring(endIndex + 1, length).Trim()
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Writes one changed cell back to the database by row ID and column. DataPropertyName, the
    ''' bound data column, is preferred, with the column's Name as a fallback.
    ''' </summary>
    Private Sub DataGridViewLog_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewLog.CellValueChanged
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim grid = DirectCast(sender, DataGridView)

            Dim column = grid.Columns(e.ColumnIndex)
            If column Is Nothing Then Exit Sub

            Dim columnName As String = If(String.IsNullOrEmpty(column.DataPropertyName), column.Name, column.DataPropertyName)
            If String.IsNullOrWhiteSpace(columnName) Then Exit Sub

            Dim value As Object = grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            If value Is Nothing Then value = DBNull.Value

            ' Callsign columns are upper-cased in the grid before saving, so the database gets the
            ' same text; for example, "ab1c" becomes "AB1C".
            If String.Equals(columnName, "CALL", StringComparison.OrdinalIgnoreCase) _
           OrElse String.Equals(columnName, "CALLSIGN", StringComparison.OrdinalIgnoreCase) Then
                If TypeOf value Is String Then
                    value = value.ToString().ToUpperInvariant()
                    grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = value
                End If
            End If

            ' Rows without an ID, or with a non-numeric ID, are not written.
            Dim idValue As Object = grid.Rows(e.RowIndex).Cells("ID").Value
            If idValue Is Nothing Then
                Logger.WriteDebug("CellValueChanged(): ID missing, skip update", 3)
                Exit Sub
            End If

            Dim id As Long
            If Not Long.TryParse(idValue.ToString(), id) Then
                Logger.WriteDebug($"CellValueChanged(): Invalid ID '{idValue}'", 3)
                Exit Sub
            End If

            ' Non-blocking update
            Task.Run(Sub() dbLogger.UpdateQSOField(id, columnName, If(value Is Nothing, DBNull.Value, value)))
        Catch ex As Exception
            Logger.WriteDebug($"Form1.DataGridViewLog_CellValueChanged() error: {ex.Message}", 2)
        End Try
    End Sub

    ' Timer, uhrzeit updaten
    Private Sub TimerQSOTime_Tick(sender As Object, e As EventArgs) Handles TimerQSOTime.Tick

        ' Each tick sets the picker to current UTC, which saveQSO takes as the QSO time. The
        ' labels show it as yyyy-MM-dd and 24-hour HH:mm:ss.
        dtQSODateTime.Value = DateTime.Now().ToUniversalTime()

        Dim qsoDate As String = dtQSODateTime.Value.ToString("yyyy-MM-dd")
        Dim qsoTime As String = dtQSODateTime.Value.ToString("HH:mm:ss")

        LabelDate.Text = qsoDate
        LabelTime.Text = qsoTime

    End Sub

    ' --------------------------------
    ' DataGridView konfigurieren
    ' --------------------------------
    Private Sub ConfigureDataGridView()
        DataGridViewLog.AutoGenerateColumns = True
        DataGridViewLog.AllowUserToAddRows = False
        DataGridViewLog.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DataGridViewLog.MultiSelect = True
        DataGridViewLog.ReadOnly = False
        DataGridViewLog.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DataGridViewLog.AllowUserToDeleteRows = False
        ' The grid ends up read-only, so QSOs are changed through the QSOEdit dialog opened by
        ' double-click.
        DataGridViewLog.ReadOnly = True
    End Sub


    ' Flag verhindern, dass während des Editierens neu geladen wird

    ' Methode zum Öffnen des QSOEdit-Dialogs
    Private Sub OpenQSOEditForRow(row As DataGridViewRow)
        ' Copies the row's cells by column name into a modal QSOEdit and passes the ID and
        ' dbLogger so the dialog can store changes itself. A missing column, an unparsable date or
        ' a non-numeric frequency throws, is only logged, and no dialog opens.
        Try
            If row Is Nothing Then Return
            Dim callsign As String = row.Cells("Callsign").Value?.ToString()
            Dim band As String = row.Cells("Band").Value?.ToString()
            Dim mode As String = row.Cells("Mode").Value?.ToString()
            ' Date and time are parsed with DateTime.Parse under the current culture; a Nothing
            ' cell value throws.
            Dim dateStart As DateTime = DateTime.Parse(row.Cells("QSO_Date").Value?.ToString())
            Dim timeStart As DateTime = DateTime.Parse(row.Cells("Time_on").Value?.ToString())
            Dim bandRX As String = row.Cells("Band_RX").Value?.ToString()
            Dim comment As String = row.Cells("comment").Value?.ToString()
            Dim name As String = row.Cells("Name").Value?.ToString()
            Dim qth As String = row.Cells("QTH").Value?.ToString()
            Dim rstRec As String = row.Cells("RST_RCVD").Value?.ToString()
            Dim rstSent As String = row.Cells("RST_Sent").Value?.ToString()
            Dim freq As Double = Convert.ToDouble(row.Cells("FREQ").Value)
            Dim freqRX As Double = Convert.ToDouble(row.Cells("FREQ_RX").Value)
            Dim antAz As String = row.Cells("ANT_AZ").Value?.ToString()

            Dim qsoId As Long = CLng(row.Cells("ID").Value)

            Using editForm As New QSOEdit()
                editForm.tbCallsign.Text = callsign
                editForm.tbBand.Text = band
                editForm.tbMode.Text = mode
                editForm.dtDate.Value = dateStart
                editForm.dtTime.Value = timeStart
                editForm.tbBandRX.Text = bandRX
                editForm.tbComment.Text = comment
                editForm.tbName.Text = name
                editForm.tbQTH.Text = qth
                editForm.tbRSTRcvd.Text = rstRec
                editForm.tbRSTSent.Text = rstSent
                editForm.numFreq.Value = CDec(freq)
                editForm.numFreqRX.Value = CDec(freqRX)
                editForm.tbAntAZ.Text = antAz

                ' CInt narrows the Long ID; an ID above Integer.MaxValue overflows and ends in the
                ' Catch.
                editForm.QsoID = CInt(qsoId)
                editForm.DbLogger = dbLogger

                ' Position unter dem Mauszeiger zentriert
                Dim pos = Cursor.Position
                editForm.StartPosition = FormStartPosition.Manual
                ' The dialog is centred on the cursor using integer division; for example, the
                ' cursor at (800, 600) with a 400×300 form gives location (600, 450).
                editForm.Location = New Point(pos.X - editForm.Width \ 2, pos.Y - editForm.Height \ 2)

                ' ShowDialog blocks until the dialog closes, and the Using then disposes it.
                editForm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            Logger.WriteDebug($"OpenQSOEditForRow() error: {ex.Message}", 2)
        End Try
    End Sub


    ' Event-Handler für Doppelklick in Zelle
    Private Sub DataGridViewLog_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewLog.CellDoubleClick
        ' Clicks on header cells, whose row or column index is -1, are ignored.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            Dim row As DataGridViewRow = DataGridViewLog.Rows(e.RowIndex)
            OpenQSOEditForRow(row)
        End If
    End Sub

    ' Event-Handler beim Start des Editierens
    Private Sub DataGridViewLog_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DataGridViewLog.EditingControlShowing
        ' isEditingCell is set when a cell editor appears and cleared when editing ends, marking
        ' the span while a cell is being edited.
        isEditingCell = True
    End Sub

    ' Event-Handler beim Editieren beenden
    Private Sub DataGridViewLog_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewLog.CellEndEdit
        isEditingCell = False
    End Sub

End Class
