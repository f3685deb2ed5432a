' Parses TCI text messages of the form "name:arg1,arg2,..." and reflects them in module state and
' Form1's controls. Most messages carry a receiver number first, and only those for
' Form1.ReceiverNumber are applied. The vfo messages store the VFO A and B frequencies, and
' split_enable sets the split flag. Both then derive TXFreq and RXFreq: with split, TX uses VFO B
' and RX uses VFO A; without it, both use VFO A.
Imports System
Module TCIinterface
    Dim typ As String
    Dim arr() As String = New String(1) {}
    Dim content() As String
    Dim formatFreq As String = "{0.00}"
    Dim freqStr As String
    Dim freqDbl As Double
    Dim freqInt As Integer
    ''' <summary>
    ''' Kept between calls so a later vfo message still routes TX to VFO B while split stays on.
    ''' </summary>
    Dim splitactive As Boolean
    Dim vfo As Integer
    Public tcidevice As String
    Dim recnr As Integer
    Public TXReceiver As Short
    Public TXFreq As Double
    Public RXFreq As Double

    Public mode As String
    Public modeadif As String

    ''' <summary>
    ''' Frequencies in kHz, last reported for the selected receiver; they start at 0 until a vfo
    ''' message arrives.
    ''' </summary>
    Public FreqA As Double
    Public FreqB As Double
    Sub parseTCI(ByVal txt As String)

        ' Strips leading and trailing semicolons, so "vfo:0,0,14074000;" becomes
        ' "vfo:0,0,14074000".
        txt = txt.Trim(";")

        If txt = "stop" Then
            Logger.WriteDebug("TCIInterface() received 'stop'", 0)
        End If
        If txt = "start" Then
            Logger.WriteDebug("TCIInterface() received 'start'", 0)
        End If

        If txt.IndexOf(":") >= 0 Then

            ' Only the first two pieces are used, so any text after a second colon is dropped.
            arr = txt.Split(":")
            typ = arr(0)
            content = Split(arr(1), ",")

            If typ = "split_enable" Then
                recnr = CInt(content(0))
                'split is reported per receiver, only the selected receiver is used

                If Form1.ReceiverNumber = recnr Then

                    ' Only the exact lowercase text "true" turns split on; any other value turns
                    ' it off.
                    If content(1) = "true" Then
                        Form1.lblSplit.BackColor = Color.Red
                        splitactive = True
                        TXFreq = FreqB
                        RXFreq = FreqA
                    Else
                        Form1.lblSplit.BackColor = Color.DarkGray
                        splitactive = False
                        TXFreq = FreqA
                        RXFreq = FreqA
                    End If

                    ' Grouped with three decimals, e.g. 14074 kHz shows as "14,074.000" under an
                    ' English culture.
                    freqStr = String.Format("{0:#,##0.000}", TXFreq)
                    Form1.lblTXFreq.Text = freqStr
                    freqStr = String.Format("{0:#,##0.000}", RXFreq)
                    Form1.lblRXFreq.Text = freqStr

                End If
            End If

            Select Case typ
                Case "vfo"
                    ' Expects receiver, VFO index and frequency in Hz; any other argument count is
                    ' ignored.
                    If content.Length = 3 Then

                        recnr = CInt(content(0))
                        If Form1.ReceiverNumber = recnr Then
                            freqDbl = content(2)
                            ' Hz to kHz, e.g. 14074000 becomes 14074.
                            freqDbl = freqDbl / 1000
                            freqStr = String.Format("{0:#,##0.000}", freqDbl)

                            ' Index 0 updates VFO A and 1 updates VFO B; other indexes change
                            ' neither.
                            Select Case content(1)
                                Case 0
                                    Form1.LblVFOA.Text = freqStr
                                    FreqA = freqDbl
                                Case 1
                                    Form1.LblVFOB.Text = freqStr
                                    FreqB = freqDbl
                            End Select

                        End If

                        ' Runs for every three-argument vfo message, so the TX and RX labels are
                        ' refreshed even when another receiver's VFO was reported.
                        If splitactive = True Then
                            TXFreq = FreqB
                            RXFreq = FreqA
                        Else
                            TXFreq = FreqA
                            RXFreq = FreqA
                        End If

                        freqStr = String.Format("{0:#,##0.000}", TXFreq)
                        Form1.lblTXFreq.Text = freqStr
                        freqStr = String.Format("{0:#,##0.000}", RXFreq)
                        Form1.lblRXFreq.Text = freqStr

                    End If

                Case "device"
                    ' The device name is stored and the connection status is shown as connected.
                    tcidevice = content(0)
                    Form1.writeConnStatus("running", "connected", "TCI")

                Case "trx"
                    recnr = CInt(content(0))
                    If Form1.ReceiverNumber = recnr Then
                        'reported once per receiver (could be used for RX/TX)
                        If content(1) Then
                        End If

                    End If

                Case "tune"
                    'reported per receiver: tune:false / tune:true
                    recnr = CInt(content(0))
                    If Form1.ReceiverNumber = recnr Then
                        If content(1) Then
                        End If
                    End If

                Case "modulation"
                    'as with split, reported per receiver
                    recnr = CInt(content(0))
                    If Form1.ReceiverNumber = recnr Then
                        Form1.lblMode.Text = UCase(content(1))
                        mode = UCase(content(1))
                        ' Maps the radio's mode to the logging mode: USB or LSB becomes SSB, CWL
                        ' or CWU becomes CW, and others such as AM pass through unchanged.
                        If mode = "USB" Or mode = "LSB" Then
                            modeadif = "SSB"
                        ElseIf mode = "CWL" Or mode = "CWU" Then
                            modeadif = "CW"
                        Else
                            modeadif = mode
                        End If
                    End If

                Case "clicked_on_spot"
                    ' A spot click fills in the callsign, clears the comment and hides the
                    ' previous-QSO label on both forms.
                    Form1.tbCall.Text = UCase(content(0))
                    Form1.tbComment.Text = ""
                    Form1.lblPrevQSO.Visible = False
                    mini.lblPrevQSO.Visible = False

                Case Else

            End Select

            Dim tmp As Int64
            tmp = RXFreq * 100
            tmp = TXFreq * 100

        End If


    End Sub

End Module
