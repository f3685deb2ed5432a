<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class settings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(settings))
        Me.btnSave = New System.Windows.Forms.Button()
        Me.tbTCIPort = New System.Windows.Forms.TextBox()
        Me.tbTCIIP = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numTCIReceiverNr = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbCallsign = New System.Windows.Forms.TextBox()
        Me.cbEnableUDP = New System.Windows.Forms.CheckBox()
        Me.tbUDPPort = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbUDPIP = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.groupbox1 = New System.Windows.Forms.GroupBox()
        Me.cbAZPrevQSO = New System.Windows.Forms.CheckBox()
        Me.tbQRZPassword = New System.Windows.Forms.TextBox()
        Me.tbQRZUser = New System.Windows.Forms.TextBox()
        Me.cbQRZenabled = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cbEnableTelnet = New System.Windows.Forms.CheckBox()
        Me.tbTelnetUser = New System.Windows.Forms.TextBox()
        Me.tbTelnetPort = New System.Windows.Forms.TextBox()
        Me.tbSpotComments = New System.Windows.Forms.TextBox()
        Me.tbTelnetHost = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cbCommentMini = New System.Windows.Forms.CheckBox()
        Me.cbHideMain = New System.Windows.Forms.CheckBox()
        Me.cbLoadMini = New System.Windows.Forms.CheckBox()
        Me.cbHideOnClose = New System.Windows.Forms.CheckBox()
        Me.cbHideTaskbar = New System.Windows.Forms.CheckBox()
        Me.cbDebug = New System.Windows.Forms.CheckBox()
        Me.tbAdifPath = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.gbTCI = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.rbRadioConnOmniRig = New System.Windows.Forms.RadioButton()
        Me.rbRadioConnTCI = New System.Windows.Forms.RadioButton()
        Me.gbOmniRig = New System.Windows.Forms.GroupBox()
        Me.rbRig2 = New System.Windows.Forms.RadioButton()
        Me.rbRig1 = New System.Windows.Forms.RadioButton()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tbLocator = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.tbPSTPort = New System.Windows.Forms.TextBox()
        Me.tbPSTIP = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbEnablePST = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.tbUDPReceivePort = New System.Windows.Forms.TextBox()
        Me.tbUDPReceiveIP = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cbUDPReceive = New System.Windows.Forms.CheckBox()
        Me.cbQRZUpload = New System.Windows.Forms.CheckBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.tbQRZAPIKey = New System.Windows.Forms.TextBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.tbClublogPassword = New System.Windows.Forms.TextBox()
        Me.tbClublogEmail = New System.Windows.Forms.TextBox()
        Me.cbClublogEnabled = New System.Windows.Forms.CheckBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label23 = New System.Windows.Forms.Label()
        CType(Me.numTCIReceiverNr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupbox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbTCI.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.gbOmniRig.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.Black
        Me.btnSave.Location = New System.Drawing.Point(649, 599)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 28)
        Me.btnSave.TabIndex = 134
        Me.btnSave.Text = "save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'tbTCIPort
        '
        Me.tbTCIPort.ForeColor = System.Drawing.Color.Black
        Me.tbTCIPort.Location = New System.Drawing.Point(106, 38)
        Me.tbTCIPort.Name = "tbTCIPort"
        Me.tbTCIPort.Size = New System.Drawing.Size(100, 20)
        Me.tbTCIPort.TabIndex = 133
        Me.tbTCIPort.Text = "55001"
        '
        'tbTCIIP
        '
        Me.tbTCIIP.ForeColor = System.Drawing.Color.Black
        Me.tbTCIIP.Location = New System.Drawing.Point(106, 16)
        Me.tbTCIIP.Name = "tbTCIIP"
        Me.tbTCIIP.Size = New System.Drawing.Size(100, 20)
        Me.tbTCIIP.TabIndex = 132
        Me.tbTCIIP.Text = "127.0.0.1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label2.Location = New System.Drawing.Point(6, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 131
        Me.Label2.Text = "TCI Port"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label1.Location = New System.Drawing.Point(5, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 130
        Me.Label1.Text = "TCI IP"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label3.Location = New System.Drawing.Point(5, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 138
        Me.Label3.Text = "TCI Receiver Nr"
        '
        'numTCIReceiverNr
        '
        Me.numTCIReceiverNr.Location = New System.Drawing.Point(106, 61)
        Me.numTCIReceiverNr.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTCIReceiverNr.Name = "numTCIReceiverNr"
        Me.numTCIReceiverNr.Size = New System.Drawing.Size(40, 20)
        Me.numTCIReceiverNr.TabIndex = 139
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label4.Location = New System.Drawing.Point(5, 286)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(207, 26)
        Me.Label4.TabIndex = 140
        Me.Label4.Text = "Folder for ADIF" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(empty, if current application folder is used" &
    ")"
        '
        'tbCallsign
        '
        Me.tbCallsign.Location = New System.Drawing.Point(114, 216)
        Me.tbCallsign.Name = "tbCallsign"
        Me.tbCallsign.Size = New System.Drawing.Size(100, 20)
        Me.tbCallsign.TabIndex = 141
        '
        'cbEnableUDP
        '
        Me.cbEnableUDP.AutoSize = True
        Me.cbEnableUDP.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbEnableUDP.Location = New System.Drawing.Point(10, 35)
        Me.cbEnableUDP.Name = "cbEnableUDP"
        Me.cbEnableUDP.Size = New System.Drawing.Size(119, 17)
        Me.cbEnableUDP.TabIndex = 147
        Me.cbEnableUDP.Text = "enable UDP-Output"
        Me.cbEnableUDP.UseVisualStyleBackColor = True
        '
        'tbUDPPort
        '
        Me.tbUDPPort.Location = New System.Drawing.Point(94, 75)
        Me.tbUDPPort.Name = "tbUDPPort"
        Me.tbUDPPort.Size = New System.Drawing.Size(100, 20)
        Me.tbUDPPort.TabIndex = 146
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label5.Location = New System.Drawing.Point(10, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 13)
        Me.Label5.TabIndex = 145
        Me.Label5.Text = "UDP-Port"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label6.Location = New System.Drawing.Point(10, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 13)
        Me.Label6.TabIndex = 144
        Me.Label6.Text = "UDP IP"
        '
        'tbUDPIP
        '
        Me.tbUDPIP.Location = New System.Drawing.Point(94, 53)
        Me.tbUDPIP.Name = "tbUDPIP"
        Me.tbUDPIP.Size = New System.Drawing.Size(100, 20)
        Me.tbUDPIP.TabIndex = 148
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label7.Location = New System.Drawing.Point(10, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 149
        Me.Label7.Text = "User"
        '
        'groupbox1
        '
        Me.groupbox1.Controls.Add(Me.PictureBox4)
        Me.groupbox1.Controls.Add(Me.PictureBox3)
        Me.groupbox1.Controls.Add(Me.tbQRZAPIKey)
        Me.groupbox1.Controls.Add(Me.Label22)
        Me.groupbox1.Controls.Add(Me.cbQRZUpload)
        Me.groupbox1.Controls.Add(Me.cbAZPrevQSO)
        Me.groupbox1.Controls.Add(Me.tbQRZPassword)
        Me.groupbox1.Controls.Add(Me.tbQRZUser)
        Me.groupbox1.Controls.Add(Me.cbQRZenabled)
        Me.groupbox1.Controls.Add(Me.Label8)
        Me.groupbox1.Controls.Add(Me.Label7)
        Me.groupbox1.ForeColor = System.Drawing.Color.Wheat
        Me.groupbox1.Location = New System.Drawing.Point(260, 115)
        Me.groupbox1.Name = "groupbox1"
        Me.groupbox1.Size = New System.Drawing.Size(212, 189)
        Me.groupbox1.TabIndex = 150
        Me.groupbox1.TabStop = False
        Me.groupbox1.Text = "QRZ.com"
        '
        'cbAZPrevQSO
        '
        Me.cbAZPrevQSO.AutoSize = True
        Me.cbAZPrevQSO.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbAZPrevQSO.Location = New System.Drawing.Point(10, 97)
        Me.cbAZPrevQSO.Name = "cbAZPrevQSO"
        Me.cbAZPrevQSO.Size = New System.Drawing.Size(177, 17)
        Me.cbAZPrevQSO.TabIndex = 153
        Me.cbAZPrevQSO.Text = "use Locator/AZ from prev. QSO"
        Me.cbAZPrevQSO.UseVisualStyleBackColor = True
        '
        'tbQRZPassword
        '
        Me.tbQRZPassword.Location = New System.Drawing.Point(72, 68)
        Me.tbQRZPassword.Name = "tbQRZPassword"
        Me.tbQRZPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbQRZPassword.Size = New System.Drawing.Size(113, 20)
        Me.tbQRZPassword.TabIndex = 152
        '
        'tbQRZUser
        '
        Me.tbQRZUser.Location = New System.Drawing.Point(72, 46)
        Me.tbQRZUser.Name = "tbQRZUser"
        Me.tbQRZUser.Size = New System.Drawing.Size(113, 20)
        Me.tbQRZUser.TabIndex = 151
        '
        'cbQRZenabled
        '
        Me.cbQRZenabled.AutoSize = True
        Me.cbQRZenabled.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbQRZenabled.Location = New System.Drawing.Point(10, 25)
        Me.cbQRZenabled.Name = "cbQRZenabled"
        Me.cbQRZenabled.Size = New System.Drawing.Size(93, 17)
        Me.cbQRZenabled.TabIndex = 151
        Me.cbQRZenabled.Text = "query enabled"
        Me.cbQRZenabled.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label8.Location = New System.Drawing.Point(10, 71)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 13)
        Me.Label8.TabIndex = 150
        Me.Label8.Text = "Password"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.cbEnableTelnet)
        Me.GroupBox2.Controls.Add(Me.tbTelnetUser)
        Me.GroupBox2.Controls.Add(Me.tbTelnetPort)
        Me.GroupBox2.Controls.Add(Me.tbSpotComments)
        Me.GroupBox2.Controls.Add(Me.tbTelnetHost)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox2.Location = New System.Drawing.Point(259, 310)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(212, 289)
        Me.GroupBox2.TabIndex = 151
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Telnet Cluster"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label18.Location = New System.Drawing.Point(7, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(161, 13)
        Me.Label18.TabIndex = 150
        Me.Label18.Text = "used for sending Spots to cluster"
        '
        'cbEnableTelnet
        '
        Me.cbEnableTelnet.AutoSize = True
        Me.cbEnableTelnet.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbEnableTelnet.Location = New System.Drawing.Point(10, 41)
        Me.cbEnableTelnet.Name = "cbEnableTelnet"
        Me.cbEnableTelnet.Size = New System.Drawing.Size(122, 17)
        Me.cbEnableTelnet.TabIndex = 16
        Me.cbEnableTelnet.Text = "Enable telnet cluster"
        Me.cbEnableTelnet.UseVisualStyleBackColor = True
        '
        'tbTelnetUser
        '
        Me.tbTelnetUser.ForeColor = System.Drawing.Color.Black
        Me.tbTelnetUser.Location = New System.Drawing.Point(94, 102)
        Me.tbTelnetUser.Name = "tbTelnetUser"
        Me.tbTelnetUser.Size = New System.Drawing.Size(100, 20)
        Me.tbTelnetUser.TabIndex = 15
        '
        'tbTelnetPort
        '
        Me.tbTelnetPort.ForeColor = System.Drawing.Color.Black
        Me.tbTelnetPort.Location = New System.Drawing.Point(94, 80)
        Me.tbTelnetPort.Name = "tbTelnetPort"
        Me.tbTelnetPort.Size = New System.Drawing.Size(100, 20)
        Me.tbTelnetPort.TabIndex = 14
        Me.tbTelnetPort.Text = "23"
        '
        'tbSpotComments
        '
        Me.tbSpotComments.Location = New System.Drawing.Point(4, 160)
        Me.tbSpotComments.Multiline = True
        Me.tbSpotComments.Name = "tbSpotComments"
        Me.tbSpotComments.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbSpotComments.Size = New System.Drawing.Size(203, 123)
        Me.tbSpotComments.TabIndex = 159
        Me.tbSpotComments.Text = "CQ" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CQ DX" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CQ CONTEST" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CQ Special Event Station" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CQ States" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CQ Asia" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CQ SA"
        '
        'tbTelnetHost
        '
        Me.tbTelnetHost.ForeColor = System.Drawing.Color.Black
        Me.tbTelnetHost.Location = New System.Drawing.Point(94, 58)
        Me.tbTelnetHost.Name = "tbTelnetHost"
        Me.tbTelnetHost.Size = New System.Drawing.Size(100, 20)
        Me.tbTelnetHost.TabIndex = 13
        Me.tbTelnetHost.Text = "ve7cc.net"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label13.Location = New System.Drawing.Point(8, 144)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(121, 13)
        Me.Label13.TabIndex = 17
        Me.Label13.Text = "spot comment templates"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label9.Location = New System.Drawing.Point(10, 106)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Telnet User"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label10.Location = New System.Drawing.Point(10, 83)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(59, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Telnet Port"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label11.Location = New System.Drawing.Point(10, 61)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 13)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "Telnet Host"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbCommentMini)
        Me.GroupBox3.Controls.Add(Me.cbHideMain)
        Me.GroupBox3.Controls.Add(Me.cbLoadMini)
        Me.GroupBox3.Controls.Add(Me.cbHideOnClose)
        Me.GroupBox3.Controls.Add(Me.cbHideTaskbar)
        Me.GroupBox3.Controls.Add(Me.cbDebug)
        Me.GroupBox3.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox3.Location = New System.Drawing.Point(482, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(243, 153)
        Me.GroupBox3.TabIndex = 152
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Misc"
        '
        'cbCommentMini
        '
        Me.cbCommentMini.AutoSize = True
        Me.cbCommentMini.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbCommentMini.Location = New System.Drawing.Point(10, 126)
        Me.cbCommentMini.Name = "cbCommentMini"
        Me.cbCommentMini.Size = New System.Drawing.Size(154, 17)
        Me.cbCommentMini.TabIndex = 149
        Me.cbCommentMini.Text = "show comment in mini-view"
        Me.cbCommentMini.UseVisualStyleBackColor = True
        '
        'cbHideMain
        '
        Me.cbHideMain.AutoSize = True
        Me.cbHideMain.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbHideMain.Location = New System.Drawing.Point(10, 46)
        Me.cbHideMain.Name = "cbHideMain"
        Me.cbHideMain.Size = New System.Drawing.Size(121, 17)
        Me.cbHideMain.TabIndex = 148
        Me.cbHideMain.Text = "hide main on startup"
        Me.cbHideMain.UseVisualStyleBackColor = True
        '
        'cbLoadMini
        '
        Me.cbLoadMini.AutoSize = True
        Me.cbLoadMini.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbLoadMini.Location = New System.Drawing.Point(10, 26)
        Me.cbLoadMini.Name = "cbLoadMini"
        Me.cbLoadMini.Size = New System.Drawing.Size(117, 17)
        Me.cbLoadMini.TabIndex = 147
        Me.cbLoadMini.Text = "load mini on startup"
        Me.cbLoadMini.UseVisualStyleBackColor = True
        '
        'cbHideOnClose
        '
        Me.cbHideOnClose.AutoSize = True
        Me.cbHideOnClose.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbHideOnClose.Location = New System.Drawing.Point(10, 86)
        Me.cbHideOnClose.Name = "cbHideOnClose"
        Me.cbHideOnClose.Size = New System.Drawing.Size(89, 17)
        Me.cbHideOnClose.TabIndex = 146
        Me.cbHideOnClose.Text = "hide on close"
        Me.cbHideOnClose.UseVisualStyleBackColor = True
        '
        'cbHideTaskbar
        '
        Me.cbHideTaskbar.AutoSize = True
        Me.cbHideTaskbar.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbHideTaskbar.Location = New System.Drawing.Point(10, 66)
        Me.cbHideTaskbar.Name = "cbHideTaskbar"
        Me.cbHideTaskbar.Size = New System.Drawing.Size(184, 17)
        Me.cbHideTaskbar.TabIndex = 145
        Me.cbHideTaskbar.Text = "hide from taskbar when minimized"
        Me.cbHideTaskbar.UseVisualStyleBackColor = True
        '
        'cbDebug
        '
        Me.cbDebug.AutoSize = True
        Me.cbDebug.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDebug.Location = New System.Drawing.Point(10, 106)
        Me.cbDebug.Name = "cbDebug"
        Me.cbDebug.Size = New System.Drawing.Size(97, 17)
        Me.cbDebug.TabIndex = 144
        Me.cbDebug.Text = "activate debug"
        Me.cbDebug.UseVisualStyleBackColor = True
        '
        'tbAdifPath
        '
        Me.tbAdifPath.Location = New System.Drawing.Point(6, 315)
        Me.tbAdifPath.Name = "tbAdifPath"
        Me.tbAdifPath.Size = New System.Drawing.Size(219, 20)
        Me.tbAdifPath.TabIndex = 153
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(230, 315)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 154
        Me.PictureBox1.TabStop = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label12.Location = New System.Drawing.Point(24, 219)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(43, 13)
        Me.Label12.TabIndex = 155
        Me.Label12.Text = "Callsign"
        '
        'gbTCI
        '
        Me.gbTCI.BackColor = System.Drawing.Color.Transparent
        Me.gbTCI.Controls.Add(Me.Label1)
        Me.gbTCI.Controls.Add(Me.Label2)
        Me.gbTCI.Controls.Add(Me.tbTCIIP)
        Me.gbTCI.Controls.Add(Me.tbTCIPort)
        Me.gbTCI.Controls.Add(Me.Label3)
        Me.gbTCI.Controls.Add(Me.numTCIReceiverNr)
        Me.gbTCI.ForeColor = System.Drawing.Color.Wheat
        Me.gbTCI.Location = New System.Drawing.Point(8, 58)
        Me.gbTCI.Name = "gbTCI"
        Me.gbTCI.Size = New System.Drawing.Size(243, 96)
        Me.gbTCI.TabIndex = 156
        Me.gbTCI.TabStop = False
        Me.gbTCI.Text = "TCI"
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox5.Controls.Add(Me.rbRadioConnOmniRig)
        Me.GroupBox5.Controls.Add(Me.rbRadioConnTCI)
        Me.GroupBox5.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox5.Location = New System.Drawing.Point(8, 12)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(243, 41)
        Me.GroupBox5.TabIndex = 157
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Radio connection"
        '
        'rbRadioConnOmniRig
        '
        Me.rbRadioConnOmniRig.AutoSize = True
        Me.rbRadioConnOmniRig.ForeColor = System.Drawing.Color.Gainsboro
        Me.rbRadioConnOmniRig.Location = New System.Drawing.Point(112, 19)
        Me.rbRadioConnOmniRig.Name = "rbRadioConnOmniRig"
        Me.rbRadioConnOmniRig.Size = New System.Drawing.Size(65, 17)
        Me.rbRadioConnOmniRig.TabIndex = 1
        Me.rbRadioConnOmniRig.TabStop = True
        Me.rbRadioConnOmniRig.Text = "OmniRig"
        Me.rbRadioConnOmniRig.UseVisualStyleBackColor = True
        '
        'rbRadioConnTCI
        '
        Me.rbRadioConnTCI.AutoSize = True
        Me.rbRadioConnTCI.ForeColor = System.Drawing.Color.Gainsboro
        Me.rbRadioConnTCI.Location = New System.Drawing.Point(16, 19)
        Me.rbRadioConnTCI.Name = "rbRadioConnTCI"
        Me.rbRadioConnTCI.Size = New System.Drawing.Size(42, 17)
        Me.rbRadioConnTCI.TabIndex = 0
        Me.rbRadioConnTCI.TabStop = True
        Me.rbRadioConnTCI.Text = "TCI"
        Me.rbRadioConnTCI.UseVisualStyleBackColor = True
        '
        'gbOmniRig
        '
        Me.gbOmniRig.BackColor = System.Drawing.Color.Transparent
        Me.gbOmniRig.Controls.Add(Me.rbRig2)
        Me.gbOmniRig.Controls.Add(Me.rbRig1)
        Me.gbOmniRig.ForeColor = System.Drawing.Color.Wheat
        Me.gbOmniRig.Location = New System.Drawing.Point(8, 159)
        Me.gbOmniRig.Name = "gbOmniRig"
        Me.gbOmniRig.Size = New System.Drawing.Size(243, 50)
        Me.gbOmniRig.TabIndex = 158
        Me.gbOmniRig.TabStop = False
        Me.gbOmniRig.Text = "OmniRig"
        '
        'rbRig2
        '
        Me.rbRig2.AutoSize = True
        Me.rbRig2.ForeColor = System.Drawing.Color.Gainsboro
        Me.rbRig2.Location = New System.Drawing.Point(112, 19)
        Me.rbRig2.Name = "rbRig2"
        Me.rbRig2.Size = New System.Drawing.Size(50, 17)
        Me.rbRig2.TabIndex = 1
        Me.rbRig2.TabStop = True
        Me.rbRig2.Text = "Rig 2"
        Me.rbRig2.UseVisualStyleBackColor = True
        '
        'rbRig1
        '
        Me.rbRig1.AutoSize = True
        Me.rbRig1.ForeColor = System.Drawing.Color.Gainsboro
        Me.rbRig1.Location = New System.Drawing.Point(16, 19)
        Me.rbRig1.Name = "rbRig1"
        Me.rbRig1.Size = New System.Drawing.Size(50, 17)
        Me.rbRig1.TabIndex = 0
        Me.rbRig1.TabStop = True
        Me.rbRig1.Text = "Rig 1"
        Me.rbRig1.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label14.Location = New System.Drawing.Point(23, 241)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(43, 13)
        Me.Label14.TabIndex = 160
        Me.Label14.Text = "Locator"
        '
        'tbLocator
        '
        Me.tbLocator.Location = New System.Drawing.Point(114, 238)
        Me.tbLocator.Name = "tbLocator"
        Me.tbLocator.Size = New System.Drawing.Size(100, 20)
        Me.tbLocator.TabIndex = 161
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.tbPSTPort)
        Me.GroupBox4.Controls.Add(Me.tbPSTIP)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.cbEnablePST)
        Me.GroupBox4.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox4.Location = New System.Drawing.Point(6, 499)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(244, 100)
        Me.GroupBox4.TabIndex = 162
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "PST-Rotator"
        '
        'tbPSTPort
        '
        Me.tbPSTPort.ForeColor = System.Drawing.Color.Black
        Me.tbPSTPort.Location = New System.Drawing.Point(79, 60)
        Me.tbPSTPort.Name = "tbPSTPort"
        Me.tbPSTPort.Size = New System.Drawing.Size(100, 20)
        Me.tbPSTPort.TabIndex = 151
        Me.tbPSTPort.Text = "12000"
        '
        'tbPSTIP
        '
        Me.tbPSTIP.ForeColor = System.Drawing.Color.Black
        Me.tbPSTIP.Location = New System.Drawing.Point(79, 38)
        Me.tbPSTIP.Name = "tbPSTIP"
        Me.tbPSTIP.Size = New System.Drawing.Size(100, 20)
        Me.tbPSTIP.TabIndex = 150
        Me.tbPSTIP.Text = "127.0.0.1"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label16.Location = New System.Drawing.Point(7, 62)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(26, 13)
        Me.Label16.TabIndex = 140
        Me.Label16.Text = "Port"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label15.Location = New System.Drawing.Point(8, 41)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(17, 13)
        Me.Label15.TabIndex = 149
        Me.Label15.Text = "IP"
        '
        'cbEnablePST
        '
        Me.cbEnablePST.AutoSize = True
        Me.cbEnablePST.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbEnablePST.Location = New System.Drawing.Point(10, 19)
        Me.cbEnablePST.Name = "cbEnablePST"
        Me.cbEnablePST.Size = New System.Drawing.Size(120, 17)
        Me.cbEnablePST.TabIndex = 148
        Me.cbEnablePST.Text = "enable PST-Rotator"
        Me.cbEnablePST.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label17)
        Me.GroupBox6.Controls.Add(Me.cbEnableUDP)
        Me.GroupBox6.Controls.Add(Me.Label6)
        Me.GroupBox6.Controls.Add(Me.Label5)
        Me.GroupBox6.Controls.Add(Me.tbUDPPort)
        Me.GroupBox6.Controls.Add(Me.tbUDPIP)
        Me.GroupBox6.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox6.Location = New System.Drawing.Point(259, 12)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(213, 100)
        Me.GroupBox6.TabIndex = 163
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "UDP-Out"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label17.Location = New System.Drawing.Point(10, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(176, 13)
        Me.Label17.TabIndex = 149
        Me.Label17.Text = "Sends logged QSO in N1MM format"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label21)
        Me.GroupBox7.Controls.Add(Me.tbUDPReceivePort)
        Me.GroupBox7.Controls.Add(Me.tbUDPReceiveIP)
        Me.GroupBox7.Controls.Add(Me.Label19)
        Me.GroupBox7.Controls.Add(Me.Label20)
        Me.GroupBox7.Controls.Add(Me.cbUDPReceive)
        Me.GroupBox7.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox7.Location = New System.Drawing.Point(482, 178)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(244, 147)
        Me.GroupBox7.TabIndex = 163
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "UDP Receive ADIF-qso"
        '
        'Label21
        '
        Me.Label21.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label21.Location = New System.Drawing.Point(8, 41)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(230, 31)
        Me.Label21.TabIndex = 161
        Me.Label21.Text = "Use this to receive logged QSOs form WSJT-X or JTDX."
        '
        'tbUDPReceivePort
        '
        Me.tbUDPReceivePort.ForeColor = System.Drawing.Color.Black
        Me.tbUDPReceivePort.Location = New System.Drawing.Point(79, 106)
        Me.tbUDPReceivePort.Name = "tbUDPReceivePort"
        Me.tbUDPReceivePort.Size = New System.Drawing.Size(100, 20)
        Me.tbUDPReceivePort.TabIndex = 151
        Me.tbUDPReceivePort.Text = "12211"
        '
        'tbUDPReceiveIP
        '
        Me.tbUDPReceiveIP.ForeColor = System.Drawing.Color.Black
        Me.tbUDPReceiveIP.Location = New System.Drawing.Point(79, 84)
        Me.tbUDPReceiveIP.Name = "tbUDPReceiveIP"
        Me.tbUDPReceiveIP.Size = New System.Drawing.Size(100, 20)
        Me.tbUDPReceiveIP.TabIndex = 150
        Me.tbUDPReceiveIP.Text = "127.0.0.1"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label19.Location = New System.Drawing.Point(7, 108)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(26, 13)
        Me.Label19.TabIndex = 140
        Me.Label19.Text = "Port"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label20.Location = New System.Drawing.Point(8, 87)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(17, 13)
        Me.Label20.TabIndex = 149
        Me.Label20.Text = "IP"
        '
        'cbUDPReceive
        '
        Me.cbUDPReceive.AutoSize = True
        Me.cbUDPReceive.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbUDPReceive.Location = New System.Drawing.Point(10, 19)
        Me.cbUDPReceive.Name = "cbUDPReceive"
        Me.cbUDPReceive.Size = New System.Drawing.Size(127, 17)
        Me.cbUDPReceive.TabIndex = 148
        Me.cbUDPReceive.Text = "enable UDP Receive"
        Me.cbUDPReceive.UseVisualStyleBackColor = True
        '
        'cbQRZUpload
        '
        Me.cbQRZUpload.AutoSize = True
        Me.cbQRZUpload.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbQRZUpload.Location = New System.Drawing.Point(10, 126)
        Me.cbQRZUpload.Name = "cbQRZUpload"
        Me.cbQRZUpload.Size = New System.Drawing.Size(125, 17)
        Me.cbQRZUpload.TabIndex = 154
        Me.cbQRZUpload.Text = "QSO-upload enabled"
        Me.cbQRZUpload.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label22.Location = New System.Drawing.Point(7, 150)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(45, 13)
        Me.Label22.TabIndex = 155
        Me.Label22.Text = "API-Key"
        '
        'tbQRZAPIKey
        '
        Me.tbQRZAPIKey.Location = New System.Drawing.Point(54, 147)
        Me.tbQRZAPIKey.Name = "tbQRZAPIKey"
        Me.tbQRZAPIKey.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbQRZAPIKey.Size = New System.Drawing.Size(133, 20)
        Me.tbQRZAPIKey.TabIndex = 156
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Label23)
        Me.GroupBox8.Controls.Add(Me.PictureBox2)
        Me.GroupBox8.Controls.Add(Me.tbClublogPassword)
        Me.GroupBox8.Controls.Add(Me.tbClublogEmail)
        Me.GroupBox8.Controls.Add(Me.cbClublogEnabled)
        Me.GroupBox8.Controls.Add(Me.Label24)
        Me.GroupBox8.Controls.Add(Me.Label25)
        Me.GroupBox8.ForeColor = System.Drawing.Color.Wheat
        Me.GroupBox8.Location = New System.Drawing.Point(8, 351)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(242, 125)
        Me.GroupBox8.TabIndex = 157
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Clublog upload"
        '
        'tbClublogPassword
        '
        Me.tbClublogPassword.Location = New System.Drawing.Point(61, 68)
        Me.tbClublogPassword.Name = "tbClublogPassword"
        Me.tbClublogPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbClublogPassword.Size = New System.Drawing.Size(156, 20)
        Me.tbClublogPassword.TabIndex = 152
        '
        'tbClublogEmail
        '
        Me.tbClublogEmail.Location = New System.Drawing.Point(61, 46)
        Me.tbClublogEmail.Name = "tbClublogEmail"
        Me.tbClublogEmail.Size = New System.Drawing.Size(156, 20)
        Me.tbClublogEmail.TabIndex = 151
        '
        'cbClublogEnabled
        '
        Me.cbClublogEnabled.AutoSize = True
        Me.cbClublogEnabled.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbClublogEnabled.Location = New System.Drawing.Point(10, 25)
        Me.cbClublogEnabled.Name = "cbClublogEnabled"
        Me.cbClublogEnabled.Size = New System.Drawing.Size(125, 17)
        Me.cbClublogEnabled.TabIndex = 151
        Me.cbClublogEnabled.Text = "QSO-upload enabled"
        Me.cbClublogEnabled.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label24.Location = New System.Drawing.Point(5, 71)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(53, 13)
        Me.Label24.TabIndex = 150
        Me.Label24.Text = "Password"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label25.Location = New System.Drawing.Point(5, 50)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(36, 13)
        Me.Label25.TabIndex = 149
        Me.Label25.Text = "E-Mail"
        '
        'PictureBox2
        '
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(219, 65)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(20, 21)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 154
        Me.PictureBox2.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(187, 67)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(20, 21)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 157
        Me.PictureBox3.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(188, 146)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(20, 21)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox4.TabIndex = 158
        Me.PictureBox4.TabStop = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label23.Location = New System.Drawing.Point(2, 92)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(233, 26)
        Me.Label23.TabIndex = 155
        Me.Label23.Text = "Please use application pw (clublog-settings-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "app.passwords) instead of you" &
    "r regular login pw."
        '
        'settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(737, 640)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.tbLocator)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.gbOmniRig)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.gbTCI)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.tbAdifPath)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.groupbox1)
        Me.Controls.Add(Me.tbCallsign)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(500, 679)
        Me.Name = "settings"
        Me.Text = "settings"
        CType(Me.numTCIReceiverNr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupbox1.ResumeLayout(False)
        Me.groupbox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbTCI.ResumeLayout(False)
        Me.gbTCI.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.gbOmniRig.ResumeLayout(False)
        Me.gbOmniRig.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSave As Button
    Friend WithEvents tbTCIPort As TextBox
    Friend WithEvents tbTCIIP As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents numTCIReceiverNr As NumericUpDown
    Friend WithEvents Label4 As Label
    Friend WithEvents tbCallsign As TextBox
    Friend WithEvents cbEnableUDP As CheckBox
    Friend WithEvents tbUDPPort As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents tbUDPIP As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents groupbox1 As GroupBox
    Friend WithEvents cbQRZenabled As CheckBox
    Friend WithEvents Label8 As Label
    Friend WithEvents tbQRZPassword As TextBox
    Friend WithEvents tbQRZUser As TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents cbEnableTelnet As CheckBox
    Friend WithEvents tbTelnetUser As TextBox
    Friend WithEvents tbTelnetPort As TextBox
    Friend WithEvents tbTelnetHost As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents cbHideMain As CheckBox
    Friend WithEvents cbLoadMini As CheckBox
    Friend WithEvents cbHideOnClose As CheckBox
    Friend WithEvents cbHideTaskbar As CheckBox
    Friend WithEvents cbDebug As CheckBox
    Friend WithEvents tbAdifPath As TextBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label12 As Label
    Friend WithEvents gbTCI As GroupBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents rbRadioConnOmniRig As RadioButton
    Friend WithEvents rbRadioConnTCI As RadioButton
    Friend WithEvents gbOmniRig As GroupBox
    Friend WithEvents rbRig2 As RadioButton
    Friend WithEvents rbRig1 As RadioButton
    Friend WithEvents cbCommentMini As CheckBox
    Friend WithEvents Label13 As Label
    Friend WithEvents tbSpotComments As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents tbLocator As TextBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents tbPSTPort As TextBox
    Friend WithEvents tbPSTIP As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents cbEnablePST As CheckBox
    Friend WithEvents cbAZPrevQSO As CheckBox
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents Label21 As Label
    Friend WithEvents tbUDPReceivePort As TextBox
    Friend WithEvents tbUDPReceiveIP As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents cbUDPReceive As CheckBox
    Friend WithEvents tbQRZAPIKey As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents cbQRZUpload As CheckBox
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents tbClublogPassword As TextBox
    Friend WithEvents tbClublogEmail As TextBox
    Friend WithEvents cbClublogEnabled As CheckBox
    Friend WithEvents Label24 As Label
    Friend WithEvents Label25 As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents Label23 As Label
End Class
