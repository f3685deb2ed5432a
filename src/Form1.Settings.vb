' Loads the program's settings from the INI file into Form1's fields and controls, and shows the
' connection state of the radio, telnet, UDP receiver and QRZ through label texts, colours and the
' tray icon. It also saves and restores form geometry and uploads single QSOs to the QRZ logbook
' API. readIni reads each key with an empty default, mostly treats only "1" as on, and calls
' writeConnStatus to paint the QRZ indicator, so the two share the main form, the mini form and
' the tray. SavePosition and RestorePosition share one "Geometry-" section per form name in the
' same INI file. UploadQSOToQRZ builds an ADIF record from a LogData and posts it synchronously.
Imports System.Net
Imports System.Text

Imports System.IO


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Declare Variables - tci



    ' settings

    'telnet config

    'Load Settings from INI File

    ' Class-wides Variables

    ' Network related Variables

    'UDP Receive

    'RUDP

    'QRZcom

    'ClubLogs


    'PSTRotator

    Sub writeConnStatus(state As String, txt As String, conntype As String)
        ' Dispatches on conntype first and then on state. An unrecognised conntype changes
        ' nothing, and for QRZ an unrecognised state leaves the label colours as they were. Each
        ' branch updates the main form and the mini form together, so the two views show the same
        ' state.
        Dim connStatusTXT As String
        Select Case conntype
            Case "TCI"
                ' With an empty device name the text is "TCI: " plus txt. Otherwise the device
                ' name leads, e.g. device "D" and txt "ok" give "D: ok (TCI)".
                If TCIinterface.tcidevice = "" Then
                    connStatusTXT = "TCI: " & txt
                    Me.LblRadioStatus.Text = connStatusTXT
                Else
                    connStatusTXT = TCIinterface.tcidevice & ": " & txt & " (TCI)"
                    Me.LblRadioStatus.Text = connStatusTXT
                End If

                ' Only running and error switch the tray icon. Any other state greys the labels
                ' but leaves the tray icon as the last running or error call set it.
                Select Case state
                    Case "running"
                        Me.lblRXFreq.ForeColor = Color.Lime
                        Me.lblTXFreq.ForeColor = Color.Lime
                        mini.lblMiniFreq.ForeColor = Color.Lime
                        Me.LblRadioStatus.ForeColor = Color.LimeGreen
                        tray.Icon = My.Resources.twigger_online

                    Case "error"
                        Me.lblRXFreq.ForeColor = Color.Gray
                        Me.lblTXFreq.ForeColor = Color.Gray
                        Me.LblRadioStatus.ForeColor = Color.OrangeRed
                        mini.lblMiniFreq.ForeColor = Color.OrangeRed
                        tray.Icon = My.Resources.twigger_offline
                        Exit Sub
                    Case Else
                        Me.lblRXFreq.ForeColor = Color.Gray
                        Me.lblTXFreq.ForeColor = Color.Gray
                        Me.LblRadioStatus.ForeColor = Color.Gray
                        mini.lblMiniFreq.ForeColor = Color.Gray
                        Exit Sub
                End Select

            Case "OmniRig"
                ' OmniRig shows txt unchanged, without the prefix or suffix that TCI adds.
                Me.LblRadioStatus.Text = txt
                Select Case state
                    Case "running"
                        Me.lblRXFreq.ForeColor = Color.Lime
                        Me.lblTXFreq.ForeColor = Color.Lime
                        mini.lblMiniFreq.ForeColor = Color.Lime
                        Me.LblRadioStatus.ForeColor = Color.LimeGreen
                        tray.Icon = My.Resources.twigger_online
                    Case "error"
                        Me.lblRXFreq.ForeColor = Color.Gray
                        Me.lblTXFreq.ForeColor = Color.Gray
                        Me.LblRadioStatus.ForeColor = Color.OrangeRed
                        mini.lblMiniFreq.ForeColor = Color.OrangeRed
                        tray.Icon = My.Resources.twigger_offline
                        Exit Sub
                    Case Else
                        Me.lblRXFreq.ForeColor = Color.Gray
                        Me.lblTXFreq.ForeColor = Color.Gray
                        Me.LblRadioStatus.ForeColor = Color.Gray
                        mini.lblMiniFreq.ForeColor = Color.Gray
                        Exit Sub
                End Select


            Case "Telnet"
                ' The telnet label's visibility follows the telnetEnabled field as readIni left
                ' it, whatever state is passed in.
                If telnetEnabled = True Then
                    Me.lblTelnetInfo.Visible = True
                Else
                    Me.lblTelnetInfo.Visible = False
                End If
                Me.lblTelnetInfo.Text = txt
                Select Case state
                    ' commStateTelnet is true only in the running state, and only then are the
                    ' send-spot labels shown on both forms. Spots are therefore offered only while
                    ' the telnet link is reported up.
                    Case "running"
                        Me.lblTelnetInfo.ForeColor = Color.Lime
                        Me.lblSendSpot.Visible = True
                        mini.lblSendSpot.Visible = True
                        commStateTelnet = True
                    Case "error"
                        Me.lblTelnetInfo.ForeColor = Color.OrangeRed
                        Me.lblSendSpot.Visible = False
                        mini.lblSendSpot.Visible = False
                        commStateTelnet = False
                    Case Else
                        Me.lblTelnetInfo.ForeColor = Color.Gray
                        Me.lblSendSpot.Visible = False
                        mini.lblSendSpot.Visible = False
                        commStateTelnet = False
                End Select

            Case "UDPReceive"
                If RUDPEnabled Then
                    Me.lblUDPReceive.Visible = True
                    Me.lblUDPReceive.Text = "UDP in: " & Me.RUDPIP.ToString() & ":" & Me.RUDPPort
                Else
                    Me.lblUDPReceive.Visible = True
                    Me.lblUDPReceive.Text = ""
                End If

                Select Case state
                    Case "running"
                        Me.lblUDPReceive.ForeColor = Color.Lime
                    Case "error"
                        Me.lblUDPReceive.ForeColor = Color.OrangeRed
                    Case Else
                        Me.lblUDPReceive.ForeColor = Color.Gray
                End Select
            Case "QRZ"
                ' QRZ colours the label background rather than the text, and it tells running
                ' (green) apart from active (lime green). readIni sends only running and disabled.
                Select Case state
                    Case "running"
                        Me.lblQRZcom.BackColor = Color.Green
                        mini.lblQRZcom.BackColor = Color.Green
                    Case "active"
                        Me.lblQRZcom.BackColor = Color.LimeGreen
                        mini.lblQRZcom.BackColor = Color.LimeGreen
                    Case "error"
                        Me.lblQRZcom.BackColor = Color.OrangeRed
                        mini.lblQRZcom.BackColor = Color.OrangeRed
                    Case "disabled"
                        Me.lblQRZcom.BackColor = Color.DarkGray
                        mini.lblQRZcom.BackColor = Color.DarkGray
                End Select
        End Select

    End Sub
    ''' <summary>
    ''' Each key is read with an empty default, so a missing key behaves like an empty value, and
    ''' flags count as on only for the exact string "1". It needs inifile, mini, settings,
    ''' consoleout and tray to exist, because it applies many values to those forms as soon as they
    ''' are read.
    ''' </summary>
    Sub readIni()
        ' This Start message is written under whatever Logger settings exist before the Debug key
        ' further down is applied.
        Logger.WriteDebug("Form1: readIni() Start", 0)

        Dim loadMiniTMP As String
        Dim hidemainTMP As String
        Dim udpactive As String
        Dim qrzEnabledTMP As String
        Dim qrzpw As String
        Dim qrzUploadTMP As String
        Dim qrzApiKeyEncrypted As String
        Dim clublogUploadTMP As String
        Dim clublogPWEncrypted As String
        Dim telnetEnabledTMP As String
        Dim pstEnabledTMP As String
        Dim RUDPEnabledTMP As String

        Dim ontop, hideInTaskbarTMP, HideToTray As String

        Me.radioConn = helper.INI_ReadValueFromFile("General", "RadioConn", "", Me.inifile)
        If Me.radioConn = "" Then
            Me.radioConn = "TCI"
        End If

        Dim rigNrTMP As String = helper.INI_ReadValueFromFile("OmniRig", "RigNr", "", Me.inifile)
        ' Empty or "1" selects rig 1 and "2" selects rig 2. Any other value leaves OmniRigNr
        ' unchanged.
        If rigNrTMP = "" Or rigNrTMP = "1" Then
            OmniRigNr = 1
        ElseIf rigNrTMP = "2" Then
            OmniRigNr = 2
        End If
        ''''Read TCI IP from INI-File
        Me.TCIIP = helper.INI_ReadValueFromFile("TCI", "IP", "", Me.inifile)
        ''''Read TCI Port from INI-File
        Me.TCIPort = helper.INI_ReadValueFromFile("TCI", "Port", "", Me.inifile)
        '''Read Callsign from INI-File into Class Variable
        myCallsign = helper.INI_ReadValueFromFile("General", "Callsign", "", Me.inifile)

        '''Read Adif Path from INI-File into Class Variable
        Me.adifpath = helper.INI_ReadValueFromFile("General", "AdifPath", "", Me.inifile)
        ' An empty path falls back to currdir silently. A path that does not exist also falls back
        ' to currdir, but with a message box so the user sees the change.
        If String.IsNullOrEmpty(adifpath) Then
            'assign current path if adifpath is empty
            adifpath = currdir
        Else
            If Not System.IO.Directory.Exists(adifpath) Then
                'switch to current / e.g. default configuration if the given file path is not available
                MsgBox("Adif path " + adifpath + " does not exist. Using directory of application")
                adifpath = currdir
            End If
        End If

        'Is data already migrated to database format?
        Dim isMigrated As String = helper.INI_ReadValueFromFile("General", "IsDataMigrated", "", Me.inifile)
        ' Empty or "0" means not migrated and "1" means migrated. Other values leave
        ' IsDataMigrated as it was.
        If String.IsNullOrEmpty(isMigrated) OrElse isMigrated = "0" Then
            Me.IsDataMigrated = False
        ElseIf isMigrated = "1" Then
            Me.IsDataMigrated = True
        End If

        '''Read UDP activity and IP and Port from INI-File into String
        Me.udpip = helper.INI_ReadValueFromFile("UDP", "IP", "", Me.inifile)
        Me.udpport = helper.INI_ReadValueFromFile("UDP", "Port", "", Me.inifile)
        udpactive = helper.INI_ReadValueFromFile("UDP", "Enabled", "", Me.inifile)
        ' UDP send is active only for "1". The IP and port are kept as raw strings and are not
        ' checked here.
        If udpactive = "1" Then
            Me.udpactivated = True
        Else
            Me.udpactivated = False
        End If

        hideInTaskbarTMP = helper.INI_ReadValueFromFile("Misc", "HideInTaskbar", "", Me.inifile)
        HideToTray = helper.INI_ReadValueFromFile("Misc", "HideOnClose", "", Me.inifile)
        loadMiniTMP = helper.INI_ReadValueFromFile("Misc", "LoadMini", "", Me.inifile)

        ''' Starts application minimized - so the opening form needs to be the mini form.
        hidemainTMP = helper.INI_ReadValueFromFile("Misc", "HideMain", "", Me.inifile)
        ' When hidemain is off, the main window is forced to the Normal state. When it is on,
        ' WindowState is left as it is.
        If hidemainTMP = "1" Then
            Me.hidemain = True
        Else
            Me.hidemain = False
            Me.WindowState = FormWindowState.Normal
        End If
        ' The mini form is shown here whatever hidemain says, so both forms can be visible at
        ' once.
        If loadMiniTMP = "1" Then
            mini.Show()
        End If

        Me.Text = Application.ProductName & " by ZENRIDOR - V " & Application.ProductVersion & " (" & myCallsign & ")"

        'Capture Close action and minimize not to close the application when set on the settings page
        If HideToTray = "1" Then
            Me.HideOnClose = True
        Else
            Me.HideOnClose = False
        End If
        tray.Text = Application.ProductName & " - " & myCallsign

        ' Remove the Program from the windows taskbar
        If hideInTaskbarTMP = "1" Then
            Me.HideInTaskbar = True
        Else
            Me.HideInTaskbar = False
        End If

        ' Without a TCI IP, TCI port or callsign, the settings form is opened topmost, and the
        ' main form gives up TopMost so it cannot cover it.
        If Me.TCIIP = "" Or Me.TCIPort = "" Or myCallsign = "" Then
            iniLoaded = False
            Me.TopMost = False
            settings.TopMost = True
            settings.Show()
        End If

        ontop = helper.INI_ReadValueFromFile("Misc", "OnTop", "", Me.inifile)

        ' OnTop is applied after the check above, so a stored "1" makes the main form topmost
        ' again even if it was just cleared there.
        If ontop = "1" Then
            Me.TopMost = True
            Me.BringToFront()
            Me.ToolStripMenuItemOnTop.BackColor = Color.CadetBlue
        Else
            Me.TopMost = False
            Me.ToolStripMenuItemOnTop.BackColor = Color.DimGray
        End If

        Dim debugTMP As String = helper.INI_ReadValueFromFile("Misc", "Debug", "", inifile)
        ' Debug "1" turns on debug logging and shows the console window. Any other value switches
        ' both off and hides the console, so a later run of readIni can also turn debugging off.
        If debugTMP = "1" Then
            debugLog = True
            consoleout.Show()
            Logger.DebugEnabled = True
            Logger.DebugConsole = True
            Dim prgversion As String = Application.ProductVersion
            Logger.WriteDebug("Form1: Load() Start Debug", 0)
            Logger.WriteDebug("Form1: Load() Version: " & prgversion, 0)
        Else
            debugLog = False
            Logger.DebugEnabled = False
            Logger.DebugConsole = False
            consoleout.Hide()
        End If

        'QRZcom
        qrzEnabledTMP = helper.INI_ReadValueFromFile("QRZ", "Enabled", "", inifile)
        ' QRZ lookup stays enabled only when Enabled is "1" and both user and password are
        ' present. The stored password is encrypted and is decrypted once here into
        ' qrzpwdecrypted, and the indicator is painted through writeConnStatus to match.
        If qrzEnabledTMP = "1" Then
            qrzenabled = True
            qrzuser = helper.INI_ReadValueFromFile("QRZ", "User", "", inifile)

            qrzpw = helper.INI_ReadValueFromFile("QRZ", "Pw", "", inifile)
            If qrzuser = "" Or qrzpw = "" Then
                qrzenabled = False
                writeConnStatus("disabled", "", "QRZ")
            Else
                qrzpwdecrypted = Encryptor.Decrypt(qrzpw, "ENCRYPTION_KEY_PLACEHOLDER")
                writeConnStatus("running", "", "QRZ")
            End If
        Else
            qrzenabled = False
            writeConnStatus("disabled", "", "QRZ")
        End If

        'QRZcom Upload
        qrzUploadTMP = helper.INI_ReadValueFromFile("QRZ", "UploadEnabled", "", inifile)
        ' The API key decrypted here is the value that UploadQSOToQRZ checks for emptiness before
        ' posting anything.
        If qrzUploadTMP = "1" Then
            qrzupload = True
            qrzApiKeyEncrypted = helper.INI_ReadValueFromFile("QRZ", "APIKey", "", inifile)
            qrzapikey = Encryptor.Decrypt(qrzApiKeyEncrypted, "ENCRYPTION_KEY_PLACEHOLDER")
        Else
            qrzupload = False
            qrzapikey = ""
        End If

        'ClubLog
        clublogUploadTMP = helper.INI_ReadValueFromFile("Clublog", "UploadEnabled", "", inifile)
        ' Disabling ClubLog upload clears the email and password fields, so values from an earlier
        ' call do not remain.
        If clublogUploadTMP = "1" Then
            clublogupload = True
            clublogemail = helper.INI_ReadValueFromFile("Clublog", "Email", "", inifile)
            clublogPWEncrypted = helper.INI_ReadValueFromFile("Clublog", "Password", "", inifile)
            clublogpassword = Encryptor.Decrypt(clublogPWEncrypted, "ENCRYPTION_KEY_PLACEHOLDER")
        Else
            clublogupload = False
            clublogemail = ""
            clublogpassword = ""
        End If

        telnetEnabledTMP = helper.INI_ReadValueFromFile("Telnet", "Enabled", "", inifile)
        If telnetEnabledTMP = "1" Then
            telnetEnabled = True
            telnethost = helper.INI_ReadValueFromFile("Telnet", "Host", "", inifile)
            telnetport = helper.INI_ReadValueFromFile("Telnet", "Port", "", inifile)
            telnetuser = helper.INI_ReadValueFromFile("Telnet", "User", "", inifile)
            'sanity check
            If telnethost = "" Or telnetport = "" Or telnetuser = "" Then
                telnetEnabled = False
            End If

        Else
            telnetEnabled = False
            telnethost = ""
            telnetport = ""
            telnetuser = ""
        End If

        ' Extended comment field section
        Dim showCMT As String = helper.INI_ReadValueFromFile("General", "ShowCommentMini", "", inifile)
        ' Showing the comment row raises the mini form's minimum height from 106 to 127, giving 21
        ' more pixels for the comment label and box.
        If showCMT = "1" Then
            ShowCommentMini = True
            mini.MinimumSize = New Point(293, 127)
            mini.LblComment.Visible = True
            mini.tbComment.Visible = True
        Else
            ShowCommentMini = False
            mini.MinimumSize = New Point(293, 106)
            mini.LblComment.Visible = False
            mini.tbComment.Visible = False

        End If

        Dim spotcom As String = helper.INI_ReadValueFromFile("Misc", "SpotComments", "", inifile)
        ' Spot comments are stored as one "~"-separated string, e.g. "CQ~CQ DX" becomes {"CQ", "CQ
        ' DX"}. An empty or missing key gives the seven built-in defaults instead.
        If String.IsNullOrEmpty(spotcom) Then
            'add some default comments if empty
            Dim comments As String() = {"CQ", "CQ DX", "CQ CONTEST", "CQ Special Event Station", "CQ States", "CQ Asia", "CQ SA"}
            spotComments = comments
        Else
            spotComments = spotcom.Split("~"c)
        End If

        'PSTRotor
        pstEnabledTMP = helper.INI_ReadValueFromFile("PSTRotator", "Enabled", "", inifile)
        ' The azimuth box and go button on both forms are enabled only when PSTRotator is on. The
        ' IP and port below are read in either case.
        If pstEnabledTMP = "1" Then
            pstenabled = True
            Me.tbAzimuth.Enabled = True
            Me.lblBtnPSTGo.Visible = True
            mini.tbAzimuth.Enabled = True
            mini.lblBtnPSTGo.Visible = True
        Else
            pstenabled = False
            Me.tbAzimuth.Enabled = False
            Me.lblBtnPSTGo.Visible = False
            mini.tbAzimuth.Enabled = False
            mini.lblBtnPSTGo.Visible = False
        End If
        pstip = helper.INI_ReadValueFromFile("PSTRotator", "IP", "", inifile)
        pstport = helper.INI_ReadValueFromFile("PSTRotator", "Port", "", inifile)

        '''Read Own callsign's locator from INI-File into Class Variable
        locator = helper.INI_ReadValueFromFile("General", "Locator", "", inifile)

        Dim usePrevAZI As String = helper.INI_ReadValueFromFile("QRZ", "UseAZPrevQSO", "", inifile)
        ' This flag is kept in the QRZ section but is read whether or not QRZ is enabled.
        If usePrevAZI = "1" Then
            UseAZPrevQSO = True
        Else
            UseAZPrevQSO = False
        End If

        Dim RUDPIPtmp As String
        Dim RUDPPorttmp As String

        RUDPEnabledTMP = helper.INI_ReadValueFromFile("UDPReceive", "Enabled", "", inifile)
        If RUDPEnabledTMP = "1" Then
            RUDPEnabled = True

            RUDPIPtmp = helper.INI_ReadValueFromFile("UDPReceive", "IP", "", inifile)
            RUDPPorttmp = helper.INI_ReadValueFromFile("UDPReceive", "Port", "", inifile)

            ' The endpoint is first checked by the helper validators, and Parse and CInt then run
            ' inside a Try as a second guard. Either failure disables UDP receive with a message
            ' and leaves RUDPIP and RUDPPort as they were.
            If Not (helper.IsIPAddressValid(RUDPIPtmp)) Or Not (helper.isValidPort(RUDPPorttmp)) Then
                MsgBox("IP " & RUDPIPtmp & " or Port " & RUDPPorttmp & " invalid for UDP receive")
                RUDPEnabled = False
            Else
                Try
                    RUDPIP = System.Net.IPAddress.Parse(RUDPIPtmp)
                    RUDPPort = CInt(RUDPPorttmp)
                Catch ex As Exception
                    MsgBox("IP or Port invalid for UDP receive")
                    RUDPEnabled = False
                End Try
            End If
        Else
            RUDPEnabled = False
        End If

        helper.CheckDonationKey()

        iniLoaded = True
        Logger.WriteDebug("Form1: readIni() End", 0)
    End Sub
    ''' <summary>
    ''' DoubleBuffered is protected on Control, so it is set through reflection with NonPublic
    ''' binding. The control named DataGridViewLog is skipped, but recursion still descends into its
    ''' children, so every other control in the tree is covered depth-first.
    ''' </summary>
    Public Sub EnableDoubleBufferingForAllControls(control As Control)
        If control.Name <> "DataGridViewLog" Then
            Dim doubleBufferProp As System.Reflection.PropertyInfo = control.GetType().GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
            If doubleBufferProp IsNot Nothing Then
                doubleBufferProp.SetValue(control, True, Nothing)
            End If
        End If

        For Each childControl As Control In control.Controls
            EnableDoubleBufferingForAllControls(childControl)
        Next
    End Sub

    'Restore position and size for Form
    Public Sub RestorePosition(ByVal frm As Form, ByVal app_name As String)
        ' Each key defaults to the form's current RestoreBounds value, so a missing key keeps that
        ' edge, and a form with no saved section keeps its current bounds. A non-numeric stored
        ' value makes CInt throw, and the Catch then shows a message box and leaves the bounds
        ' unchanged.
        Try
            Dim control_left As String = helper.INI_ReadValueFromFile("Geometry-" & frm.Name, "Left", CStr(frm.RestoreBounds.Left), Me.inifile)
            Dim control_top As String = helper.INI_ReadValueFromFile("Geometry-" & frm.Name, "Top", CStr(frm.RestoreBounds.Top), Me.inifile)
            Dim control_wid As String = helper.INI_ReadValueFromFile("Geometry-" & frm.Name, "Width", CStr(frm.RestoreBounds.Width), Me.inifile)
            Dim control_hgt As String = helper.INI_ReadValueFromFile("Geometry-" & frm.Name, "Height", CStr(frm.RestoreBounds.Height), Me.inifile)

            frm.SetBounds(CInt(control_left), CInt(control_top), CInt(control_wid), CInt(control_hgt))


        Catch
            MsgBox("exception restore")
        End Try
    End Sub

    'Save position and size of Objects (Form)
    Public Sub SavePosition(ByVal frm As Form, ByVal app_name As String)

        ' WindowState is stored as its integer value, e.g. Maximized as 2. RestorePosition reads
        ' only the four bound keys.
        helper.INI_WriteValueToFile("Geometry-" & frm.Name, "WindowState", CStr(CInt(frm.WindowState)), Me.inifile)

        ' When the form is minimized or maximized, Left/Top/Width/Height describe that state.
        ' RestoreBounds is saved instead so that the normal-window geometry is kept.
        If frm.WindowState = FormWindowState.Normal Then

            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Left", CStr(frm.Left), Me.inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Top", CStr(frm.Top), Me.inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Width", CStr(frm.Width), Me.inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Height", CStr(frm.Height), Me.inifile)
        Else

            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Left", CStr(frm.RestoreBounds.Left), Me.inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Top", CStr(frm.RestoreBounds.Top), Me.inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Width", CStr(frm.RestoreBounds.Width), Me.inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Height", CStr(frm.RestoreBounds.Height), Me.inifile)
        End If

    End Sub

    ''' <summary>
    ''' Posts one QSO to the QRZ logbook API as an INSERT action. It runs synchronously on the
    ''' calling thread and reports its outcome only through Logger, never to the caller.
    ''' </summary>
    Public Sub UploadQSOToQRZ(log As LogData, apiKey As String, callsign As String)

        Logger.WriteDebug("Form1: UploadQSOToQRZ() start", 1)

        ' A missing key, or any missing core field below, ends the method before any network
        ' traffic.
        If String.IsNullOrEmpty(apiKey) Then
            Logger.WriteDebug("Form1: UploadQSOToQRZ() NOT OK. API key missing!", 2)
            Exit Sub
        Else
            Logger.WriteDebug("Form1: UploadQSOToQRZ() OK. apikey available!", 1)
        End If

        ' Only the callsign, band, mode, date and frequency are checked. TimeStartAdif, RSTSent
        ' and RSTRec are used unchecked below, and a Nothing RST value would throw on .Length,
        ' which the Catch logs.
        If log Is Nothing OrElse
       String.IsNullOrEmpty(log.Callsign) OrElse
       String.IsNullOrEmpty(log.Band) OrElse
       String.IsNullOrEmpty(log.Mode) OrElse
       String.IsNullOrEmpty(log.DateStartAdif) OrElse
       String.IsNullOrEmpty(log.TXFreqAdif) Then
            Logger.WriteDebug("Form1: UploadQSOToQRZ() NOT OK. LogData missing or invalid fields!", 2)
            Exit Sub
        Else
            Logger.WriteDebug("Form1: UploadQSOToQRZ() OK. LogData available!", 1)
        End If

        Dim apiUrl As String = "https://logbook.qrz.com/api"


        Try
            Dim adifLogEntry As New StringBuilder()
            adifLogEntry.Append("<ADIF_VER:5>3.1.0><EOH>" & vbCrLf)
            ' Each ADIF field is written as <NAME:length>value, where length is the character
            ' count, e.g. band "20M" gives "<BAND:3>20M ".
            adifLogEntry.AppendFormat("<CALL:{0}>{1} ", log.Callsign.Length, log.Callsign)
            adifLogEntry.AppendFormat("<BAND:{0}>{1} ", log.Band.Length, log.Band)
            adifLogEntry.AppendFormat("<MODE:{0}>{1} ", log.Mode.Length, log.Mode)
            ' QSO_DATE and TIME_ON use fixed lengths of 8 and 6, so DateStartAdif and
            ' TimeStartAdif must already be in YYYYMMDD and HHMMSS form.
            adifLogEntry.AppendFormat("<QSO_DATE:8>{0} ", log.DateStartAdif)
            adifLogEntry.AppendFormat("<TIME_ON:6>{0} ", log.TimeStartAdif)
            adifLogEntry.AppendFormat("<RST_SENT:{0}>{1} ", log.RSTSent.Length, log.RSTSent)
            adifLogEntry.AppendFormat("<RST_RCVD:{0}>{1} ", log.RSTRec.Length, log.RSTRec)
            ' A decimal comma is turned into a point before the length is taken, e.g. "14,074"
            ' becomes "14.074" with length 6.
            Dim freqText As String = log.TXFreqAdif.Replace(",", ".")
            adifLogEntry.AppendFormat("<FREQ:{0}>{1} ", freqText.Length, freqText)
            adifLogEntry.AppendFormat("<STATION_CALLSIGN:{0}>{1} ", callsign.Length, callsign)
            adifLogEntry.Append("<EOR>")

            Logger.WriteDebug("Form1: UploadQSOToQRZ() OK. adif built!", 1)
            Logger.WriteDebug("ADIF-String (QRZ): " & adifLogEntry.ToString, 4)

            ' Both the key and the ADIF text are percent-escaped so that characters such as <, >
            ' and & survive the form encoding.
            Dim postData As String = String.Format("KEY={0}&ACTION=INSERT&ADIF={1}",
                                                Uri.EscapeDataString(apiKey),
                                                Uri.EscapeDataString(adifLogEntry.ToString))
            Dim byteArray As Byte() = Encoding.UTF8.GetBytes(postData)

            ' HTTP-Request build
            Dim request As HttpWebRequest = CType(WebRequest.Create(apiUrl), HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength is the UTF-8 byte count of the body, which is plain ASCII after
            ' escaping.
            request.ContentLength = byteArray.Length

            ' send POST data to stream
            Using stream As Stream = request.GetRequestStream()
                stream.Write(byteArray, 0, byteArray.Length)
            End Using

            ' get response from QRZ.com
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    Dim result As String = reader.ReadToEnd()
                    ' Success is judged by the substring RESULT=OK in the response body. Any other
                    ' answer is only logged.
                    If result.Contains("RESULT=OK") Then
                        Logger.WriteDebug("Form1: UploadQSOToQRZ() finish OK", 1)
                    Else
                        Logger.WriteDebug("Form1: UploadQSOToQRZ() finish NOT OK. response=" + result, 2)
                    End If
                End Using
            End Using

        Catch ex As Exception
            ' Network, HTTP and null-field exceptions are all caught and logged here, so the
            ' method does not throw to its caller.
            Logger.WriteDebug("Form1: Exception UploadQSOToQRZ() ex=" + ex.Message, 2)
        End Try

    End Sub


End Class
