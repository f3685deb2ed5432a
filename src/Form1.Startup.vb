Imports System.IO

Partial Public Class Form1
    Inherits Form

#Region "class and jobs"

    Private Function GetTotalQsoCount() As Integer
        ' count from sqlite
        Dim count As Integer = dbLogger.GetTotalQsoCount()
        Return count
    End Function

    ''' <summary>
    ''' Meant to run off the UI thread; the list is only changed inside Invoke. Any failure,
    ''' including Invoke on a form without a handle, is only logged and leaves QsoList as it was.
    ''' </summary>
    Private Sub StartBackgroundLoad()
        Try
            Logger.WriteDebug("Form1: Background load of full QSO list started", 0) ' send to debug log
            Dim newQsoList As List(Of QSOEntry) = dbLogger.LoadAllQSOs_List(0)
            Logger.WriteDebug("Form1: Background load finished (" & newQsoList.Count & " QSOs)", 0) ' send to debug log
            ' Marshal result back to UI thread (form was created on main thread, Me.Invoke is safe)
            Me.Invoke(Sub()
                          ' Clear the QsoList
                          QsoList.Clear()
                          For Each qsodata As QSOEntry In newQsoList
                              QsoList.Add(qsodata)
                          Next
                          ' Raised on the UI thread after the list is fully refilled, so the
                          ' scroll handler sees every row.
                          RaiseEvent LogFullyLoaded()
                      End Sub)
        Catch ex As Exception
            Logger.WriteDebug("Form1: Background load error: " & ex.Message, 2) ' send to debug log
        End Try
    End Sub

    Public Class myUDPClass
        Private _UDPComm As Boolean

        Public Property UDPComm As Boolean
            Get
                Return _UDPComm
            End Get
            Set(value As Boolean)
                ' Setting the same value again does nothing; setUDPState is only called on a real
                ' change.
                If _UDPComm <> value Then
                    _UDPComm = value
                    OnUDPCommChanged()
                End If
            End Set
        End Property

        Private Sub OnUDPCommChanged()
            If _UDPComm = True Then
                Form1.setUDPState(True)
            Else
                Form1.setUDPState(False)
            End If
        End Sub

    End Class

