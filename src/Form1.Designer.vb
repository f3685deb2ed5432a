Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.LblRadioStatus = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblVFOA = New System.Windows.Forms.Label()
        Me.LblVFOB = New System.Windows.Forms.Label()
        Me.tray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItemSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemMini = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOnTop = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListenerWatchDog = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbCall = New System.Windows.Forms.TextBox()
        Me.dtQSODateTime = New System.Windows.Forms.DateTimePicker()
        Me.TimerQSOTime = New System.Windows.Forms.Timer(Me.components)
        Me.LabelDate = New System.Windows.Forms.Label()
        Me.LabelTime = New System.Windows.Forms.Label()
        Me.DataGridViewLog = New System.Windows.Forms.DataGridView()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.lblSplit = New System.Windows.Forms.Label()
        Me.lblTXFreq = New System.Windows.Forms.Label()
        Me.lblRXFreq = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbRSTRec = New System.Windows.Forms.TextBox()
        Me.tbRSTSent = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.TimerMsg = New System.Windows.Forms.Timer(Me.components)
        Me.lblLoadedAdifFile = New System.Windows.Forms.Label()
        Me.lblUDPinfo = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LblMsgCounter = New System.Windows.Forms.Label()
        Me.pbTimePlay = New System.Windows.Forms.PictureBox()
        Me.pbTimeStop = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbQTH = New System.Windows.Forms.TextBox()
        Me.pbClear = New System.Windows.Forms.PictureBox()
        Me.TimerReconnectTelnet = New System.Windows.Forms.Timer(Me.components)
        Me.lblTelnetInfo = New System.Windows.Forms.Label()
        Me.lblSendSpot = New System.Windows.Forms.Label()
        Me.searchTimer = New System.Windows.Forms.Timer(Me.components)
        Me.LblQSOCount = New System.Windows.Forms.Label()
        Me.LblSpotted = New System.Windows.Forms.Label()
        Me.ContextMenuStripGridRow = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemEditQSO = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSendSpot = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemDeleteQSO = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tbComment = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tbAzimuth = New System.Windows.Forms.TextBox()
        Me.lblBtnPSTGo = New System.Windows.Forms.Label()
        Me.lblUDPReceive = New System.Windows.Forms.Label()
        Me.lblQRZcom = New System.Windows.Forms.Label()
        Me.lblCountryCount = New System.Windows.Forms.Label()
        Me.tbLocator = New System.Windows.Forms.TextBox()
        Me.pbDonate = New System.Windows.Forms.PictureBox()
        Me.lblPrevQSO = New System.Windows.Forms.Label()
        Me.LblCallsign = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.DataGridViewLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTimePlay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTimeStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbClear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripGridRow.SuspendLayout()
        CType(Me.pbDonate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblRadioStatus
        '
        Me.LblRadioStatus.AutoSize = True
        Me.LblRadioStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRadioStatus.ForeColor = System.Drawing.Color.Gainsboro
        Me.LblRadioStatus.Location = New System.Drawing.Point(89, 71)
        Me.LblRadioStatus.Name = "LblRadioStatus"
        Me.LblRadioStatus.Size = New System.Drawing.Size(26, 16)
        Me.LblRadioStatus.TabIndex = 28
        Me.LblRadioStatus.Text = "- - -"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label3.Location = New System.Drawing.Point(4, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 16)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Status"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label5.Location = New System.Drawing.Point(4, 29)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(25, 16)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "TX"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label6.Location = New System.Drawing.Point(4, 49)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 16)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "RX"
        '
        'LblVFOA
        '
        Me.LblVFOA.Font = New System.Drawing.Font("Consolas", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVFOA.ForeColor = System.Drawing.Color.Gainsboro
        Me.LblVFOA.Location = New System.Drawing.Point(625, 423)
        Me.LblVFOA.Name = "LblVFOA"
        Me.LblVFOA.Size = New System.Drawing.Size(128, 18)
        Me.LblVFOA.TabIndex = 23
        Me.LblVFOA.Text = "0.000"
        Me.LblVFOA.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.LblVFOA.Visible = False
        '
        'LblVFOB
        '
        Me.LblVFOB.Font = New System.Drawing.Font("Consolas", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVFOB.ForeColor = System.Drawing.Color.Gainsboro
        Me.LblVFOB.Location = New System.Drawing.Point(432, 423)
        Me.LblVFOB.Name = "LblVFOB"
        Me.LblVFOB.Size = New System.Drawing.Size(128, 18)
        Me.LblVFOB.TabIndex = 24
        Me.LblVFOB.Text = "0.000"
        Me.LblVFOB.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.LblVFOB.Visible = False
        '
        'tray
        '
        Me.tray.Icon = CType(resources.GetObject("tray.Icon"), System.Drawing.Icon)
        Me.tray.Text = "test"
        Me.tray.Visible = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.DarkCyan
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemSetup, Me.ToolStripMenuItemExport, Me.ToolStripMenuItemImport, Me.ToolStripMenuItemMini, Me.ToolStripMenuItemOnTop, Me.ToolStripMenuItemExit, Me.ToolStripMenuItemAbout})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(650, 24)
        Me.MenuStrip1.TabIndex = 29
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItemSetup
        '
        Me.ToolStripMenuItemSetup.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemSetup.Name = "ToolStripMenuItemSetup"
        Me.ToolStripMenuItemSetup.Size = New System.Drawing.Size(49, 20)
        Me.ToolStripMenuItemSetup.Text = "Setup"
        '
        'ToolStripMenuItemExport
        '
        Me.ToolStripMenuItemExport.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemExport.Name = "ToolStripMenuItemExport"
        Me.ToolStripMenuItemExport.Size = New System.Drawing.Size(53, 20)
        Me.ToolStripMenuItemExport.Text = "Export"
        '
        'ToolStripMenuItemImport
        '
        Me.ToolStripMenuItemImport.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemImport.Name = "ToolStripMenuItemImport"
        Me.ToolStripMenuItemImport.Size = New System.Drawing.Size(55, 20)
        Me.ToolStripMenuItemImport.Text = "Import"
        '
        'ToolStripMenuItemMini
        '
        Me.ToolStripMenuItemMini.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemMini.Name = "ToolStripMenuItemMini"
        Me.ToolStripMenuItemMini.Size = New System.Drawing.Size(43, 20)
        Me.ToolStripMenuItemMini.Text = "Mini"
        '
        'ToolStripMenuItemOnTop
        '
        Me.ToolStripMenuItemOnTop.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemOnTop.Name = "ToolStripMenuItemOnTop"
        Me.ToolStripMenuItemOnTop.Size = New System.Drawing.Size(57, 20)
        Me.ToolStripMenuItemOnTop.Text = "On Top"
        '
        'ToolStripMenuItemExit
        '
        Me.ToolStripMenuItemExit.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemExit.Name = "ToolStripMenuItemExit"
        Me.ToolStripMenuItemExit.Size = New System.Drawing.Size(38, 20)
        Me.ToolStripMenuItemExit.Text = "Exit"
        '
        'ToolStripMenuItemAbout
        '
        Me.ToolStripMenuItemAbout.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemAbout.Name = "ToolStripMenuItemAbout"
        Me.ToolStripMenuItemAbout.Size = New System.Drawing.Size(52, 20)
        Me.ToolStripMenuItemAbout.Text = "About"
        '
        'ListenerWatchDog
        '
        Me.ListenerWatchDog.Interval = 500
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 17)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Call"
        '
        'tbCall
        '
        Me.tbCall.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCall.Location = New System.Drawing.Point(69, 99)
        Me.tbCall.MaxLength = 16
        Me.tbCall.Name = "tbCall"
        Me.tbCall.Size = New System.Drawing.Size(138, 26)
        Me.tbCall.TabIndex = 1
        '
        'dtQSODateTime
        '
        Me.dtQSODateTime.CustomFormat = "yyyy-MM-dd HH:mm:ss"
        Me.dtQSODateTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtQSODateTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtQSODateTime.Location = New System.Drawing.Point(418, 122)
        Me.dtQSODateTime.Name = "dtQSODateTime"
        Me.dtQSODateTime.ShowUpDown = True
        Me.dtQSODateTime.Size = New System.Drawing.Size(171, 24)
        Me.dtQSODateTime.TabIndex = 32
        Me.dtQSODateTime.TabStop = False
        '
        'TimerQSOTime
        '
        Me.TimerQSOTime.Interval = 1000
        '
        'LabelDate
        '
        Me.LabelDate.AutoSize = True
        Me.LabelDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDate.Location = New System.Drawing.Point(331, 126)
        Me.LabelDate.Name = "LabelDate"
        Me.LabelDate.Size = New System.Drawing.Size(38, 17)
        Me.LabelDate.TabIndex = 33
        Me.LabelDate.Text = "Date"
        '
        'LabelTime
        '
        Me.LabelTime.AutoSize = True
        Me.LabelTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTime.ForeColor = System.Drawing.Color.Gray
        Me.LabelTime.Location = New System.Drawing.Point(268, 126)
        Me.LabelTime.Name = "LabelTime"
        Me.LabelTime.Size = New System.Drawing.Size(39, 17)
        Me.LabelTime.TabIndex = 34
        Me.LabelTime.Text = "Time"
        '
        'DataGridViewLog
        '
        Me.DataGridViewLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewLog.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader
        Me.DataGridViewLog.BackgroundColor = System.Drawing.Color.DarkSlateGray
        Me.DataGridViewLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Gainsboro
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.OliveDrab
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewLog.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewLog.Location = New System.Drawing.Point(7, 195)
        Me.DataGridViewLog.Name = "DataGridViewLog"
        Me.DataGridViewLog.Size = New System.Drawing.Size(637, 127)
        Me.DataGridViewLog.TabIndex = 37
        Me.DataGridViewLog.TabStop = False
        '
        'lblMode
        '
        Me.lblMode.BackColor = System.Drawing.Color.Teal
        Me.lblMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(224, 38)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(48, 22)
        Me.lblMode.TabIndex = 38
        Me.lblMode.Text = "Mode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSplit
        '
        Me.lblSplit.BackColor = System.Drawing.Color.DimGray
        Me.lblSplit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplit.Location = New System.Drawing.Point(277, 38)
        Me.lblSplit.Name = "lblSplit"
        Me.lblSplit.Size = New System.Drawing.Size(48, 22)
        Me.lblSplit.TabIndex = 39
        Me.lblSplit.Text = "SPLIT"
        Me.lblSplit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTXFreq
        '
        Me.lblTXFreq.Font = New System.Drawing.Font("Consolas", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTXFreq.ForeColor = System.Drawing.Color.Gainsboro
        Me.lblTXFreq.Location = New System.Drawing.Point(88, 31)
        Me.lblTXFreq.Name = "lblTXFreq"
        Me.lblTXFreq.Size = New System.Drawing.Size(128, 18)
        Me.lblTXFreq.TabIndex = 45
        Me.lblTXFreq.Text = "0.000"
        Me.lblTXFreq.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRXFreq
        '
        Me.lblRXFreq.Font = New System.Drawing.Font("Consolas", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRXFreq.ForeColor = System.Drawing.Color.Gainsboro
        Me.lblRXFreq.Location = New System.Drawing.Point(88, 49)
        Me.lblRXFreq.Name = "lblRXFreq"
        Me.lblRXFreq.Size = New System.Drawing.Size(128, 18)
        Me.lblRXFreq.TabIndex = 46
        Me.lblRXFreq.Text = "0.000"
        Me.lblRXFreq.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(141, 130)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 17)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "RST Rvd"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(61, 17)
        Me.Label4.TabIndex = 48
        Me.Label4.Text = "RST Snt"
        '
        'tbRSTRec
        '
        Me.tbRSTRec.Location = New System.Drawing.Point(206, 130)
        Me.tbRSTRec.Name = "tbRSTRec"
        Me.tbRSTRec.Size = New System.Drawing.Size(49, 20)
        Me.tbRSTRec.TabIndex = 3
        '
        'tbRSTSent
        '
        Me.tbRSTSent.Location = New System.Drawing.Point(69, 130)
        Me.tbRSTSent.Name = "tbRSTSent"
        Me.tbRSTSent.Size = New System.Drawing.Size(59, 20)
        Me.tbRSTSent.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(219, 100)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(22, 22)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 49
        Me.PictureBox1.TabStop = False
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(8, 178)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(178, 17)
        Me.lblMsg.TabIndex = 50
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMsg.Visible = False
        '
        'TimerMsg
        '
        Me.TimerMsg.Interval = 1000
        '
        'lblLoadedAdifFile
        '
        Me.lblLoadedAdifFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLoadedAdifFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLoadedAdifFile.Location = New System.Drawing.Point(128, 328)
        Me.lblLoadedAdifFile.Name = "lblLoadedAdifFile"
        Me.lblLoadedAdifFile.Size = New System.Drawing.Size(516, 23)
        Me.lblLoadedAdifFile.TabIndex = 52
        Me.lblLoadedAdifFile.Text = "- - -"
        Me.lblLoadedAdifFile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUDPinfo
        '
        Me.lblUDPinfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUDPinfo.AutoSize = True
        Me.lblUDPinfo.Location = New System.Drawing.Point(332, 34)
        Me.lblUDPinfo.Name = "lblUDPinfo"
        Me.lblUDPinfo.Size = New System.Drawing.Size(51, 13)
        Me.lblUDPinfo.TabIndex = 53
        Me.lblUDPinfo.Text = "UDP Info"
        Me.lblUDPinfo.Visible = False
        '
        'LblMsgCounter
        '
        Me.LblMsgCounter.AutoSize = True
        Me.LblMsgCounter.Location = New System.Drawing.Point(169, 179)
        Me.LblMsgCounter.Name = "LblMsgCounter"
        Me.LblMsgCounter.Size = New System.Drawing.Size(0, 13)
        Me.LblMsgCounter.TabIndex = 54
        '
        'pbTimePlay
        '
        Me.pbTimePlay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbTimePlay.Image = CType(resources.GetObject("pbTimePlay.Image"), System.Drawing.Image)
        Me.pbTimePlay.Location = New System.Drawing.Point(324, 98)
        Me.pbTimePlay.Name = "pbTimePlay"
        Me.pbTimePlay.Size = New System.Drawing.Size(24, 23)
        Me.pbTimePlay.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbTimePlay.TabIndex = 55
        Me.pbTimePlay.TabStop = False
        '
        'pbTimeStop
        '
        Me.pbTimeStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbTimeStop.Image = CType(resources.GetObject("pbTimeStop.Image"), System.Drawing.Image)
        Me.pbTimeStop.Location = New System.Drawing.Point(293, 98)
        Me.pbTimeStop.Name = "pbTimeStop"
        Me.pbTimeStop.Size = New System.Drawing.Size(24, 23)
        Me.pbTimeStop.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbTimeStop.TabIndex = 56
        Me.pbTimeStop.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 156)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(45, 17)
        Me.Label7.TabIndex = 57
        Me.Label7.Text = "Name"
        '
        'tbName
        '
        Me.tbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbName.Location = New System.Drawing.Point(55, 155)
        Me.tbName.MaximumSize = New System.Drawing.Size(192, 20)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(100, 20)
        Me.tbName.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(418, 156)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(38, 17)
        Me.Label8.TabIndex = 59
        Me.Label8.Text = "QTH"
        '
        'tbQTH
        '
        Me.tbQTH.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbQTH.Location = New System.Drawing.Point(458, 157)
        Me.tbQTH.Name = "tbQTH"
        Me.tbQTH.Size = New System.Drawing.Size(131, 20)
        Me.tbQTH.TabIndex = 6
        '
        'pbClear
        '
        Me.pbClear.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbClear.Image = CType(resources.GetObject("pbClear.Image"), System.Drawing.Image)
        Me.pbClear.Location = New System.Drawing.Point(249, 99)
        Me.pbClear.Name = "pbClear"
        Me.pbClear.Size = New System.Drawing.Size(22, 22)
        Me.pbClear.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbClear.TabIndex = 62
        Me.pbClear.TabStop = False
        '
        'TimerReconnectTelnet
        '
        Me.TimerReconnectTelnet.Interval = 5000
        '
        'lblTelnetInfo
        '
        Me.lblTelnetInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTelnetInfo.AutoSize = True
        Me.lblTelnetInfo.Location = New System.Drawing.Point(332, 52)
        Me.lblTelnetInfo.Name = "lblTelnetInfo"
        Me.lblTelnetInfo.Size = New System.Drawing.Size(58, 13)
        Me.lblTelnetInfo.TabIndex = 63
        Me.lblTelnetInfo.Text = "Telnet Info"
        Me.lblTelnetInfo.Visible = False
        '
        'lblSendSpot
        '
        Me.lblSendSpot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSendSpot.BackColor = System.Drawing.Color.SeaGreen
        Me.lblSendSpot.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSendSpot.Location = New System.Drawing.Point(570, 52)
        Me.lblSendSpot.Name = "lblSendSpot"
        Me.lblSendSpot.Size = New System.Drawing.Size(53, 15)
        Me.lblSendSpot.TabIndex = 64
        Me.lblSendSpot.Text = "send spot"
        Me.lblSendSpot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSendSpot.Visible = False
        '
        'searchTimer
        '
        Me.searchTimer.Interval = 1000
        '
        'LblQSOCount
        '
        Me.LblQSOCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblQSOCount.BackColor = System.Drawing.Color.Transparent
        Me.LblQSOCount.Location = New System.Drawing.Point(520, 179)
        Me.LblQSOCount.Name = "LblQSOCount"
        Me.LblQSOCount.Size = New System.Drawing.Size(100, 16)
        Me.LblQSOCount.TabIndex = 65
        Me.LblQSOCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSpotted
        '
        Me.LblSpotted.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblSpotted.BackColor = System.Drawing.Color.Transparent
        Me.LblSpotted.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSpotted.ForeColor = System.Drawing.Color.Magenta
        Me.LblSpotted.Location = New System.Drawing.Point(280, 71)
        Me.LblSpotted.Name = "LblSpotted"
        Me.LblSpotted.Size = New System.Drawing.Size(343, 16)
        Me.LblSpotted.TabIndex = 66
        Me.LblSpotted.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ContextMenuStripGridRow
        '
        Me.ContextMenuStripGridRow.BackColor = System.Drawing.Color.DarkCyan
        Me.ContextMenuStripGridRow.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.ContextMenuStripGridRow.ImageScalingSize = New System.Drawing.Size(1, 1)
        Me.ContextMenuStripGridRow.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemEditQSO, Me.ToolStripMenuItemSendSpot, Me.ToolStripMenuItemDeleteQSO})
        Me.ContextMenuStripGridRow.Name = "ContextMenuStripGridRow"
        Me.ContextMenuStripGridRow.ShowImageMargin = False
        Me.ContextMenuStripGridRow.Size = New System.Drawing.Size(124, 76)
        '
        'ToolStripMenuItemEditQSO
        '
        Me.ToolStripMenuItemEditQSO.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemEditQSO.Name = "ToolStripMenuItemEditQSO"
        Me.ToolStripMenuItemEditQSO.Size = New System.Drawing.Size(123, 24)
        Me.ToolStripMenuItemEditQSO.Text = "edit QSO"
        '
        'ToolStripMenuItemSendSpot
        '
        Me.ToolStripMenuItemSendSpot.BackColor = System.Drawing.Color.DarkCyan
        Me.ToolStripMenuItemSendSpot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripMenuItemSendSpot.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemSendSpot.Name = "ToolStripMenuItemSendSpot"
        Me.ToolStripMenuItemSendSpot.Size = New System.Drawing.Size(123, 24)
        Me.ToolStripMenuItemSendSpot.Text = "send spot"
        '
        'ToolStripMenuItemDeleteQSO
        '
        Me.ToolStripMenuItemDeleteQSO.BackColor = System.Drawing.Color.DarkCyan
        Me.ToolStripMenuItemDeleteQSO.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripMenuItemDeleteQSO.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ToolStripMenuItemDeleteQSO.Name = "ToolStripMenuItemDeleteQSO"
        Me.ToolStripMenuItemDeleteQSO.Size = New System.Drawing.Size(123, 24)
        Me.ToolStripMenuItemDeleteQSO.Text = "delete QSO"
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(187, 174)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 17)
        Me.Label9.TabIndex = 67
        Me.Label9.Text = "Comment"
        '
        'tbComment
        '
        Me.tbComment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbComment.Location = New System.Drawing.Point(254, 155)
        Me.tbComment.Multiline = True
        Me.tbComment.Name = "tbComment"
        Me.tbComment.Size = New System.Drawing.Size(156, 38)
        Me.tbComment.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(398, 100)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(21, 13)
        Me.Label10.TabIndex = 70
        Me.Label10.Text = "AZ"
        '
        'tbAzimuth
        '
        Me.tbAzimuth.BackColor = System.Drawing.Color.Black
        Me.tbAzimuth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbAzimuth.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbAzimuth.ForeColor = System.Drawing.Color.Yellow
        Me.tbAzimuth.Location = New System.Drawing.Point(422, 98)
        Me.tbAzimuth.Name = "tbAzimuth"
        Me.tbAzimuth.Size = New System.Drawing.Size(40, 17)
        Me.tbAzimuth.TabIndex = 71
        Me.tbAzimuth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBtnPSTGo
        '
        Me.lblBtnPSTGo.BackColor = System.Drawing.Color.SeaGreen
        Me.lblBtnPSTGo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblBtnPSTGo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBtnPSTGo.Location = New System.Drawing.Point(463, 97)
        Me.lblBtnPSTGo.Name = "lblBtnPSTGo"
        Me.lblBtnPSTGo.Size = New System.Drawing.Size(25, 19)
        Me.lblBtnPSTGo.TabIndex = 72
        Me.lblBtnPSTGo.Text = "go"
        '
        'lblUDPReceive
        '
        Me.lblUDPReceive.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUDPReceive.AutoSize = True
        Me.lblUDPReceive.Location = New System.Drawing.Point(486, 34)
        Me.lblUDPReceive.Name = "lblUDPReceive"
        Me.lblUDPReceive.Size = New System.Drawing.Size(80, 13)
        Me.lblUDPReceive.TabIndex = 73
        Me.lblUDPReceive.Text = "lblUDPReceive"
        Me.lblUDPReceive.Visible = False
        '
        'lblQRZcom
        '
        Me.lblQRZcom.AutoSize = True
        Me.lblQRZcom.BackColor = System.Drawing.Color.DimGray
        Me.lblQRZcom.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQRZcom.Location = New System.Drawing.Point(7, 115)
        Me.lblQRZcom.Name = "lblQRZcom"
        Me.lblQRZcom.Size = New System.Drawing.Size(43, 13)
        Me.lblQRZcom.TabIndex = 79
        Me.lblQRZcom.Text = "qrz.com"
        Me.lblQRZcom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCountryCount
        '
        Me.lblCountryCount.AutoSize = True
        Me.lblCountryCount.Location = New System.Drawing.Point(499, 73)
        Me.lblCountryCount.Name = "lblCountryCount"
        Me.lblCountryCount.Size = New System.Drawing.Size(45, 13)
        Me.lblCountryCount.TabIndex = 80
        Me.lblCountryCount.Text = "Label11"
        '
        'tbLocator
        '
        Me.tbLocator.Location = New System.Drawing.Point(388, 328)
        Me.tbLocator.Name = "tbLocator"
        Me.tbLocator.Size = New System.Drawing.Size(100, 20)
        Me.tbLocator.TabIndex = 81
        Me.tbLocator.Visible = False
        '
        'pbDonate
        '
        Me.pbDonate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbDonate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbDonate.Image = CType(resources.GetObject("pbDonate.Image"), System.Drawing.Image)
        Me.pbDonate.Location = New System.Drawing.Point(507, 97)
        Me.pbDonate.Name = "pbDonate"
        Me.pbDonate.Size = New System.Drawing.Size(116, 20)
        Me.pbDonate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbDonate.TabIndex = 142
        Me.pbDonate.TabStop = False
        '
        'lblPrevQSO
        '
        Me.lblPrevQSO.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblPrevQSO.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.lblPrevQSO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrevQSO.ForeColor = System.Drawing.Color.DarkGray
        Me.lblPrevQSO.Location = New System.Drawing.Point(69, 99)
        Me.lblPrevQSO.Name = "lblPrevQSO"
        Me.lblPrevQSO.Size = New System.Drawing.Size(138, 26)
        Me.lblPrevQSO.TabIndex = 143
        Me.lblPrevQSO.Visible = False
        '
        'LblCallsign
        '
        Me.LblCallsign.BackColor = System.Drawing.Color.Transparent
        Me.LblCallsign.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCallsign.ForeColor = System.Drawing.Color.MediumSeaGreen
        Me.LblCallsign.Location = New System.Drawing.Point(507, 96)
        Me.LblCallsign.Name = "LblCallsign"
        Me.LblCallsign.Size = New System.Drawing.Size(116, 19)
        Me.LblCallsign.TabIndex = 144
        Me.LblCallsign.Text = "LblCallsign"
        Me.LblCallsign.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblCallsign.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSlateGray
        Me.ClientSize = New System.Drawing.Size(650, 360)
        Me.Controls.Add(Me.LblCallsign)
        Me.Controls.Add(Me.lblPrevQSO)
        Me.Controls.Add(Me.pbDonate)
        Me.Controls.Add(Me.tbLocator)
        Me.Controls.Add(Me.lblCountryCount)
        Me.Controls.Add(Me.lblQRZcom)
        Me.Controls.Add(Me.lblUDPReceive)
        Me.Controls.Add(Me.lblBtnPSTGo)
        Me.Controls.Add(Me.tbAzimuth)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.tbComment)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.LblRadioStatus)
        Me.Controls.Add(Me.LblSpotted)
        Me.Controls.Add(Me.LblQSOCount)
        Me.Controls.Add(Me.lblSendSpot)
        Me.Controls.Add(Me.lblTelnetInfo)
        Me.Controls.Add(Me.pbClear)
        Me.Controls.Add(Me.tbQTH)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.tbName)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.pbTimeStop)
        Me.Controls.Add(Me.pbTimePlay)
        Me.Controls.Add(Me.LblMsgCounter)
        Me.Controls.Add(Me.lblUDPinfo)
        Me.Controls.Add(Me.lblLoadedAdifFile)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.tbRSTSent)
        Me.Controls.Add(Me.tbRSTRec)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblRXFreq)
        Me.Controls.Add(Me.lblTXFreq)
        Me.Controls.Add(Me.lblSplit)
        Me.Controls.Add(Me.lblMode)
        Me.Controls.Add(Me.DataGridViewLog)
        Me.Controls.Add(Me.LabelTime)
        Me.Controls.Add(Me.LabelDate)
        Me.Controls.Add(Me.dtQSODateTime)
        Me.Controls.Add(Me.tbCall)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LblVFOA)
        Me.Controls.Add(Me.LblVFOB)
        Me.Controls.Add(Me.MenuStrip1)
        Me.ForeColor = System.Drawing.Color.Gainsboro
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(666, 350)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.DataGridViewLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTimePlay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTimeStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbClear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripGridRow.ResumeLayout(False)
        CType(Me.pbDonate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
