' Stand-in for the OmniRig COM program (no such program under Mono): the members the logbook calls.
' Rig1 and Rig2 take their state from a text file that a run edits, one "rigN.key=value" a line
' (keys: status, type, freqa, freqb, freq, rx, tx, mode, split, txstate; mode and split are
' RigParamX names such as PM_SSB_U or PM_SPLITON). Its path is OMNIRIG_STATE, or OmniRig.state
' beside this library. A change of the file raises StatusChange or ParamsChange for that rig.
Imports System.Runtime.InteropServices

''' <summary>
''' A timer calls Reload every 300 ms, and Reload acts only when the file text differs from the last
''' read. It then builds a new dictionary for each rig, swaps it into RigX.Values, which every RigX
''' getter reads, and compares old with new to choose which events to raise.
''' </summary>
Public Enum RigParamX
    PM_SPLITON = &H8000
    PM_SPLITOFF = &H10000
    PM_RX = &H200000
    PM_TX = &H400000
    PM_CW_U = &H800000
    PM_CW_L = &H1000000
    PM_SSB_U = &H2000000
    PM_SSB_L = &H4000000
    PM_DIG_U = &H8000000
    PM_DIG_L = &H10000000
    PM_AM = &H20000000
    PM_FM = &H40000000
End Enum

Public Class RigX
    Friend Values As New Dictionary(Of String, String)

    Private Function Value(key As String, Optional fallback As String = "") As String
        Dim v As String = Nothing
        Return If(Values.TryGetValue(key, v), v, fallback)
    End Function

    Private Function Number(key As String) As Integer
        Dim n As Integer
        Integer.TryParse(Value(key), n)
        Return n
    End Function

    Private Function Param(key As String, fallback As RigParamX) As RigParamX
        Dim p As RigParamX
        Return If([Enum].TryParse(Value(key), p), p, fallback)
    End Function

    Public ReadOnly Property StatusStr As String
        Get
            Return Value("status", "Rig is not configured")
        End Get
    End Property
    Public ReadOnly Property RigType As String
        Get
            Return Value("type", "NONE")
        End Get
    End Property
    ''' <summary>
    ''' These properties are read-only here, unlike OmniRig, where a client can also set the
    ''' frequencies, mode and split.
    ''' </summary>
    Public ReadOnly Property FreqA As Integer
        Get
            Return Number("freqa")
        End Get
    End Property
    Public ReadOnly Property FreqB As Integer
        Get
            Return Number("freqb")
        End Get
    End Property
    Public ReadOnly Property Mode As RigParamX
        Get
            Return Param("mode", RigParamX.PM_SSB_U)
        End Get
    End Property
    Public ReadOnly Property Split As RigParamX
        Get
            Return Param("split", RigParamX.PM_SPLITOFF)
        End Get
    End Property
    Public ReadOnly Property Tx As RigParamX
        Get
            Return Param("txstate", RigParamX.PM_RX)
        End Get
    End Property
    ' Without explicit rx/tx values the rig answers VFO A, or VFO B on transmit when split is on.
    Public Function GetRxFrequency() As Integer
        Return If(Values.ContainsKey("rx"), Number("rx"), If(Values.ContainsKey("freq"), Number("freq"), FreqA))
    End Function
    Public Function GetTxFrequency() As Integer
        If Values.ContainsKey("tx") Then Return Number("tx")
        Return If(Split = RigParamX.PM_SPLITON, FreqB, GetRxFrequency())
    End Function
End Class

<ComVisible(True), ProgId("OmniRig.OmniRigX")>
Public Class OmniRigX
    Public Event StatusChange(RigNumber As Integer)
    Public Event ParamsChange(RigNumber As Integer, Params As Integer)

    Public ReadOnly Property Rig1 As New RigX
    Public ReadOnly Property Rig2 As New RigX
    Public ReadOnly Property InterfaceVersion As Integer = &H210

    Private ReadOnly stateFile As String
    Private lastText As String = ""
    Private ReadOnly poll As Threading.Timer

    Public Sub New()
        stateFile = Environment.GetEnvironmentVariable("OMNIRIG_STATE")
        If String.IsNullOrEmpty(stateFile) Then stateFile = Path.Combine(Path.GetDirectoryName(GetType(OmniRigX).Assembly.Location), "OmniRig.state")
        Reload()
        poll = New Threading.Timer(Sub() Reload(), Nothing, 300, 300)
    End Sub

    Private Shared Function [Get](values As Dictionary(Of String, String), key As String) As String
        Return If(values.ContainsKey(key), values(key), "")
    End Function

    Private Sub Reload()
        Dim text As String
        Try
            text = If(File.Exists(stateFile), File.ReadAllText(stateFile), "")
        Catch ex As IOException
            Return
        End Try
        If text = lastText Then Return
        lastText = text
        Dim rigs() As RigX = {Rig1, Rig2}
        Dim fresh() As Dictionary(Of String, String) = {New Dictionary(Of String, String), New Dictionary(Of String, String)}
        For Each line In text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim eq = line.IndexOf("="c), dot = line.IndexOf("."c)
            If eq < 0 OrElse dot < 0 OrElse dot > eq Then Continue For
            Dim nr As Integer
            If Not Integer.TryParse(line.Substring(3, dot - 3), nr) OrElse nr < 1 OrElse nr > 2 Then Continue For
            fresh(nr - 1)(line.Substring(dot + 1, eq - dot - 1).Trim.ToLowerInvariant) = line.Substring(eq + 1).Trim
        Next
        For i = 0 To 1
            Dim old = rigs(i).Values
            rigs(i).Values = fresh(i)
            Dim statusChanged = [Get](old, "status") <> [Get](fresh(i), "status") OrElse [Get](old, "type") <> [Get](fresh(i), "type")
            Dim paramsChanged = old.Count <> fresh(i).Count OrElse old.Any(Function(kv) Not fresh(i).ContainsKey(kv.Key) OrElse fresh(i)(kv.Key) <> kv.Value)
            If statusChanged Then RaiseEvent StatusChange(i + 1)
            ' Params is always 0 here, unlike OmniRig, which passes the bits of the parameters
            ' that changed.
            If paramsChanged Then RaiseEvent ParamsChange(i + 1, 0)
        Next
    End Sub
End Class