#Region "QSO data class"

    Public Class LogData
        Private _callsign As String ' Callsign of the QSO
        Private _txfreq As Double ' TX Frequency in MHz
        Private _rxfreq As Double ' RX Frequency in MHz
        Private _qsodatetime As Date ' Date and time of the QSO
        Private _mode As String ' Mode used for the QSO (e.g. SSB, CW, etc.)
        Private _name As String ' Name of the operator worked
        Private _qth As String ' QTH of the operator worked
        Private _rstrec As String ' RST received by the operator
        Private _rstsent As String ' RST sent by the operator
        Private _guid As String ' GUID of the QSO (if available)
        Private _comment As String ' Comment for the QSO (if available)
        Private _antaz As String ' AntAZ to help the Compass (if available)
        Public Property DXCC As String = ""
        Public Property COUNTRY As String = ""
        Public Property CountrySource As String = ""

        ''' <summary>
        ''' Stored as given; only the getter returns upper case.
        ''' </summary>
        Public Property Callsign As String
            Get
                Return UCase(Me._callsign)
            End Get
            Set(value As String)
                Me._callsign = value
            End Set
        End Property

        Public Property TXFreq As Double
            Get
                Return Me._txfreq
            End Get
            Set(value As Double)
                Me._txfreq = value
            End Set
        End Property
        Public Property RXFreq As Double
            Get
                Return Me._rxfreq
            End Get
            Set(value As Double)
                Me._rxfreq = value
            End Set
        End Property

        Public Property Mode As String
            Get
                Return Me._mode
            End Get
            Set(value As String)
                Me._mode = value
            End Set
        End Property
        ''' <summary>
        ''' Band follows the TX frequency; BandRX follows the RX frequency.
        ''' </summary>
        Public ReadOnly Property Band As String
            Get
                Return helper.getBand(Me._txfreq)
            End Get
        End Property

        Public Property Name As String
            Get
                ' Name, Comment, QTH and AntAZ never return Nothing, only an empty string, while
                ' Mode, RST and GUID may.
                If Me._name Is Nothing Or String.IsNullOrEmpty(Me._name) Then
                    Return ""
                Else
                    Return Me._name
                End If
            End Get
            Set(value As String)
                Me._name = value
            End Set
        End Property
        Public Property Comment As String
            Get
                If Me._comment Is Nothing Or String.IsNullOrEmpty(Me._comment) Then
                    Return ""
                Else
                    Return Me._comment
                End If
            End Get
            Set(value As String)
                Me._comment = value
            End Set
        End Property

        Public Property QTH As String
            Get
                If Me._qth Is Nothing Or String.IsNullOrEmpty(Me._qth) Then
                    Return ""
                Else
                    Return Me._qth
                End If
            End Get
            Set(value As String)
                Me._qth = value
            End Set
        End Property

        Public Property RSTRec As String
            Get
                Return Me._rstrec
            End Get
            Set(value As String)
                Me._rstrec = value
            End Set
        End Property

        Public Property RSTSent As String
            Get
                Return Me._rstsent
            End Get
            Set(value As String)
                Me._rstsent = value
            End Set
        End Property
        Public Property QSODateTime As Date
            Get
                Return Me._qsodatetime
            End Get
            Set(value As Date)
                Me._qsodatetime = value
            End Set
        End Property
        ' frequency conversions and format for exports
        Public ReadOnly Property BandRX As String
            Get
                Return helper.getBand(Me._rxfreq)
            End Get
        End Property
        Public ReadOnly Property TXFreqAdif As String
            Get
                ' Dividing by 1000 gives MHz, so the stored value is in kHz; 14074 becomes
                ' "14.074000".
                Return (Me._txfreq / 1000).ToString("F6") ' convert to MHz and format as string with 6 decimal places -> ADIF
            End Get
        End Property
        Public ReadOnly Property RXFreqAdif As String
            Get
                Return (Me._rxfreq / 1000).ToString("F6") ' convert to MHz and format as string with 6 decimal places ADIF
            End Get
        End Property
        Public ReadOnly Property TXFreqXML As String
            Get
                ' Multiplying kHz by 100 gives units of 10 Hz; 14074 becomes "1407400". CInt
                ' throws OverflowException once the product passes Int32.MaxValue.
                Return CInt(Me._txfreq * 100.0).ToString ' convert to 10Hz and format as string -> XML
            End Get
        End Property
        Public ReadOnly Property RXFreqXML As String
            Get
                Return CInt(Me._rxfreq * 100.0).ToString ' convert to 10Hz and format as string -> XML
            End Get
        End Property
        Public ReadOnly Property DateStartAdif As String
            Get
                ' Formats the stored date and time as is, with no time zone conversion here.
                Return Me._qsodatetime.ToString("yyyyMMdd") ' format date in ADIF format
            End Get
        End Property
        Public ReadOnly Property TimeStartAdif As String
            Get
                ' HH gives 24-hour time, so 3 pm is "150000".
                Return Me._qsodatetime.ToString("HHmmss") ' format time in ADIF format
            End Get
        End Property
        Public ReadOnly Property XMLTimestamp As String
            Get
                Return Me._qsodatetime.ToString("yyyy-MM-dd HH:mm:ss") ' format time in XML format
            End Get
        End Property
        Public Property GUID As String
            Get
                Return Me._guid ' guid
            End Get
            Set(value As String)
                Me._guid = value
            End Set
        End Property
        Public Property AntAZ As String
            Get
                If Me._antaz Is Nothing Or String.IsNullOrEmpty(Me._antaz) Then
                    Return ""
                Else
                    Return Me._antaz
                End If ' AntAZ to help the Compass
            End Get
            Set(value As String)
                Me._antaz = value
            End Set
        End Property
    End Class

#End Region

#End Region

