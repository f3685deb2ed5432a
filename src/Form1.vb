' Holds the main window's shared state (connection settings, flags, the QSO grid's bound list) and
' the start and stop sequence for its radio, cluster, UDP and logging links. stopAllConnections
' tears down TCI, telnet and OmniRig only where the matching restart flag is set, then always
' closes the UDP receiver and blanks the UDPReceive and QRZ status. initApp re-reads the ini file
' and, once it has loaded, starts the chosen radio link, the QSO clock, UDP send, telnet and UDP
' receive, then creates the SQLite logger on its first run. The restart flags are read by both
' routines.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.VisualStyles
Imports System.Xml.Serialization
Imports Twigger.Form1
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Net

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Vars"
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Public debugLog As Boolean = False
    Public radioConn As String
    ''' <summary>
    ''' Starts from an empty list and wraps it in a list type that can be sorted, so the QSO grid
    ''' can sort it through QsoSource.
    ''' </summary>
    Private QsoList As New SortableBindingList(Of QSOEntry)(New List(Of QSOEntry))
    Private QsoSource As New BindingSource()
    Public logDataNew As Form1.LogData
    Public TCI As New TCICore
    Public TelnetCluster As New TelnetCluster
    ''' <summary>
    ''' OmniR gets this form as its owner, and stopAllConnections passes it again when it builds a
    ''' replacement.
    ''' </summary>
    Public MyOmniRig As New OmniR(Me)
    ''' <summary>
    ''' Created lazily in initApp on its first call and reused after that, so its event handlers are
    ''' attached only once.
    ''' </summary>
    Private dbLogger As SQLiteLogger
    Public SQLiteEnabled As Boolean = False
    Public IsDataMigrated As Boolean = False
    Public OmniRigNr As Int16
    Public restartOmniRig As Boolean
    Public commStateOmniRig As Boolean
    Public restartTCI As Boolean
    Private timer2seconds As Integer
    Public TCIIP As String
    Public TCIPort As String
    Public ReceiverNumber As Int16 = 0
    Public commStateTCI As Boolean
    Public ShowCommentMini As Boolean
    Public spotComments() As String
    Public freqRX As Double
    Public freqTX As Double
    Public commStateTelnet As Boolean
    Public telnetEnabled As Boolean = False
    Public telnethost As String
    Public telnetport As String
    Public telnetuser As String
    Public telnetNeedsRestart As Boolean = False
    Public hidemain As Boolean = False
    Public HideInTaskbar As Boolean = False
    Public HideOnClose As Boolean = False
    Public fromSetup As Boolean
    Public ontopState As Boolean
    Public userClosedConsole As Boolean = False
    Public Shared myCallsign As String
    Public adifpath As String
    Public currdir As String
    Public inifile As String
    Public iniLoaded As Boolean

    'udp
    Public udpactivated As Boolean
    Public udpip As String
    Public udpport As String

    Public myUDP As New myUDPClass

    'Receive UDP
    Public RUDPClient As UdpClient
    Public RUDPIP As Net.IPAddress
    Public RUDPPort As Integer
    Public RUDPEnabled As Boolean

    'qrz
    Public qrzenabled As Boolean
    Public qrzuser As String
    Public qrzpwdecrypted As String
    Public qrzupload As Boolean
    Public qrzapikey As String
    Public clublogupload As Boolean
    Public clublogemail As String
    Public clublogpassword As String

    'az prev qso
    Public UseAZPrevQSO As Boolean

    ' sync time
    Public isSyncing As Boolean = True

    'pst radio
    Public pstenabled As Boolean = False
    Public pstip As String
    Public pstport As String
    Public locator As String

    Dim currentReportIndexSent As Integer = 8
    Dim currentReportIndexRvd As Integer = 8

    ' Country info
    Public countryData As List(Of CountryInfo)

    ''' <summary>
    ''' Shared, so every Form1 instance in the process sees the same mutex.
    ''' </summary>
    Private Shared mutex As System.Threading.Mutex

    Dim watchDogTicks As Integer

    Private Event LogFullyLoaded As LogFullyLoadedEventHandler

#End Region

#Region "DGV sorting, scrolling and searching"
    'scroll to bottom on DGV
    Private scrollTargetId As Long = -1
    Private isEditingCell As Boolean = False

    '** Search for worked call **
    Dim displayDuration As Integer = 4000  ' Slower (4 seconds)
    Dim countdown As Integer = 4
    Public searchCall As String

    'Search band signals
    Public signalValuesSSB As New List(Of String) From {"51", "52", "53", "54", "55", "56", "57", "58", "59",
                    "59+5", "59+10", "59+15", "59+20", "59+25", "59+30"}

    'Sort QSO List
    Private currentOffset As Integer = 0
    ''' <summary>
    ''' Combined with currentOffset, this lets the QSO list be taken in chunks of 500 rows.
    ''' </summary>
    Private Const pageSize As Integer = 500

    ''' <summary>
    ''' Logs grid binding or format errors at debug level 3 and clears ThrowException, so one bad
    ''' cell value neither raises an exception nor stops the grid.
    ''' </summary>
    Private Sub DataGridViewLog_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        Logger.WriteDebug($"DataGridViewLog_DataError at row {e.RowIndex}, col {e.ColumnIndex}: {e.Exception.Message}", 3)
        e.ThrowException = False
    End Sub


#End Region

#Region "Controls"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents searchTimer As Windows.Forms.Timer
    Friend WithEvents ToolStripMenuItemExport As Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblQSOCount As Windows.Forms.Label
    Friend WithEvents LblSpotted As Windows.Forms.Label
    Friend WithEvents ContextMenuStripGridRow As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemSendSpot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDeleteQSO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tbComment As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tbAzimuth As System.Windows.Forms.TextBox
    Friend WithEvents lblBtnPSTGo As System.Windows.Forms.Label
    Friend WithEvents lblUDPReceive As System.Windows.Forms.Label
    Friend WithEvents lblQRZcom As System.Windows.Forms.Label
    Friend WithEvents lblCountryCount As System.Windows.Forms.Label
    Friend WithEvents tbLocator As System.Windows.Forms.TextBox
    Friend WithEvents pbDonate As System.Windows.Forms.PictureBox
    Friend WithEvents lblPrevQSO As System.Windows.Forms.Label
    Friend WithEvents LblCallsign As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItemImport As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemEditQSO As Windows.Forms.ToolStripMenuItem
#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because double buffering is applied to the controls that
    ''' it creates.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        EnableDoubleBufferingForAllControls(Me)
    End Sub

    ''' <summary>
    ''' Tears down only what the restart flags select, so a settings change that leaves a link
    ''' untouched keeps it running.
    ''' </summary>
    Sub stopAllConnections()
        Logger.WriteDebug("Form1: stopAllConnections() restartTCI=" & restartTCI, 0)
        'STOP
        ' If Restart TCI = True -> disconnect
        ' TRUE for: 
        '   One of the TCI connectionsettings have changed (ip or port)
        '   The radionconnection was switched from TCI to omnirig. In that case make sure there is no active TCI thread running.
        If restartTCI Then
            Try
                ' Cleared before disconnecting, so commStateTCI already reads as down even if the
                ' disconnect throws.
                commStateTCI = False
                disconnectTCI()
                ' Both TCI timers stop with the link, and the tray icon shows offline until a new
                ' connection is made.
                ListenerWatchDog.Stop()
                Timer2.Stop()
                Me.tray.Icon = My.Resources.twigger_offline
                Logger.WriteDebug("Form1: stopAllConnections() TCI disconnected. Timers stopped", 0)
            Catch ex As Exception
                Logger.WriteDebug("Form1: stopAllConnections() Exception on TCI disconnect. ex=" & ex.Message, 0)
            End Try
        End If

        ' STOP TELNET
        If telnetNeedsRestart = True Then
            ' Runs only when telnetNeedsRestart is set; initApp builds a fresh TelnetCluster when
            ' it restarts telnet.
            TelnetCluster.StopTelnet()
            Logger.WriteDebug("Form1: stopAllConnections() Telnet disconnected. Timers stopped", 0)
        End If

        ' STOP OMNIRIG (if enabled, it should start below in initApp())
        If restartOmniRig = True Then
            ' The old OmniR lets go of the engine and its events, is replaced by a fresh one, and
            ' initApp then sets OurRigNo and calls StartOmniRig on the new instance.
            MyOmniRig.StopOmniRig()
            MyOmniRig = New OmniR(Me)
        End If

        ' STOP UDP-Receive
        Try
            ' RUDPClient stays Nothing until a listener has been started, and the
            ' NullReferenceException that Close then raises is swallowed here, as are errors from
            ' a socket that is already closed.
            RUDPClient.Close()
        Catch ex As Exception
        End Try
        writeConnStatus("", "", "UDPReceive")
        writeConnStatus("", "", "QRZ")

        ' Blocks the calling thread for 500 ms before control returns to the caller.
        System.Threading.Thread.Sleep(500)
    End Sub

    Public Sub initApp()
        ' This can be called from:
        ' Setup page after saving the new settings in the ini file
        '   It will make sure the indicators are reset when the program was 
        '   red or yellow (telnet not, tci faulty etc).
        ' Form1_Load

        'ini file allready exists. Read values and start the necessary connections
        userClosedConsole = False
        If fromSetup = True Then
            Logger.WriteDebug("Form1: initApp() called from setting save", 0)
        End If

        Logger.WriteDebug("Form1: initApp() reading values from INI", 0)
        ' readIni fills the settings fields; if iniLoaded stays False afterwards, no connection in
        ' this method is started.
        readIni()

        If iniLoaded = True Then
            'START TCI
            If radioConn = "TCI" Then
                ' Set whenever TCI is the selected link, but a new connection is opened only when
                ' restartTCI is True.
                commStateTCI = True
                If restartTCI = True Then
                    Logger.WriteDebug("Form1: initApp() connect to TCI...", 0)
                    connectToTCI()
                    Logger.WriteDebug("Form1: initApp() startListener() start ListenerWatchDog (TCI)", 0)
                    ListenerWatchDog.Start()
                End If
            ElseIf radioConn = "OmniRig" Then
                ' The rig number must be assigned before StartOmniRig, which runs on the instance
                ' that stopAllConnections may have just replaced.
                MyOmniRig.OurRigNo = OmniRigNr
                MyOmniRig.StartOmniRig()
            End If

            ' START THE TIME
            dtQSODateTime.Value = DateTime.Now.ToUniversalTime
            ' Only starts the clock when it is stopped, so a repeat call does not restart it;
            ' disabling play and enabling stop mirrors that running state.
            If TimerQSOTime.Enabled = False Then
                TimerQSOTime.Start()
                pbTimePlay.Enabled = False
                pbTimeStop.Enabled = True
                Me.LabelTime.ForeColor = Color.Yellow
            End If

            ' START UDP-SEND
            ' Create UDP listener and connect to cluster
            If udpactivated = True Then
                ' UDP out is shown as down (red) until UDPSend.connect succeeds.
                myUDP.UDPComm = False
                setUDPState(False)  ' Set red in GUI
                lblUDPinfo.Visible = True

                ' An empty IP or port opens the settings window and leaves initApp at once, so
                ' telnet, UDP receive and the database logger are skipped on this pass.
                If udpip = "" Or udpport = "" Then
                    settings.Show()
                    settings.BringToFront()
                    Exit Sub
                Else
                    If udpip <> "" And udpport <> "" Then
                        lblUDPinfo.Text = "UDP out: " & udpip & ":" & udpport
                    End If
                    Logger.WriteDebug("Form1: initApp(): UDP-OUT Settings: IP=" & udpip & " Port=" & udpport, 0)
                    UDPSend.connect(udpip, udpport)
                End If
            Else
                lblUDPinfo.Visible = False
            End If

            If telnetEnabled = False Then
                lblTelnetInfo.Visible = False
            End If
            'START OR RESTART TELNET
            If telnetNeedsRestart = True And telnetEnabled = True Then
                commStateTelnet = False
                lblTelnetInfo.Text = "Telnet: " & telnethost & ":" & telnetport
                writeConnStatus("", "Initializing telnet cluster", "Telnet")
                lblTelnetInfo.Visible = True

                Logger.WriteDebug("Form1: initApp() re(start) Telnet", 0)
                TelnetCluster = New TelnetCluster
                TelnetCluster.Start()
            End If

            'Receive UDP
            If RUDPEnabled = True Then
                writeConnStatus("", "", "UDPReceive")
                startUDPListener()
            End If

            'db
            Logger.WriteDebug("Form1: initApp() SQLite enabled", 0)
            ' The handlers are added only when the logger is created, so calling initApp again
            ' does not attach them twice and raise OnQSOInserted or OnQSOUpdated more than once.
            If dbLogger Is Nothing Then
                Logger.WriteDebug("Form1: initApp() creating dbLogger from SQLiteLogger", 0)
                dbLogger = New SQLiteLogger()

                ' methods that Form1 will handle when an event is raised:
                AddHandler dbLogger.QSOInserted, AddressOf OnQSOInserted
                AddHandler dbLogger.QSOUpdated, AddressOf OnQSOUpdated
            Else
                Logger.WriteDebug("Form1: initApp() reusing existing dbLogger instance", 0)
            End If

            Logger.WriteDebug("Form1: initApp() DONE! Ready for business.", 1)
        End If
    End Sub

    ''' <summary>
    ''' Copies the TCI address and port read from the ini; when either is empty, the TCI status
    ''' shows an error and no connection is attempted.
    ''' </summary>
    Private Sub connectToTCI()
        Dim ip As String = TCIIP
        Dim port As String = TCIPort

        Logger.WriteDebug("Form1: connectToTCI() read data from ini: ip=" & ip & " port=" & port, 0)

        If ip = "" Or port = "" Then
            writeConnStatus("error", "Missing ip/port. Please check settings!", "TCI")
            Exit Sub
        End If
        Logger.WriteDebug("Form1: connectToTCI() call TCI.openConnection()", 0)
        ' The port goes to OpenConnection as a string, just as it was read from the ini.
        TCI.OpenConnection(ip, port)
    End Sub

    ''' <summary>
    ''' Any exception from CloseConnection is swallowed, so stopAllConnections carries on with its
    ''' timers and tray icon even when the link is already gone.
    ''' </summary>
    Private Sub disconnectTCI()
        Try
            Logger.WriteDebug("Form1: disconnectTCI()", 0)
            TCI.CloseConnection()
        Catch ex As Exception
        End Try
    End Sub
End Class
