' Connects to the OmniRig COM server, follows one rig and copies its status and parameters into
' public fields and Form1 labels. StartOmniRig creates the engine on a worker task with a timeout,
' checks its interface version, then calls SelectRig, which binds Rig and shows status and
' parameters once. After that, StatusChange and ParamsChange events for the selected rig number
' are marshalled to the UI thread through formInstance and re-run ShowRigStatus or ShowRigParams.
' The constructor must receive a form before any event can fire, and StopOmniRig drops both COM
' references.
#Region "Imports"

Imports System.Management
Imports System.Threading
Imports OmniRig

#End Region

Public Class OmniR
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever engine object is assigned here,
    ''' and assigning Nothing detaches them again.
    ''' </summary>
    Private WithEvents OmniRigEngine As OmniRig.OmniRigX
    Public Rig As OmniRig.RigX
    ''' <summary>
    ''' Rig number used by SelectRig and by both event handlers to ignore events from the other rig;
    ''' only 1 and 2 map to a rig.
    ''' </summary>
    Public OurRigNo As Integer
    ''' <summary>
    ''' TXFreq and RXFreq are in kHz, filled by ShowRigParams from the Hz values the rig reports.
    ''' </summary>
    Public TXFreq As Double
    Public RXFreq As Double
    Public mode As String
    Public modeadif As String
    Public FreqA As Double
    Public FreqB As Double
    Public splitactive As Boolean

    ''' <summary>
    ''' Each PM_ value is a distinct power of two, so flags can be combined with Or and tested with
    ''' And; the ST_ values below are plain codes 0 to 4.
    ''' </summary>
    Private Const PM_UNKNOWN As Integer = 1
    Private Const PM_FREQ As Integer = 2
    Private Const PM_FREQA As Integer = 4
    Private Const PM_FREQB As Integer = 8
    Private Const PM_PITCH As Integer = 16
    Private Const PM_RITOFFSET As Integer = 32
    Private Const PM_RIT0 As Integer = 64
    Private Const PM_VFOAA As Integer = 128
    Private Const PM_VFOAB As Integer = 256
    Private Const PM_VFOBA As Integer = 512
    Private Const PM_VFOBB As Integer = 1024
    Private Const PM_VFOA As Integer = 2048
    Private Const PM_VFOB As Integer = 4096
    Private Const PM_VFOEQUAL As Integer = 8192
    Private Const PM_VFOSWAP As Integer = 16384
    Private Const PM_SPLITON As Integer = 32768
    Private Const PM_SPLITOFF As Integer = 65536
    Private Const PM_RITON As Integer = 131072
    Private Const PM_RITOFF As Integer = 262144
    Private Const PM_XITON As Integer = 524288
    Private Const PM_XITOFF As Integer = 1048576
    Private Const PM_RX As Integer = 2097152
    Private Const PM_TX As Integer = 4194304
    Private Const PM_CW_U As Integer = 8388608
    Private Const PM_CW_L As Integer = 16777216
    Private Const PM_SSB_U As Integer = 33554432
    Private Const PM_SSB_L As Integer = 67108864
    Private Const PM_DIG_U As Integer = 134217728
    Private Const PM_DIG_L As Integer = 268435456
    Private Const PM_AM As Integer = 536870912
    Private Const PM_FM As Integer = 1073741824
    Private Const ST_NOTCONFIGURED As Integer = 0
    Private Const ST_DISABLED As Integer = 1
    Private Const ST_PORTBUSY As Integer = 2
    Private Const ST_NOTRESPONDING As Integer = 3
    Private Const ST_ONLINE As Integer = 4

    Public Sub New(ByVal form As System.Windows.Forms.Form)
        ' Kept for Invoke in the event handlers, so it must be a form whose handle already exists
        ' when OmniRig raises events.
        formInstance = form
    End Sub


    Sub StopOmniRig()
        ' Clearing OmniRigEngine through its WithEvents field also removes the StatusChange and
        ' ParamsChange handlers.
        Rig = Nothing
        OmniRigEngine = Nothing
        Form1.commStateOmniRig = True
    End Sub

    Private Sub SelectRig(ByVal NewRigNo As Integer)
        'select one of the rigs and display its' status
        If OmniRigEngine Is Nothing Then
            Form1.commStateOmniRig = True
            Exit Sub
        End If
        ' OurRigNo is stored even when it is not 1 or 2; in that case Rig keeps its previous value
        ' and the event handlers match no rig.
        OurRigNo = NewRigNo

        Select Case NewRigNo
            Case 1
                Rig = OmniRigEngine.Rig1
            Case 2
                Rig = OmniRigEngine.Rig2
        End Select
        ShowRigStatus()
        ShowRigParams()
    End Sub
    Dim formInstance As System.Windows.Forms.Form
    ''' <summary>
    ''' OmniRig can raise this off the UI thread, and ShowRigStatus writes to Form1 controls, so it
    ''' is run through Invoke, which blocks until the UI thread has run it.
    ''' </summary>
    Private Sub OmniRigEngine_StatusChange(ByVal RigNumber As Long) Handles OmniRigEngine.StatusChange

        If RigNumber = OurRigNo Then
            formInstance.Invoke(New ShowRigStatusDelegate(AddressOf ShowRigStatus))
        End If

    End Sub
    ''' <summary>
    ''' The Params bitmask is not examined; any parameter change for our rig re-reads mode,
    ''' frequencies and split in full.
    ''' </summary>
    Private Sub OmniRigEngine_ParamsChange(ByVal RigNumber As Long, ByVal Params As Long) Handles OmniRigEngine.ParamsChange

        If RigNumber = OurRigNo Then
            formInstance.Invoke(New ShowRigParamsDelegate(AddressOf ShowRigParams))
        End If

    End Sub

    ''' <summary>
    ''' StatusStr is checked for three error phrases in order; the first match reports an error and
    ''' returns with commStateOmniRig left False, and only a status matching none of them is
    ''' reported as running and sets it back to True.
    ''' </summary>
    Private Sub ShowRigStatus()
        'show status of the selected rig
        If Rig Is Nothing Then
            Form1.commStateOmniRig = True
            Exit Sub
        End If
        Form1.commStateOmniRig = False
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

    ''' <summary>
    ''' Maps Rig.Mode to a display name; if the mode matches none of the branches, mode keeps its
    ''' previous value.
    ''' </summary>
    Private Sub ShowRigParams()
        'show some of the params of the selected rig
        If Rig Is Nothing Then
            Form1.commStateOmniRig = True
            Exit Sub
        End If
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
            Form1.lblMode.Text = ("AM")
            mode = "AM"
        End If

        'convertion from omnirig mode to adif mode
        If mode = "USB" Or mode = "LSB" Then
            modeadif = "SSB"
        ElseIf mode = "CWL" Or mode = "CWU" Then
            modeadif = "CW"
        Else : modeadif = mode
        End If

        Form1.lblMode.Text = mode

        ' A receive frequency of 0 falls back to the transmit frequency. Values are Hz divided by
        ' 1000, for example 14074000 becomes 14074 kHz.
        If Rig.GetRxFrequency = 0 Then
            RXFreq = Rig.GetTxFrequency / 1000
        Else
            RXFreq = Rig.GetRxFrequency / 1000
        End If
        TXFreq = Rig.GetTxFrequency / 1000

        Dim RXQSYstr As String
        Dim TXQSYstr As String
        Dim RX As Long
        Dim TX As Long

        ' With a comma group separator and a dot decimal separator, 14074 is shown as
        ' "14,074.000"; the actual separators come from the current culture.
        TXQSYstr = String.Format("{0:#,##0.000}", TXFreq) 'FREQUENCY IN KHZ
        Form1.lblTXFreq.Text = TXQSYstr
        RXQSYstr = String.Format("{0:#,##0.000}", RXFreq) 'FREQUENCY IN KHZ
        Form1.lblRXFreq.Text = RXQSYstr

        ' Only an exact PM_SPLITON value counts as split; any other value clears splitactive.
        If Rig.Split = RigParamX.PM_SPLITON Then
            Form1.lblSplit.BackColor = Color.Red
            splitactive = True
        Else
            Form1.lblSplit.BackColor = Color.DarkGray
            splitactive = False
        End If

        Dim vfoB As Integer = Rig.FreqB
        Rig.GetRxFrequency()
        Dim txKHz As Double = Rig.GetTxFrequency / 1000
        TX = Rig.Tx
        RX = RXFreq * 100
        TX = TXFreq * 100

    End Sub


