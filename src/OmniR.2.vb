Imports OmniRig
Imports System.Threading

''' <summary>
''' Wraps the OmniRig engine and follows one rig, OurRigNo. It copies that rig's mode, frequencies
''' and split state into the public fields and onto Form1's labels.
''' </summary>
Public Class OmniR
    Private WithEvents OmniRigEngine As OmniRig.OmniRigX
    Public Rig As OmniRig.RigX
    Public OurRigNo As Integer
    Public TXFreq As Double
    Public RXFreq As Double
    Public mode As String
    Public modeadif As String
    Public FreqA As Double
    Public FreqB As Double
    Public splitactive As Boolean

    Private formInstance As Form

    Private Const PM_UNKNOWN As Integer = &H1
    Private Const PM_FREQ As Integer = &H2
    Private Const PM_FREQA As Integer = &H4
    Private Const PM_FREQB As Integer = &H8
    Private Const PM_PITCH As Integer = &H10
    Private Const PM_RITOFFSET As Integer = &H20
    Private Const PM_RIT0 As Integer = &H40
    Private Const PM_VFOAA As Integer = &H80
    Private Const PM_VFOAB As Integer = &H100
    Private Const PM_VFOBA As Integer = &H200
    Private Const PM_VFOBB As Integer = &H400
    Private Const PM_VFOA As Integer = &H800
    Private Const PM_VFOB As Integer = &H1000
    Private Const PM_VFOEQUAL As Integer = &H2000
    Private Const PM_VFOSWAP As Integer = &H4000
    Private Const PM_SPLITON As Integer = &H8000
    Private Const PM_SPLITOFF As Integer = &H10000
    Private Const PM_RITON As Integer = &H20000
    Private Const PM_RITOFF As Integer = &H40000
    Private Const PM_XITON As Integer = &H80000
    Private Const PM_XITOFF As Integer = &H100000
    Private Const PM_RX As Integer = &H200000
    Private Const PM_TX As Integer = &H400000
    Private Const PM_CW_U As Integer = &H800000
    Private Const PM_CW_L As Integer = &H1000000
    Private Const PM_SSB_U As Integer = &H2000000
    Private Const PM_SSB_L As Integer = &H4000000
    Private Const PM_DIG_U As Integer = &H8000000
    Private Const PM_DIG_L As Integer = &H10000000
    Private Const PM_AM As Integer = &H20000000
    Private Const PM_FM As Integer = &H40000000
    Private Const ST_NOTCONFIGURED As Integer = 0
    Private Const ST_DISABLED As Integer = 1
    Private Const ST_PORTBUSY As Integer = 2
    Private Const ST_NOTRESPONDING As Integer = 3
    Private Const ST_ONLINE As Integer = 4

    ''' <summary>
    ''' The form is used only to marshal engine events onto its UI thread through Invoke.
    ''' </summary>
    Public Sub New(form As Form)
        formInstance = form
    End Sub

    ''' <summary>
    ''' Setting the WithEvents field to Nothing also detaches the event handlers, so no further
    ''' events arrive.
    ''' </summary>
    Public Sub StopOmniRig()
        Rig = Nothing
        OmniRigEngine = Nothing
        Form1.commStateOmniRig = True
    End Sub

    ''' <summary>
    ''' Only 1 and 2 select a rig. Any other number leaves Rig as it was, but OurRigNo still changes
    ''' and the event filters use it.
    ''' </summary>
    Private Sub SelectRig(NewRigNo As Integer)
        If OmniRigEngine Is Nothing Then
            Form1.commStateOmniRig = True
            Return
        End If
        OurRigNo = NewRigNo 'save this value into our permanent variable
        Select Case NewRigNo
            Case 1
                Rig = OmniRigEngine.Rig1
            Case 2
                Rig = OmniRigEngine.Rig2
        End Select
        ShowRigStatus()
        ShowRigParams()
    End Sub

    ''' <summary>
    ''' The engine raises events for every rig, so only our rig number is passed on. Invoke waits
    ''' until the UI thread has finished the update.
    ''' </summary>
    Private Sub OmniRigEngine_StatusChange(RigNumber As Long) Handles OmniRigEngine.StatusChange
        If (RigNumber = OurRigNo) Then
            formInstance.Invoke(New ShowRigStatusDelegate(AddressOf ShowRigStatus))
        End If
    End Sub

    Private Sub OmniRigEngine_ParamsChange(RigNumber As Long, Params As Long) Handles OmniRigEngine.ParamsChange
        If (RigNumber = OurRigNo) Then
            formInstance.Invoke(New ShowRigParamsDelegate(AddressOf ShowRigParams))
        End If
    End Sub

    Private Sub ShowRigStatus()
        If Rig Is Nothing Then
            Form1.commStateOmniRig = True
            Return
        End If
        ' The flag stays False on the three error exits below. Only the running path sets it back
        ' to True.
        Form1.commStateOmniRig = False

        ' Status is detected by substring in the status text. Any text matching none of these
        ' three counts as running.
        If InStr(Rig.StatusStr, "not configured") > 0 Then
            Form1.writeConnStatus("error", Rig.StatusStr & " (" & Rig.RigType & ")", "OmniRig")
            Exit Sub
        End If
        If InStr(Rig.StatusStr, "Port is not available") > 0 Then
            Form1.writeConnStatus("error", Rig.StatusStr & " (" & Rig.RigType & ")", "OmniRig")
            Exit Sub
        End If
        If InStr(Rig.StatusStr, "not responding") > 0 Then
            Form1.writeConnStatus("error", Rig.StatusStr & " (" & Rig.RigType & ")", "OmniRig")
            Exit Sub
        End If
        Form1.writeConnStatus("running", Rig.StatusStr & " (" & Rig.RigType & ")", "OmniRig")
        Form1.commStateOmniRig = True
    End Sub

    Private Sub ShowRigParams()
        If Rig Is Nothing Then
            Form1.commStateOmniRig = True
            Return
        End If
        ' A mode that matches none of these cases keeps the previous mode value and label text.
        If Rig.Mode = RigParamX.PM_SSB_U Then
            Form1.lblMode.Text = "USB"
            mode = "USB"
        ElseIf Rig.Mode = RigParamX.PM_SSB_L Then
            Form1.lblMode.Text = "LSB"
            mode = "LSB"
        ElseIf Rig.Mode = RigParamX.PM_FM Then
            Form1.lblMode.Text = "FM"
            mode = "FM"
        ElseIf Rig.Mode = RigParamX.PM_CW_L Or Rig.Mode = RigParamX.PM_CW_U Then
            Form1.lblMode.Text = "CW"
            mode = "CW"
        ElseIf Rig.Mode = RigParamX.PM_DIG_L Or Rig.Mode = RigParamX.PM_DIG_U Then
            Form1.lblMode.Text = "Data"
            mode = "Data"
        ElseIf Rig.Mode = RigParamX.PM_AM Then
            Form1.lblMode.Text = "AM"
            mode = "AM"
        End If
        ' map mode to adif
        If mode = "USB" Or mode = "LSB" Then
            ' Both sidebands are logged under the single ADIF mode SSB. Other mode names pass
            ' through unchanged.
            modeadif = "SSB"
        ElseIf mode = "CWL" Or mode = "CWU" Then
            modeadif = "CW"
        Else
            modeadif = mode
        End If

        Form1.lblMode.Text = mode

        ' An Rx frequency of 0 falls back to the Tx frequency. OmniRig reports Hz, so 14074000
        ' becomes 14074.000 kHz.
        If Rig.GetRxFrequency() = 0 Then
            RXFreq = Rig.GetTxFrequency() / 1000
        Else
            RXFreq = Rig.GetRxFrequency() / 1000
        End If

        TXFreq = Rig.GetTxFrequency() / 1000


        Dim strTX, strRX As String


        ' Three decimals keep hertz resolution, for example 7074.5 shows as "7,074.500". The
        ' separators follow the current culture.
        strTX = String.Format("{0:#,##0.000}", TXFreq)
        Form1.lblTXFreq.Text = strTX

        strRX = String.Format("{0:#,##0.000}", RXFreq)
        Form1.lblRXFreq.Text = strRX

        ' Only PM_SPLITON counts as split. PM_SPLITOFF and any other value show as not split.
        If Rig.Split = RigParamX.PM_SPLITON Then
            Form1.lblSplit.BackColor = System.Drawing.Color.Red
            splitactive = True
        Else
            Form1.lblSplit.BackColor = System.Drawing.Color.DarkGray
            splitactive = False
        End If
        Dim freqBValue As Integer = Rig.FreqB
        Dim rxFreqRaw As Double = Rig.GetRxFrequency()
        Dim txFreqKHz As Double = Rig.GetTxFrequency() / 1000
        Dim txState As Integer = Rig.Tx
        Dim rxFreqScaled As Long = RXFreq * 100
        Dim txFreqScaled As Long = TXFreq * 100
    End Sub

    Public Delegate Sub ShowRigStatusDelegate()
    Public Delegate Sub ShowRigParamsDelegate()

    ''' <summary>
    ''' Returns at once if an engine already exists. Otherwise it creates one, checks its interface
    ''' version, and then selects OurRigNo.
    ''' </summary>
    Public Async Sub StartOmniRig()
        If OmniRigEngine IsNot Nothing Then
            Form1.commStateOmniRig = True
            Exit Sub
        End If

        ' Nothing here covers both a failed creation and a creation that exceeded 3000 ms.
        OmniRigEngine = Await CreateOmniRigEngineAsync(3000)

        If OmniRigEngine Is Nothing Then
            Form1.writeConnStatus("error", "Error connecting OmniRig. Maybe its running with Admin-Rights?", "OmniRig")
            Logger.WriteDebug("Form1: StartOmniRig() Error on creating OmniRigEngine object => maybe OmniRig is running in Admin-mode (or vice-versa)?", 2)
            Exit Sub
        End If

        ' Only interface versions 257 to 665 inclusive are accepted. The engine is cleared on
        ' rejection, so a later start tries again.
        If OmniRigEngine.InterfaceVersion < 257 OrElse OmniRigEngine.InterfaceVersion > 665 Then
            OmniRigEngine = Nothing
            Form1.commStateOmniRig = True
            MsgBox("OmniRig Is Not installed Or has a wrong version number")
            Form1.writeConnStatus("error", "Not installed Or has a wrong version number", "OmniRig")
            Exit Sub
        End If

        SelectRig(OurRigNo)

    End Sub

    ''' <summary>
    ''' Returns Nothing when creation throws or takes longer than timeout milliseconds. Cancelling
    ''' does not stop a CreateObject call that has already started, and its late result is dropped.
    ''' </summary>
    Private Async Function CreateOmniRigEngineAsync(timeout As Integer) As Task(Of Object)
        Dim cts = New CancellationTokenSource()
        Dim omniRigTaskCreate As Task(Of Object) = Task.Run(Function()
                                                                Try
                                                                    Return CreateObject("OmniRig.OmniRigX")
                                                                Catch ex As Exception
                                                                    Return Nothing
                                                                End Try
                                                            End Function, cts.Token)
        Dim timeoutTask = Task.Delay(timeout, cts.Token)
        Dim completed = Await Task.WhenAny(omniRigTaskCreate, timeoutTask)
        If completed Is timeoutTask Then
            cts.Cancel()
            Return Nothing
        End If
        ' The lambda catches every exception, so awaiting the finished task only unwraps the
        ' result.
        Return Await omniRigTaskCreate
    End Function

End Class