#Region "form"

    ' design elements

    Private Async Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Mono raises Load again when ShowInTaskbar remakes the window; the start runs only once.
        If mutex IsNot Nothing Then Exit Sub
        ' check if app is already running in this directory
        Dim appPath As String = Path.GetDirectoryName(Application.ExecutablePath)
        ' The name joins a hash of the program folder with the process name, so a copy started
        ' from another folder gets a different name and may run. The "Global\" prefix makes the
        ' name visible across all user sessions, not just this one.
        Dim mutexName As String = "Global\" & helper.GetMD5Hash(appPath) & "_" & Process.GetCurrentProcess().ProcessName
        Dim gotMutex As Boolean = False
        ' Passing True asks to own the mutex at once; gotMutex comes back False when another
        ' process already created it. The mutex must stay alive for the whole run, or a second
        ' copy in this folder could start.
        mutex = New Threading.Mutex(True, mutexName, gotMutex)

        If Not gotMutex Then
            MessageBox.Show("An instance of " & Application.ProductName & " is already running from this directory. Exiting now!")
            End
        End If

        Me.WindowState = FormWindowState.Minimized
        Me.Text = Application.ProductName & " by ZENRIDOR" & " - V " & Application.ProductVersion
        Me.tbCall.Font = CustomFont.GetInstance(13, FontStyle.Bold, "AnonymousPro") ' set Form entry font
        mini.tbCall.Font = CustomFont.GetInstance(11, FontStyle.Bold, "AnonymousPro") ' we need only one font load for both font sizes!
        Me.BackColor = Color.FromArgb(25, 35, 45)
        ' change backcolor of menustrip and contextmenustrip
        Me.MenuStrip1.BackColor = Color.FromArgb(50, 65, 75)
        Me.ContextMenuStripGridRow.BackColor = Color.FromArgb(50, 65, 75)
        Me.ToolStripMenuItemSendSpot.BackColor = Color.FromArgb(50, 65, 75)
        Me.ToolStripMenuItemDeleteQSO.BackColor = Color.FromArgb(50, 65, 75)
        ' DEBUG ((small x rot! (light on) and large X, green -> running! )
        tray.Icon = My.Resources.twigger_offline

        ' set QsoSource datasource (bindingsource) to QsList data
        QsoSource.DataSource = QsoList ' used for the datagridview and the filter
        ' configure datagridview to show only specific columns
        ' Attach designer-generated data to grid (Designer sets autogenerated columns,
        ' but not column definitions). Configure columns once here.
        DataGridViewLog.DataSource = QsoSource
        ConfigureDataGridView()
        ' Sort the datagridview when the bindingsource has finished loading the data. This is to
        ' prevent repeatedly sorting during addition of items.
        AddHandler DataGridViewLog.DataBindingComplete, AddressOf DataGridViewLog_DataBindingComplete

        ' add event to scroll to target Qso
        AddHandler LogFullyLoaded, Sub()
                                       ' A scrollTargetId of 0 or less means no row is waiting to
                                       ' be scrolled to.
                                       If scrollTargetId > 0 Then
                                           ScrollToQSO()
                                       End If
                                   End Sub

        ' apply dark mode to form
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)

        ' track restart of telnet and tci
        restartTCI = True
        telnetNeedsRestart = True
        ' settings file for twigger
        currdir = Application.StartupPath
        inifile = currdir & "\" & Application.ProductName & ".ini"
        checkINIExists(inifile)
        'set debug from ini
        If INI_ReadValueFromFile("Misc", "Debug", "", inifile) = "1" Then
            debugLog = True
            consoleout.Show()
            Logger.DebugEnabled = True
            Logger.DebugConsole = True
            Logger.WriteDebug("Form1: Load() Start Debug", 0)
            Logger.WriteDebug("Form1: Load() Version: " & Application.ProductVersion, 0)
        Else
            debugLog = False
            Logger.DebugEnabled = False
            Logger.DebugConsole = False
            consoleout.Hide()
        End If
        ' Update the ini file with the current version
        INI_WriteValueToFile("General", "Version", Application.ProductVersion, inifile)

        ' ******** window resize now in subroutine ******
        Logger.WriteDebug("Form1: Load() restoring window position", 0)
        Me.tray.Visible = True

        ' ToolTips
        ToolTip1.SetToolTip(Me.tbCall, "ENTER to save QSO, Tab to query QRZ.com (if enabled)")
        ToolTip1.SetToolTip(Me.pbTimePlay, "Click to start auto time")
        ToolTip1.SetToolTip(Me.pbTimeStop, "Click to stopp auto time")
        ToolTip1.SetToolTip(Me.pbClear, "Click to clear qso-entry fields")
        ToolTip1.SetToolTip(Me.LblSpotted, "Click to clear")
        ToolTip1.SetToolTip(Me.tbRSTRec, "use up/down or scroll to change")
        ToolTip1.SetToolTip(Me.tbRSTSent, "use up/down or scroll to change")

        ' restore position of window
        RestorePosition(Me, Application.ProductName)

        ' initApp runs only when the settings file was loaded.
        If iniLoaded Then
            initApp()

        End If

        ' Awaited so the grid is filled before the migration prompt and dialog below can appear.
        Await ReadSQLiteAndDisplayInGrid(0)

        ' call after init and show from

        updater.CheckVersionAsync() ' update check and new build download

        ' init some vars
        isSyncing = False ' we start with no sync
        tbRSTRec.Text = "59"
        tbRSTSent.Text = "59"
        currentReportIndexSent = 8 ' Default to 599
        currentReportIndexRvd = 8 ' Default to 599

        ' load country data and init helper once (reduces per-row work)
        Me.countryData = LoadCountryDataFromFile()
        ' Country data is loaded once here, before the helper that uses it is initialized.
        Call helper.Initialize(Me.countryData)


        ' check if data migration is needed
        If IsDataMigrated = False Then
            Logger.WriteDebug("Form1 - Load. Starting data migration", 0) ' send to debug log
            If Directory.Exists(adifpath) Then
                ' Only top-level files named Twigger_*.adi are offered; subfolders are not
                ' searched.
                Dim files() As String = Directory.GetFiles(adifpath, "Twigger_*.adi")
                ' AndAlso keeps the question from showing when no files were found.
                If files.Length > 0 AndAlso
                MessageBox.Show($"Found {files.Length} ADIF file(s). Do you want to import them into the database?",
                                "ADIF Import", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim importForm As New Import(dbLogger) With {
                        .StartPosition = FormStartPosition.CenterParent
                    }
                    ' Files are handed over before ShowDialog, which blocks until the import
                    ' window closes.
                    importForm.PreloadAdifFiles(files)
                    importForm.ShowDialog(Me)
                    For Each file As String In files
                        Logger.WriteDebug($"Form1 - Load. data migration. preloading {file} into importer", 0) ' send to debug log
                    Next
                End If
            Else
                Logger.WriteDebug($"Form1 - Load. data migration. adifpath {adifpath} does not exist", 2) ' send to debug log
            End If
            ' The flag is written whether the user imported, declined, found no files or had no
            ' folder, so the offer appears at most once.
            INI_WriteValueToFile("General", "IsDataMigrated", "1", inifile)
        Else
            Logger.WriteDebug("Form1 - Load. data migration already done", 0) ' send to debug log
        End If

    End Sub

    ''' <summary>
    ''' Each tick restarts the listener while the socket is open and the listener is marked stopped.
    ''' Both conditions are checked on every tick, since And does not short-circuit.
    ''' </summary>
    Private Async Sub ListenerWatchDog_Tick(sender As Object, e As EventArgs) Handles ListenerWatchDog.Tick

        ' Increment watchdog ticks on each timer tick
        watchDogTicks += 1

        ' If TCI listener is desired but not running, start TCI (StartTCI will start the websocket)
        If TCI.getWSState() = Net.WebSockets.WebSocketState.Open And _
                TCI.listenerRunning = False Then
            Logger.WriteDebug("Form1: ListenerWatchDog() TCI websocket open! (re)starting Listener", 0)
            Await TCI.StartListen()
        End If
    End Sub


#End Region

End Class