#Region "OmniRig"

    ''' <summary>
    ''' Parameterless delegate types so the Show methods can be passed to Form.Invoke.
    ''' </summary>
    Public Delegate Sub ShowRigStatusDelegate()
    Public Delegate Sub ShowRigParamsDelegate()

    ''' <summary>
    ''' Runs CreateObject on the thread pool and races it against Task.Delay. If the delay finishes
    ''' first, the token is cancelled and Nothing is returned, for example when creation takes 5 s
    ''' against a 3000 ms timeout. Cancelling only stops a task that has not started yet, so a
    ''' creation already running continues and its result is discarded. Any exception thrown by
    ''' CreateObject also yields Nothing.
    ''' </summary>
    Private Async Function CreateOmniRigEngineAsync(ByVal timeout As Integer) As Task(Of Object)
        Dim task As Threading.Tasks.Task(Of Object)
        Dim delay As Threading.Tasks.Task

        Dim src = New Threading.CancellationTokenSource
        Dim cancelToken = src.Token

        task = Threading.Tasks.Task.Run(Function()
                                            Try
                                                Return CreateObject("OmniRig.OmniRigX")
                                            Catch ex As Exception
                                                Return Nothing
                                            End Try
                                        End Function, cancelToken)

        delay = Threading.Tasks.Task.Delay(timeout, cancelToken)

        If Await Threading.Tasks.Task.WhenAny(task, delay) Is delay Then
            src.Cancel()
            Return Nothing
        Else
            Return Await task
        End If
    End Function
    Public Async Sub StartOmniRig()
        'revised code to avoid program freeze important as when closing Twigger otherwise 
        '           the other program e.g. PstRotatorAz goes nuts and stops responsing....
        If OmniRigEngine IsNot Nothing Then
            Form1.commStateOmniRig = True
            Exit Sub

        End If

        ' As an Async Sub, control returns to the caller at this Await, and exceptions thrown
        ' after it do not reach the caller.
        OmniRigEngine = Await CreateOmniRigEngineAsync(3000)

        If OmniRigEngine Is Nothing Then
            Form1.writeConnStatus("error", "Error connecting OmniRig. Maybe its running with Admin-Rights?", "OmniRig")
            WriteDebug("Form1: StartOmniRig() Error on creating OmniRigEngine object => maybe OmniRig is running in Admin-mode (or vice-versa)?", 2)
            Exit Sub

        End If
        ' Accepts interface versions from &H101 through &H299 inclusive, 257 to 665 in decimal;
        ' &H300 is rejected and the engine reference is dropped.
        If OmniRigEngine.InterfaceVersion < &H101 OrElse OmniRigEngine.InterfaceVersion > &H299 Then
            OmniRigEngine = Nothing
            Form1.commStateOmniRig = True
            MsgBox("OmniRig Is Not installed Or has a wrong version number")
            Form1.writeConnStatus("error", "Not installed Or has a wrong version number", "OmniRig")

            Exit Sub
        End If
        ' Uses whatever OurRigNo was set before the call; it defaults to 0, which selects no rig.
        SelectRig(OurRigNo)

    End Sub
#End Region
End Class
