''' <summary>
''' A settings dialog that loads program options from the ini file named by Form1.inifile into its
''' controls, checks them, writes them back, and tells Form1 which connections must restart. On load
''' it places the window near the mouse, fills the controls through restoreSavedValues, and then
''' records the TCI, telnet, radio and rig values in the old* fields. saveMySettings later compares
''' those recorded values with the new ones to set Form1.telnetNeedsRestart, restartTCI and
''' restartOmniRig. btnSave_Click then closes the dialog and asks Form1 to stop and re-initialise
''' its connections. Passwords and the API key pass through Encryptor with a fixed key string in
''' both directions.
''' </summary>
Public Class settings

    ''' <summary>
    ''' The old* fields hold values as they stood after loading, before any edit. saveMySettings
    ''' compares them with the saved values to decide which connections need a restart.
    ''' </summary>
    Dim oldTCIIP As String
    Dim oldTCIPort As String
    Dim oldTelnetState As String
    Dim oldTelnetHost As String
    Dim oldTelnetPort As String
    Dim oldTelnetUser As String
    Dim oldRadioConn As String
    ''' <summary>
    ''' Holds the connection type, "TCI" or "OmniRig". It is shared between load and save, and
    ''' saveMySettings writes it to General/RadioConn.
    ''' </summary>
    Dim radioConn As String
    Dim oldRigNr As String
    ''' <summary>
    ''' Holds the rig number as text, "1" or "2". It is read from the file on load and overwritten
    ''' on save, so the restart check can compare it with oldRigNr.
    ''' </summary>
    Dim omnirignr As String


    Private Sub settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Sets a dark form background and asks the window handle for a dark title bar to match it.
        Me.BackColor = Color.FromArgb(25, 35, 45)
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)

        Text = "Setup for " & Application.ProductName & " V " & Application.ProductVersion
        Dim cursorPos As Point = System.Windows.Forms.Cursor.Position
        StartPosition = FormStartPosition.Manual
        Dim workArea As Rectangle = Screen.FromPoint(cursorPos).WorkingArea
        ' Clamps the window so it opens at the cursor but stays fully inside the screen's working
        ' area. Example: a work area of 0..1920, a form 600 wide and a cursor X of 1700 give
        ' Min(1700, 1320) = 1320, then Max(0, 1320) = 1320.
        Dim newX As Integer = Math.Max(workArea.Left, Math.Min(cursorPos.X, workArea.Right - Me.Width))
        Dim newY As Integer = Math.Max(workArea.Top, Math.Min(cursorPos.Y, workArea.Bottom - Me.Height))
        Location = New Point(newX, newY)
        ' Must run before the snapshots below, so that the old* values reflect what the file held
        ' and not the empty designer defaults.
        restoreSavedValues()
        oldTCIIP = tbTCIIP.Text
        oldTCIPort = tbTCIPort.Text
        If tbTCIIP.Text = "" Then
            tbTCIIP.Text = "127.0.0.1"
        End If
        If tbTCIPort.Text = "" Then
            tbTCIPort.Text = "50001"
        End If
        ' restoreSavedValues has already filled radioConn and omnirignr, so these copies are the
        ' values as loaded.
        oldRadioConn = radioConn
        oldRigNr = omnirignr

        ' Stored as "1" or "0" so it can be compared directly with the telnetEnabled string that
        ' saveMySettings builds.
        If cbEnableTelnet.Checked Then
            oldTelnetState = "1"
        Else
            oldTelnetState = "0"
        End If
        ' These snapshots come after restoreSavedValues has filled in defaults: the default host,
        ' port 23, and the callsign as user. An untouched default therefore does not count as a
        ' change.
        oldTelnetHost = tbTelnetHost.Text
        oldTelnetPort = tbTelnetPort.Text
        oldTelnetUser = tbTelnetUser.Text
        If radioConn = "" Then
            radioConn = "TCI"
            rbRadioConnTCI.Checked = True
            rbRadioConnOmniRig.Checked = False
            gbOmniRig.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reads every key with "" as its fallback and turns each flag into a checkbox state: only "1"
    ''' checks the box, and any other value, including empty, clears it. Empty network fields get
    ''' fixed default addresses and ports. The last step syncs the TCI and OmniRig group boxes.
    ''' </summary>
    Private Sub restoreSavedValues()
        Dim tciIP As String
        Dim tciPort As String
        Dim udpIP As String
        Dim udpPort As String
        Dim callsign As String
        Dim showCommentMini As String
        Dim enableUdp As String
        Dim hideintaskbar As String
        Dim hideonclose As String
        Dim debug As String
        Dim loadMini As String
        Dim hidemain As String
        Dim telnetEnabled As String
        Dim AdifPath As String
        Dim telnetHost As String
        Dim telnetPort As String
        Dim telnetUser As String
        Dim qrzUser As String
        Dim qrzPassword As String
        Dim qrzEnabled As String
        Dim qrzUploadEnabled As String
        Dim qrzAPIKey As String
        Dim clublogEnabled As String
        Dim clublogEmail As String
        Dim clublogPassword As String
        Dim spotcomments As String
        Dim qrzPWDecrypted As String
        Dim defaultComments As String() = {
                "CQ",
                "CQ DX",
                "CQ CONTEST",
                "CQ Special Event Station",
                "CQ States",
                "CQ Asia",
                "CQ SA"
            }
        Dim pstEnabled As String
        Dim pstIP As String
        Dim pstPort As String
        Dim locator As String
        Dim azPrevQSO As String
        Dim udpReceiveIP As String
        Dim udpReceivePort As String
        Dim udpReceiveEnabled As String


        'read saved values into form
        tciIP = helper.INI_ReadValueFromFile("TCI", "IP", "", Form1.inifile)
        tciPort = helper.INI_ReadValueFromFile("TCI", "Port", "", Form1.inifile)
        udpIP = helper.INI_ReadValueFromFile("UDP", "IP", "", Form1.inifile)
        udpPort = helper.INI_ReadValueFromFile("UDP", "Port", "", Form1.inifile)
        enableUdp = helper.INI_ReadValueFromFile("UDP", "Enabled", "", Form1.inifile)
        callsign = helper.INI_ReadValueFromFile("General", "Callsign", "", Form1.inifile)
        showCommentMini = helper.INI_ReadValueFromFile("General", "ShowCommentMini", "", Form1.inifile)
        AdifPath = helper.INI_ReadValueFromFile("General", "AdifPath", "", Form1.inifile)
        ' An empty RadioConn falls back to "TCI", so radioConn is never empty after this point.
        radioConn = helper.INI_ReadValueFromFile("General", "RadioConn", "", Form1.inifile)

        If radioConn = "" Then
            radioConn = "TCI"
        End If
        hideintaskbar = helper.INI_ReadValueFromFile("Misc", "HideInTaskbar", "", Form1.inifile)
        hideonclose = helper.INI_ReadValueFromFile("Misc", "HideOnClose", "", Form1.inifile)
        debug = helper.INI_ReadValueFromFile("Misc", "Debug", "", Form1.inifile)
        loadMini = helper.INI_ReadValueFromFile("Misc", "LoadMini", "", Form1.inifile)
        hidemain = helper.INI_ReadValueFromFile("Misc", "HideMain", "", Form1.inifile)
        ' Stored in the field, not a local, so Load can copy it into oldRigNr.
        omnirignr = helper.INI_ReadValueFromFile("OmniRig", "RigNr", "", Form1.inifile)
        telnetEnabled = helper.INI_ReadValueFromFile("Telnet", "Enabled", "", Form1.inifile)
        telnetHost = helper.INI_ReadValueFromFile("Telnet", "Host", "", Form1.inifile)
        telnetPort = helper.INI_ReadValueFromFile("Telnet", "Port", "", Form1.inifile)
        telnetUser = helper.INI_ReadValueFromFile("Telnet", "User", "", Form1.inifile)
        qrzUser = helper.INI_ReadValueFromFile("QRZ", "User", "", Form1.inifile)
        qrzPassword = helper.INI_ReadValueFromFile("QRZ", "Pw", "", Form1.inifile)
        qrzEnabled = helper.INI_ReadValueFromFile("QRZ", "Enabled", "", Form1.inifile)
        qrzUploadEnabled = helper.INI_ReadValueFromFile("QRZ", "UploadEnabled", "", Form1.inifile)
        qrzAPIKey = helper.INI_ReadValueFromFile("QRZ", "APIKey", "", Form1.inifile)
        clublogEnabled = helper.INI_ReadValueFromFile("Clublog", "UploadEnabled", "", Form1.inifile)
        clublogEmail = helper.INI_ReadValueFromFile("Clublog", "Email", "", Form1.inifile)
        clublogPassword = helper.INI_ReadValueFromFile("Clublog", "Password", "", Form1.inifile)
        spotcomments = helper.INI_ReadValueFromFile("Misc", "SpotComments", "", Form1.inifile)
        pstEnabled = helper.INI_ReadValueFromFile("PSTRotator", "Enabled", "", Form1.inifile)
        pstIP = helper.INI_ReadValueFromFile("PSTRotator", "IP", "", Form1.inifile)
        pstPort = helper.INI_ReadValueFromFile("PSTRotator", "Port", "", Form1.inifile)
        locator = helper.INI_ReadValueFromFile("General", "Locator", "", Form1.inifile)
        azPrevQSO = helper.INI_ReadValueFromFile("QRZ", "UseAZPrevQSO", "", Form1.inifile)
        udpReceiveIP = helper.INI_ReadValueFromFile("UDPReceive", "IP", "", Form1.inifile)
        udpReceivePort = helper.INI_ReadValueFromFile("UDPReceive", "Port", "", Form1.inifile)
        udpReceiveEnabled = helper.INI_ReadValueFromFile("UDPReceive", "Enabled", "", Form1.inifile)

        ' Spot comments are saved as one string joined by "~". For example, "CQ~CQ DX" becomes two
        ' lines. A missing value yields the seven default lines.
        If String.IsNullOrEmpty(spotcomments) Then
            tbSpotComments.Lines = defaultComments
        Else
            tbSpotComments.Lines = spotcomments.Split("~"c)
        End If

        ' The password is decrypted only when something is stored; otherwise the box keeps its
        ' designer value.
        If qrzPassword <> "" Then
            qrzPWDecrypted = Encryptor.Decrypt(qrzPassword, "ENCRYPTION_KEY_PLACEHOLDER")
            tbQRZPassword.Text = qrzPWDecrypted
        End If
        tbQRZUser.Text = qrzUser
        If qrzEnabled = "1" Then
            cbQRZenabled.Checked = True
        Else
            cbQRZenabled.Checked = False
        End If

        If qrzUploadEnabled = "1" Then
            cbQRZUpload.Checked = True
        Else
            cbQRZUpload.Checked = False
        End If
        Dim qrzApiKeyDecrypted As String = Encryptor.Decrypt(qrzAPIKey, "ENCRYPTION_KEY_PLACEHOLDER")
        tbQRZAPIKey.Text = qrzApiKeyDecrypted

        tbTCIIP.Text = tciIP
        tbTCIPort.Text = tciPort


        ' The callsign must be set before the telnet user below, because an empty telnet user
        ' falls back to this box's text.
        tbCallsign.Text = callsign

        ' Empty UDP settings default to the local address and port 12060. Only the text boxes
        ' receive these defaults, not the file, until the next save.
        If udpIP = "" Then
            udpIP = "127.0.0.1"
        End If
        If udpPort = "" Then
            udpPort = "12060"
        End If
        tbUDPIP.Text = udpIP
        tbUDPPort.Text = udpPort

        If debug = "1" Then
            cbDebug.Checked = True
        Else
            cbDebug.Checked = False
        End If

        If enableUdp = "1" Then
            cbEnableUDP.Checked = True
        Else
            cbEnableUDP.Checked = False
        End If

        If hideintaskbar = "1" Then
            cbHideTaskbar.Checked = True
        Else
            cbHideTaskbar.Checked = False
        End If

        If hideonclose = "1" Then
            cbHideOnClose.Checked = True
        Else
            cbHideOnClose.Checked = False
        End If


        If loadMini = "1" Then
            cbLoadMini.Checked = True
        Else
            cbLoadMini.Checked = False
        End If

        If hidemain = "1" Then
            cbHideMain.Checked = True
        Else
            cbHideMain.Checked = False
        End If

        If telnetEnabled = "1" Then
            cbEnableTelnet.Checked = True
        Else
            cbEnableTelnet.Checked = False
        End If

        ' Empty telnet host and port fall back to fixed defaults. Because Load snapshots these
        ' after this point, the defaults count as unchanged.
        If telnetHost = "" Then
            tbTelnetHost.Text = "ve7cc.net"
        Else
            tbTelnetHost.Text = telnetHost
        End If

        If telnetPort = "" Then
            tbTelnetPort.Text = "23"
        Else
            tbTelnetPort.Text = telnetPort
        End If

        If telnetUser = "" Then
            tbTelnetUser.Text = tbCallsign.Text
        Else
            tbTelnetUser.Text = telnetUser
        End If
        tbAdifPath.Text = AdifPath
        ' Only "TCI" or an empty value selects TCI. Any other stored text selects OmniRig and
        ' enables its group box.
        If radioConn = "TCI" Or radioConn = "" Then
            rbRadioConnTCI.Checked = True
            rbRadioConnOmniRig.Checked = False
            gbOmniRig.Enabled = False
        Else
            rbRadioConnTCI.Checked = False
            rbRadioConnOmniRig.Checked = True
            gbOmniRig.Enabled = True
        End If
        ' "1" or empty selects rig 1; any other value selects rig 2.
        If omnirignr = "1" Or omnirignr = "" Then
            rbRig1.Checked = True
            rbRig2.Checked = False
        Else
            rbRig1.Checked = False
            rbRig2.Checked = True
        End If
        If showCommentMini = "1" Then
            cbCommentMini.Checked = True
        Else
            cbCommentMini.Checked = False
        End If
        If pstEnabled = "1" Then
            cbEnablePST.Checked = True
        Else
            cbEnablePST.Checked = False
        End If
        If String.IsNullOrEmpty(pstIP) Then
            pstIP = "127.0.0.1"
        End If
        If String.IsNullOrEmpty(pstPort) Then
            pstPort = "12000"
        End If
        tbPSTIP.Text = pstIP
        tbPSTPort.Text = pstPort
        tbLocator.Text = locator
        If azPrevQSO = "1" Then
            cbAZPrevQSO.Checked = True
        Else
            cbAZPrevQSO.Checked = False
        End If

        If udpReceiveEnabled = "1" Then
            cbUDPReceive.Checked = True
        Else
            cbUDPReceive.Checked = False
        End If

        If String.IsNullOrEmpty(udpReceiveIP) Then
            udpReceiveIP = "127.0.0.1"
        End If
        If String.IsNullOrEmpty(udpReceivePort) Then
            udpReceivePort = "12211"
        End If
        tbUDPReceiveIP.Text = udpReceiveIP
        tbUDPReceivePort.Text = udpReceivePort

        ' Both branches show the stored email. The password is decrypted when uploading is
        ' enabled, or when disabled only if a value is stored; otherwise the box is cleared.
        If clublogEnabled = "1" Then
            cbClublogEnabled.Checked = True
            tbClublogEmail.Text = clublogEmail
            tbClublogPassword.Text = Encryptor.Decrypt(clublogPassword, "ENCRYPTION_KEY_PLACEHOLDER")
        Else
            cbClublogEnabled.Checked = False
            tbClublogEmail.Text = clublogEmail
            If clublogPassword <> "" Then
                tbClublogPassword.Text = Encryptor.Decrypt(clublogPassword, "ENCRYPTION_KEY_PLACEHOLDER")
            Else
                tbClublogPassword.Text = ""
            End If
        End If

        ' Called explicitly because setting Checked above raises CheckedChanged only when the
        ' value actually changes. The group boxes could otherwise stay out of step with the radio
        ' buttons.
        EnableDisableTCI()
        EnableDisableOmnirig()


    End Sub

    ''' <summary>
    ''' Returns True when every check passes and False after a message box. Checks and ini writes
    ''' alternate, so a check that fails late returns False after earlier sections were already
    ''' written to the file. The function has no declared return type, so callers test the Boolean
    ''' it returns.
    ''' </summary>
    Private Function saveMySettings()
        Dim tciIP As String
        Dim tciPort As String
        Dim callsign As String
        Dim udpIP As String
        Dim udpPort As String
        Dim telnetEnabled As String = ""
        Dim spotcomments As String
        Dim telnetHost As String = tbTelnetHost.Text
        Dim telnetPort As String = tbTelnetPort.Text
        Dim telnetUser As String = tbTelnetUser.Text
        Dim AdifPath As String = tbAdifPath.Text
        Dim qrzUser As String
        Dim qrzPassword As String
        Dim qrzPWEncrypted As String
        Dim qrzAPIKey As String
        Dim qrzApiKeyEncrypted As String
        Dim pstIP As String
        Dim pstPort As String
        Dim Locator As String
        Dim udpReceiveIP As String = tbUDPReceiveIP.Text
        Dim udpReceivePort As String = tbUDPReceivePort.Text

        'save values into inifile
        tciIP = tbTCIIP.Text
        tciPort = tbTCIPort.Text
        ' The callsign is uppercased here, so the file always holds it in capitals whatever was
        ' typed.
        callsign = UCase(Me.tbCallsign.Text)
        udpIP = Me.tbUDPIP.Text
        udpPort = Me.tbUDPPort.Text

        ' An empty callsign stops the save before anything is written.
        If callsign = "" Then
            MsgBox("Please enter a callsign!")
            Return False
        End If

        ' radioConn follows the checked radio button. If neither is checked, it keeps its loaded
        ' value.
        If rbRadioConnTCI.Checked Then
            radioConn = "TCI"
        End If
        If rbRadioConnOmniRig.Checked Then
            radioConn = "OmniRig"
        End If
        If radioConn = "TCI" Then
            If tciIP = "" Or tciPort = "" Then
                MsgBox("Please enter IP address and port for TCI connection")
                Return False
            End If
        End If
        ' When telnet is on, host, port and user must all be filled. telnetEnabled records the new
        ' state so it can be compared with oldTelnetState further down.
        If cbEnableTelnet.Checked Then
            If telnetHost = "" Or telnetPort = "" Or telnetUser = "" Then
                MsgBox("If telnet cluster is enabled, host/port/user are required!")
                Return False
            End If
            INI_WriteValueToFile("Telnet", "Enabled", "1", Form1.inifile)
            telnetEnabled = "1"

        Else
            telnetEnabled = "0"
            INI_WriteValueToFile("Telnet", "Enabled", "0", Form1.inifile)
        End If
        ' Host, port and user are written whether or not telnet is enabled, so they survive being
        ' switched off.
        INI_WriteValueToFile("Telnet", "Host", telnetHost, Form1.inifile)
        INI_WriteValueToFile("Telnet", "Port", telnetPort, Form1.inifile)
        INI_WriteValueToFile("Telnet", "User", telnetUser, Form1.inifile)
        ' A valid TCI IP and port are required for every save, whatever connection type is chosen.
        If Not (IsIPAddressValid(tciIP)) Then
            MsgBox("IP for TCI " & tciIP & " is not valid!")
            Return False
        End If
        If Not (isValidPort(tciPort)) Then
            MsgBox("Port TCI " & tciPort & " is not valid!")
            Return False
        End If
        ' UDP address and port are checked only when UDP is enabled, but they are written in
        ' either case.
        If cbEnableUDP.Checked Then
            If Not (IsIPAddressValid(udpIP)) Then
                MsgBox("IP for UDP " & udpIP & " is not valid!")
                Return False
            End If
            If Not (isValidPort(udpPort)) Then
                MsgBox("Port UDP " & udpPort & " is not valid!")
                Return False
            End If
            INI_WriteValueToFile("UDP", "Enabled", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("UDP", "Enabled", "0", Form1.inifile)
        End If
        INI_WriteValueToFile("UDP", "IP", udpIP, Form1.inifile)
        INI_WriteValueToFile("UDP", "Port", udpPort, Form1.inifile)
        INI_WriteValueToFile("TCI", "IP", tciIP, Form1.inifile)
        INI_WriteValueToFile("TCI", "Port", tciPort, Form1.inifile)
        INI_WriteValueToFile("General", "Callsign", callsign, Form1.inifile)
        If cbDebug.Checked Then
            INI_WriteValueToFile("Misc", "Debug", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("Misc", "Debug", "0", Form1.inifile)
        End If
        If cbHideTaskbar.Checked Then
            INI_WriteValueToFile("Misc", "HideInTaskbar", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("Misc", "HideInTaskbar", "0", Form1.inifile)
        End If
        If cbHideOnClose.Checked Then
            INI_WriteValueToFile("Misc", "HideOnClose", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("Misc", "HideOnClose", "0", Form1.inifile)
        End If
        If cbLoadMini.Checked Then
            INI_WriteValueToFile("Misc", "LoadMini", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("Misc", "LoadMini", "0", Form1.inifile)
        End If
        If cbHideMain.Checked Then
            INI_WriteValueToFile("Misc", "HideMain", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("Misc", "HideMain", "0", Form1.inifile)
        End If
        qrzPassword = tbQRZPassword.Text
        qrzUser = tbQRZUser.Text
        qrzAPIKey = tbQRZAPIKey.Text
        ' With QRZ lookup enabled, user and password are both required. When it is disabled, the
        ' user is still saved, and the password is encrypted if present or cleared if empty.
        If cbQRZenabled.Checked = True Then
            If qrzUser = "" Or qrzPassword = "" Then
                MsgBox("If QRZ.com query is enabled you need to enter user and password (will be stored encrypted)")
                Return False
            End If
            INI_WriteValueToFile("QRZ", "Enabled", "1", Form1.inifile)
            INI_WriteValueToFile("QRZ", "User", tbQRZUser.Text, Form1.inifile)
            qrzPWEncrypted = Encryptor.Encrypt(qrzPassword, "ENCRYPTION_KEY_PLACEHOLDER")
            INI_WriteValueToFile("QRZ", "Pw", qrzPWEncrypted, Form1.inifile)
        Else
            INI_WriteValueToFile("QRZ", "Enabled", "0", Form1.inifile)
            INI_WriteValueToFile("QRZ", "User", tbQRZUser.Text, Form1.inifile)
            If qrzPassword <> "" Then
                qrzPWEncrypted = Encryptor.Encrypt(qrzPassword, "ENCRYPTION_KEY_PLACEHOLDER")
                INI_WriteValueToFile("QRZ", "Pw", qrzPWEncrypted, Form1.inifile)
            Else
                INI_WriteValueToFile("QRZ", "Pw", "", Form1.inifile)
            End If
        End If
        If cbAZPrevQSO.Checked = True Then
            INI_WriteValueToFile("QRZ", "UseAZPrevQSO", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("QRZ", "UseAZPrevQSO", "0", Form1.inifile)
        End If

        ' An API key is required only when upload is enabled. In both branches the key is
        ' encrypted and written, so unchecking upload keeps the key.
        If cbQRZUpload.Checked = True Then
            If qrzAPIKey = "" Then
                MsgBox("In order to enable QRZ-Upload you have to provide an API key!")
                Return False
            End If
            qrzApiKeyEncrypted = Encryptor.Encrypt(qrzAPIKey, "ENCRYPTION_KEY_PLACEHOLDER")
            INI_WriteValueToFile("QRZ", "UploadEnabled", "1", Form1.inifile)
            INI_WriteValueToFile("QRZ", "APIKey", qrzApiKeyEncrypted, Form1.inifile)
        Else
            qrzApiKeyEncrypted = Encryptor.Encrypt(qrzAPIKey, "ENCRYPTION_KEY_PLACEHOLDER")
            INI_WriteValueToFile("QRZ", "UploadEnabled", "0", Form1.inifile)
            INI_WriteValueToFile("QRZ", "APIKey", qrzApiKeyEncrypted, Form1.inifile)
        End If


        Dim clublogEmail As String = tbClublogEmail.Text
        Dim clublogPW As String = tbClublogPassword.Text
        Dim clublogPWEncrypted As String
        ' Email and password are required only when Clublog upload is enabled. Otherwise both are
        ' still written, with the password encrypted as it stands.
        If cbClublogEnabled.Checked = True Then
            If clublogEmail = "" Or clublogPW = "" Then
                MsgBox("In order to enable Clublog-Upload you have to provide an email address and password!")
                Return False
            End If

            clublogPWEncrypted = Encryptor.Encrypt(clublogPW, "ENCRYPTION_KEY_PLACEHOLDER")
            INI_WriteValueToFile("Clublog", "UploadEnabled", "1", Form1.inifile)
            INI_WriteValueToFile("Clublog", "Email", clublogEmail, Form1.inifile)
            INI_WriteValueToFile("Clublog", "Password", clublogPWEncrypted, Form1.inifile)
        Else
            clublogPWEncrypted = Encryptor.Encrypt(clublogPW, "ENCRYPTION_KEY_PLACEHOLDER")
            INI_WriteValueToFile("Clublog", "UploadEnabled", "0", Form1.inifile)
            INI_WriteValueToFile("Clublog", "Email", clublogEmail, Form1.inifile)
            INI_WriteValueToFile("Clublog", "Password", clublogPWEncrypted, Form1.inifile)
        End If

        ' Any difference from the load-time snapshot flags telnet for a restart. Example: enabled
        ' on load, unchecked now gives oldTelnetState "1" against telnetEnabled "0", which sets
        ' True.
        If oldTelnetHost <> tbTelnetHost.Text Or oldTelnetPort <> tbTelnetPort.Text Or oldTelnetUser <> tbTelnetUser.Text Or oldTelnetState <> telnetEnabled Then
            Form1.telnetNeedsRestart = True
        Else
            Form1.telnetNeedsRestart = False
        End If
        ' An empty ADIF path is accepted; a non-empty one must be an existing directory.
        If Not System.IO.Directory.Exists(AdifPath) And Not String.IsNullOrEmpty(AdifPath) Then
            MsgBox("Selected adif path " & AdifPath & " is not valid or does not exist!")
            Return False
        End If
        INI_WriteValueToFile("General", "AdifPath", AdifPath, Form1.inifile)
        INI_WriteValueToFile("General", "RadioConn", radioConn, Form1.inifile)
        ' omnirignr is updated together with the file so the rig-change test below compares the
        ' new number with oldRigNr.
        If rbRig1.Checked Then
            INI_WriteValueToFile("OmniRig", "RigNr", "1", Form1.inifile)
            omnirignr = "1"
        Else
            INI_WriteValueToFile("OmniRig", "RigNr", "2", Form1.inifile)
            omnirignr = "2"
        End If
        ' Both flags are cleared first and then set only for the connection that changed. A switch
        ' of connection sets both, so the old one stops. OmniRig on rig 1 changed to rig 2 sets
        ' restartOmniRig and clears restartTCI. TCI at the same IP and port sets neither.
        Form1.restartTCI = False
        Form1.restartOmniRig = False
        If oldRadioConn <> radioConn Then
            Form1.restartTCI = True
        End If
        If oldRadioConn <> radioConn Then
            Form1.restartOmniRig = True
        End If
        ' When TCI is kept, it restarts only if the IP or port box differs from the value captured
        ' in Load.
        If radioConn = "TCI" And oldRadioConn = "TCI" Then
            If oldTCIIP <> tbTCIIP.Text Or oldTCIPort <> tbTCIPort.Text Then
                Form1.restartTCI = True
            End If
        End If
        If radioConn = "OmniRig" And oldRigNr <> omnirignr And oldRadioConn = "OmniRig" Then
            Form1.restartOmniRig = True
            Form1.restartTCI = False
        End If
        If cbCommentMini.Checked Then
            INI_WriteValueToFile("General", "ShowCommentMini", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("General", "ShowCommentMini", "0", Form1.inifile)
        End If
        Dim delimiter As String = "~"

        ' Blank and whitespace-only lines are dropped before joining with "~". For example, "CQ",
        ' "", "CQ DX" is stored as "CQ~CQ DX". A line that itself contains "~" comes back as two
        ' lines on the next load.
        spotcomments = String.Join(delimiter, tbSpotComments.Lines.Where(Function(line) Not String.IsNullOrWhiteSpace(line)))
        INI_WriteValueToFile("Misc", "SpotComments", spotcomments, Form1.inifile)

        pstIP = tbPSTIP.Text
        pstPort = tbPSTPort.Text
        Locator = tbLocator.Text
        ' The locator may be empty, but if given it must pass IsValidLocator. It is written only
        ' after the PST checks, so a failing PST check leaves the old locator in the file.
        If Not String.IsNullOrEmpty(Locator) Then
            If Not (IsValidLocator(Locator)) Then
                MsgBox("Locator has a wrong format!")
                Return False
            End If
        End If

        ' PST rotator needs IP, port and locator when enabled. Its IP and port are written only in
        ' that case; disabling it writes just Enabled=0 and keeps the stored address.
        If cbEnablePST.Checked Then
            If String.IsNullOrEmpty(pstIP) Or String.IsNullOrEmpty(pstPort) Or String.IsNullOrEmpty(Locator) Then
                MsgBox("If PST-Rotator is enabled we need: IP, Port and Locator")
                Return False
            End If
            If Not (isValidPort(pstPort)) Then
                MsgBox("Port for PST-Rotator is not valid!")
                Return False
            End If
            If Not (IsIPAddressValid(pstIP)) Then
                MsgBox("IP address for PST-Rotator is not valid!")
                Return False
            End If
            INI_WriteValueToFile("PSTRotator", "IP", pstIP, Form1.inifile)
            INI_WriteValueToFile("PSTRotator", "Port", pstPort, Form1.inifile)
            INI_WriteValueToFile("PSTRotator", "Enabled", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("PSTRotator", "Enabled", "0", Form1.inifile)
        End If
        INI_WriteValueToFile("General", "Locator", Locator, Form1.inifile)
        ' Same pattern as the PST block: the address is checked and written only when UDP receive
        ' is enabled.
        If cbUDPReceive.Checked Then
            If String.IsNullOrEmpty(udpReceiveIP) Or String.IsNullOrEmpty(udpReceivePort) Then
                MsgBox("If UDP receive is enabled we need: IP and Port")
                Return False
            End If
            If Not (isValidPort(udpReceivePort)) Then
                MsgBox("Port for UDP receive is not valid!")
                Return False
            End If
            If Not (IsIPAddressValid(udpReceiveIP)) Then
                MsgBox("IP address for UDP receive is not valid!")
                Return False
            End If
            INI_WriteValueToFile("UDPReceive", "IP", udpReceiveIP, Form1.inifile)
            INI_WriteValueToFile("UDPReceive", "Port", udpReceivePort, Form1.inifile)
            INI_WriteValueToFile("UDPReceive", "Enabled", "1", Form1.inifile)
        Else
            INI_WriteValueToFile("UDPReceive", "Enabled", "0", Form1.inifile)
        End If

        Return True
    End Function

    ''' <summary>
    ''' When the save fails, the dialog stays open with the user's entries so they can be corrected.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If saveMySettings() Then
            'this is going to restart telnet, if that is not needed is evaluated in initApp()
            'parameter is set here
            Form1.fromSetup = True
            ' The form closes first. Form1 then stops every connection and re-initialises, reading
            ' the restart flags set by saveMySettings and the fromSetup flag set just above.
            Close()
            Form1.stopAllConnections()
            Form1.initApp()
        End If
    End Sub

    ''' <summary>
    ''' The UDP address boxes are editable only while UDP is enabled. This also runs when
    ''' restoreSavedValues changes the checkbox.
    ''' </summary>
    Private Sub cbEnableUDP_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnableUDP.CheckedChanged
        If cbEnableUDP.Checked Then
            tbUDPIP.Enabled = True
            tbUDPPort.Enabled = True
        Else
            tbUDPIP.Enabled = False
            tbUDPPort.Enabled = False
        End If

    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Using folderBrowserDialog As New FolderBrowserDialog()
            ' Set the dialog properties as needed
            folderBrowserDialog.Description = "Select a folder"
            folderBrowserDialog.ShowNewFolderButton = True 'Allow the user to create a new folder
            ' The folder picker starts at the current path, or at the program's startup folder
            ' when the box is empty. Cancelling leaves the box unchanged.
            If String.IsNullOrEmpty(tbAdifPath.Text) Then
                folderBrowserDialog.SelectedPath = Application.StartupPath
            Else
                folderBrowserDialog.SelectedPath = tbAdifPath.Text
            End If

            ' Show the dialog to the user
            If folderBrowserDialog.ShowDialog() = DialogResult.OK Then
                ' Get the selected folder path
                Dim selectedFolderPath As String = folderBrowserDialog.SelectedPath
                tbAdifPath.Text = selectedFolderPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Each radio handler refreshes only its own group box.
    ''' </summary>
    Private Sub rbRadioConnTCI_CheckedChanged(sender As Object, e As EventArgs) Handles rbRadioConnTCI.CheckedChanged
        EnableDisableTCI()
    End Sub

    Private Sub rbRadioConnOmniRig_CheckedChanged(sender As Object, e As EventArgs) Handles rbRadioConnOmniRig.CheckedChanged
        EnableDisableOmnirig()
    End Sub
    ''' <summary>
    ''' The TCI group box is enabled exactly when the TCI radio button is checked.
    ''' </summary>
    Private Sub EnableDisableTCI()
        If rbRadioConnTCI.Checked Then
            gbTCI.Enabled = True
        Else
            gbTCI.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The OmniRig group box is enabled exactly when the OmniRig radio button is checked.
    ''' </summary>
    Private Sub EnableDisableOmnirig()
        If rbRadioConnOmniRig.Checked Then
            gbOmniRig.Enabled = True
        Else
            gbOmniRig.Enabled = False
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        tbClublogPassword.PasswordChar = ControlChars.NullChar
    End Sub

    ''' <summary>
    ''' Toggles masking: a "*" mask becomes NullChar, which shows plain text, and any other mask
    ''' becomes "*".
    ''' </summary>
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        If tbClublogPassword.PasswordChar = "*"c Then
            tbClublogPassword.PasswordChar = ControlChars.NullChar
        Else
            tbClublogPassword.PasswordChar = "*"c
        End If
    End Sub

    ''' <summary>
    ''' Same show and hide toggle as for the Clublog password, applied to the QRZ password box.
    ''' </summary>
    Private Sub PictureBox3_Click(sender As Object, e As EventArgs) Handles PictureBox3.Click
        If tbQRZPassword.PasswordChar = "*"c Then
            tbQRZPassword.PasswordChar = ControlChars.NullChar
        Else
            tbQRZPassword.PasswordChar = "*"c
        End If
    End Sub

    ''' <summary>
    ''' Same toggle for the QRZ API key box.
    ''' </summary>
    Private Sub PictureBox4_Click(sender As Object, e As EventArgs) Handles PictureBox4.Click
        If tbQRZAPIKey.PasswordChar = "*"c Then
            tbQRZAPIKey.PasswordChar = ControlChars.NullChar
        Else
            tbQRZAPIKey.PasswordChar = "*"c
        End If
    End Sub
End Class
