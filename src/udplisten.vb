' Turns ADIF text from a UDP datagram into log entries. Each record that has a CALL field becomes
' a Form1.LogData, which is stored as Form1.logDataNew, has its country saved and is written to
' the daily ADIF file. If uploads are enabled, it is then sent to QRZ and Club Log on background
' tasks. A bad QSO date skips only that record. Any other exception ends the loop, so later
' records in the same datagram are lost.
Imports System.Net.Sockets
Imports System.Management

Module udplisten

    Public Sub ParseReceivedUDPAdif(data As String)
        Try
            ' Appending "<EOR>" terminates a final record that the sender left open.
            For Each CurrentRecord As Dictionary(Of String, String) In AdifRecordReader.ReadRecords(data & "<EOR>")
                Dim GetField As Func(Of String, String) = Function(name) AdifRecordReader.Value(CurrentRecord, name)
                ' Records without a CALL field are ignored.
                If GetField("CALL") <> "" Then
                    ' The time defaults to the moment of receipt and is replaced when QSO_DATE is
                    ' present. A GUID is generated only when the record has none.
                    Dim LogEntry As Form1.LogData = New Form1.LogData With {
                        .Callsign = GetField("CALL"),
                        .RSTSent = GetField("RST_SENT"),
                        .RSTRec = GetField("RST_RCVD"),
                        .Mode = GetField("MODE"),
                        .Name = GetField("NAME"),
                        .QTH = GetField("QTH"),
                        .Comment = GetField("COMMENT"),
                        .AntAZ = GetField("ANT_AZ"),
                        .DXCC = GetField("DXCC"),
                        .COUNTRY = GetField("COUNTRY"),
                        .QSODateTime = DateTime.UtcNow,
                        .GUID = If(GetField("GUID") = "", Guid.NewGuid().ToString(), GetField("GUID"))
                    }
                    If GetField("SUBMODE") <> "" Then LogEntry.Mode = GetField("SUBMODE")
                    If GetField("QSO_DATE") <> "" Then
                        ' The time is padded to the HHmmss form, so "1234" becomes "123400". A
                        ' TIME_ON longer than six digits makes the exact parse fail, and the
                        ' record is skipped.
                        Dim timeStr As String = GetField("TIME_ON").PadRight(6, "0"c)
                        ' A malformed date skips this record with the error shown; the other
                        ' records in the datagram are still read.
                        If Not DateTime.TryParseExact(GetField("QSO_DATE") & timeStr, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, LogEntry.QSODateTime) Then
                            Form1.ShowStatusMessage("Error parsing ADIF from UDP!", 2)
                            Continue For
                        End If
                    End If
                    Dim freqVal As Double
                    ' ADIF frequencies are in MHz and are multiplied by 1000 to give kHz, so
                    ' 14.074 becomes 14074. The invariant culture keeps the decimal point fixed
                    ' whatever the local culture is.
                    If Double.TryParse(GetField("FREQ"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, freqVal) Then
                        LogEntry.TXFreq = freqVal * 1000
                    End If
                    If Double.TryParse(GetField("FREQ_RX"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, freqVal) Then
                        LogEntry.RXFreq = freqVal * 1000
                    End If
                    ' When FREQ_RX is missing or unparsable, the RX frequency falls back to the TX
                    ' frequency.
                    If LogEntry.RXFreq = 0 Then LogEntry.RXFreq = LogEntry.TXFreq
                    If LogEntry.DXCC <> "" OrElse LogEntry.COUNTRY <> "" Then LogEntry.CountrySource = "UDP"
                    ' With several records in one datagram, logDataNew ends up holding the last
                    ' one saved.
                    Form1.logDataNew = LogEntry
                    Form1.SaveIncomingQsoCountry(LogEntry)
                    Form1.WriteAdifFileDaily()
                    ' The settings are copied into locals before the tasks start, so each upload
                    ' uses the values read at this point.
                    Dim QrzApiKey As String = Form1.qrzapikey
                    Dim Callsign As String = Form1.myCallsign
                    Dim ClublogEmail As String = Form1.clublogemail
                    Dim ClublogPassword As String = Form1.clublogpassword
                    If Form1.qrzupload Then
                        ' Upload errors are caught and logged inside the task, so they never reach
                        ' the parsing loop.
                        Task.Run(Sub()
                                     Try
                                         Form1.UploadQSOToQRZ(LogEntry, QrzApiKey, Callsign)
                                     Catch ex As Exception
                                         Logger.WriteDebug("UDP QRZ upload failed: " & ex.Message, 2)
                                     End Try
                                 End Sub)
                    End If
                    If Form1.clublogupload Then
                        Task.Run(Sub()
                                     Try
                                         Form1.UploadQSOToClublog(LogEntry, ClublogEmail, ClublogPassword, Callsign)
                                     Catch ex As Exception
                                         Logger.WriteDebug("UDP Club Log upload failed: " & ex.Message, 2)
                                     End Try
                                 End Sub)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Reaching this catch abandons every record that has not been processed yet.
            Logger.WriteDebug("UDP ADIF parse failed: " & ex.Message, 2)
            Form1.ShowStatusMessage("Error parsing ADIF from UDP!", 2)
        End Try
    End Sub

End Module
