Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Globalization

Module udplisten
    ''' <summary>
    ''' Parses one ADIF record into a fresh Form1.logDataNew, appends it to the daily file and
    ''' queues the enabled uploads. Any exception before the write stops the record from being
    ''' logged.
    ''' </summary>
    Public Sub ParseReceivedUDPAdif(data As String)
        Form1.logDataNew = New Form1.LogData()

        Try
            ' Group 1 is the field name and group 2 the text up to the next '<'. The declared
            ' length digits are matched but not used to cut the value.
            Dim regex As New Text.RegularExpressions.Regex("<([^:>]+):\d+>([^<]*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim matches = regex.Matches(data)

            For Each match As Text.RegularExpressions.Match In matches
                Select Case match.Groups(1).Value.ToUpper()
                    Case "CALL"
                        Form1.logDataNew.Callsign = match.Groups(2).Value
                    Case "RST_SENT"
                        Dim rstSent As Integer
                        If Integer.TryParse(match.Groups(2).Value, rstSent) Then
                            Form1.logDataNew.RSTSent = rstSent
                        Else
                            Form1.logDataNew.RSTSent = 0
                        End If
                    Case "RST_RCVD"
                        Dim rstRec As Integer
                        If Integer.TryParse(match.Groups(2).Value, rstRec) Then
                            Form1.logDataNew.RSTRec = rstRec
                        Else
                            Form1.logDataNew.RSTRec = 0
                        End If
                    Case "QSO_DATE"
                        Dim qsoDate As String = match.Groups(2).Value
                        ' TIME_ON is looked up across all matches, so field order does not matter.
                        ' Without a non-empty TIME_ON, QSODateTime is left unset.
                        Dim qsoTimeMatch As Text.RegularExpressions.Match = matches.Cast(Of Text.RegularExpressions.Match)().FirstOrDefault(Function(m) m.Groups(1).Value.Equals("TIME_ON", StringComparison.OrdinalIgnoreCase))
                        If qsoTimeMatch Is Nothing Then
                            Continue For
                        End If
                        Dim qsoTime As String = qsoTimeMatch.Groups(2).Value
                        If String.IsNullOrEmpty(qsoTime) Then
                            Continue For
                        End If
                        Dim combinedDateTimeString As String = qsoDate.Trim() & qsoTime.Trim()
                        ' Expects 8 date digits plus 6 time digits, 14 in total. A 4-digit TIME_ON
                        ' throws and ends in the outer Catch.
                        Form1.logDataNew.QSODateTime = DateTime.ParseExact(combinedDateTimeString, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture)
                    Case "FREQ"
                        ' ADIF FREQ is in MHz and is stored in kHz, e.g. 14.074 becomes 14074.
                        Form1.logDataNew.TXFreq = Double.Parse(match.Groups(2).Value, System.Globalization.CultureInfo.InvariantCulture) * 1000
                    Case "FREQ_RX"
                        If Not String.IsNullOrEmpty(match.Groups(2).Value) Then
                            Form1.logDataNew.RXFreq = Double.Parse(match.Groups(2).Value, System.Globalization.CultureInfo.InvariantCulture) * 1000
                        End If
                    Case "MODE"
                        Form1.logDataNew.Mode = match.Groups(2).Value
                End Select
            Next

            Dim rxFreq As Double = Form1.logDataNew.RXFreq
            Dim txFreq As Double = Form1.logDataNew.TXFreq
            ' A missing or zero FREQ_RX is treated as simplex, so RX takes the TX frequency.
            If rxFreq = 0 Then
                Form1.logDataNew.RXFreq = txFreq
            End If

            Form1.logDataNew.GUID = Guid.NewGuid.ToString()
            Form1.WriteAdifFileDaily()

            ' These values are copied before Task.Run, so the uploads keep this record's values
            ' even if the next datagram replaces the Form1 fields.
            Dim z_qrzapikey As String = Form1.qrzapikey
            Dim z_logDataNew As Form1.LogData = Form1.logDataNew
            Dim z_myCallsign As String = Form1.myCallsign
            Dim z_clublogemail As String = Form1.clublogemail
            Dim z_clublogpassword As String = Form1.clublogpassword

            If Form1.qrzupload = True Then
                Task.Run(Sub()
                             ' Uploads run on the thread pool. Their failures are only logged and
                             ' never reach the parser.
                             Try
                                 Form1.UploadQSOToQRZ(z_logDataNew, z_qrzapikey, z_myCallsign)
                             Catch ex As Exception
                                 Logger.WriteDebug("'Updlisten: Task.Run UploadQSOToQRZ() exception=" & ex.Message, 2)
                             End Try
                         End Sub)
            End If

            If Form1.clublogupload = True Then
                Task.Run(Sub()
                             Try
                                 Form1.UploadQSOToClublog(z_logDataNew, z_clublogemail, z_clublogpassword, z_myCallsign)
                             Catch ex As Exception
                                 Logger.WriteDebug("Udplisten: Task.Run UploadQSOToClublog() exception=" & ex.Message, 2)
                             End Try
                         End Sub)
            End If
        Catch ex As Exception
            Dim msg As String = ex.Message()
            Form1.ShowStatusMessage("Error parsing ADIF from UDP!!!", 2)
        End Try
    End Sub
End Module
