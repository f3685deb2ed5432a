''' <summary>
''' QRZ.com lookup, uploads to the QRZ.com logbook and Club Log, the update check,
''' against the web stand-in on 443 (a fresh copy of its data and received folders per test).
''' </summary>
Public Class WebTests
    Implements IDisposable

    Private Const Entropy As String = "ENCRYPTION_KEY_PLACEHOLDER" ' Setup's (settings.vb)
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "webtests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly data As String = Path.Combine(work, "data")
    Private ReadOnly received As String = Path.Combine(work, "received")
    Private server As Process

    Public Sub New()
        Directory.CreateDirectory(data)
        For Each f In Directory.GetFiles(Path.GetFullPath(Path.Combine(Dir, "../../../../../stubs/WebServer/data")))
            File.Copy(f, Path.Combine(data, Path.GetFileName(f)))
        Next
        Environment.SetEnvironmentVariable("WEBSERVER_DATA", data)
        Environment.SetEnvironmentVariable("WEBSERVER_RECEIVED", received)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the server comes first, so it is no longer running when its folders are
        ' deleted.
        StopWeb()
        Directory.Delete(work, True)
    End Sub

    Private Sub StartWeb()
        server = StartStandIn("WebServer.exe", "443")
    End Sub

    Private Sub StopWeb()
        If server Is Nothing Then Return
        server.Kill()
        server.WaitForExit()
        server = Nothing
    End Sub

    ''' <summary>Writes the INI with the given QRZ / Club Log secrets stored as Setup stores them and applies it.</summary>
    Private Sub ApplyIni(qrzPw As String, apiKey As String, clubPw As String)
        ' Every secret goes through Encryptor.Encrypt with the same Entropy Setup uses, so readIni
        ' has to decrypt it back; an empty key or password is still encrypted, which is how the
        ' lookup tests run without upload credentials.
        WriteIni("General|Callsign=DL9TST", "General|Locator=JN58TD", "General|IsDataMigrated=1",
                 "TCI|IP=127.0.0.1", "TCI|Port=1", "Misc|Debug=0",
                 "QRZ|Enabled=1", "QRZ|User=DL9TST", "QRZ|Pw=" & Encryptor.Encrypt(qrzPw, Entropy),
                 "QRZ|UploadEnabled=1", "QRZ|APIKey=" & Encryptor.Encrypt(apiKey, Entropy),
                 "Clublog|UploadEnabled=1", "Clublog|Email=dl9tst@example.org", "Clublog|Password=" & Encryptor.Encrypt(clubPw, Entropy))
        ' Show must run before readIni because the form's Load sets the INI path; calling ApplyIni
        ' again later just rereads the rewritten file into the already loaded form.
        OnUi(Sub()
                 Forms.Form1.Show() ' its Load sets the INI path (once)
                 Forms.Form1.readIni()
             End Sub)
    End Sub

    ''' <summary>
    ''' The expected ADIF records pair TXFreq 14074 with BAND 20M and FREQ 14.074000; the fixed time
    ''' becomes the 8-digit QSO_DATE and 6-digit TIME_ON fields.
    ''' </summary>
    Private Function Qso(callsign As String) As Form1.LogData
        Return New Form1.LogData With {.Callsign = callsign, .TXFreq = 14074, .Mode = "FT8", .RSTSent = "-10", .RSTRec = "+05",
                                       .QSODateTime = New Date(2024, 1, 2, 3, 4, 5)}
    End Function

    Private Function Kept(fileName As String) As String()
        Dim f = Path.Combine(received, fileName)
        Return If(File.Exists(f), File.ReadAllLines(f), New String() {})
    End Function

    <Fact>
    Public Sub QrzQueryFillsNameQthLocatorAzimuthAndShowsRefusedLogin()
        StartWeb()
        ApplyIni("qrzpass", "", "")
        OnUi(Sub()
                 Dim f = Forms.Form1
                 ' A callbook hit fills name, QTH, locator and azimuth; the azimuth 14 goes with
                 ' the home locator that ApplyIni wrote.
                 f.qrzQuery("DL1ABC")
                 Assert.Equal({"Hans Muster", "Berlin, Germany", "JO62QM", "14"}, {f.tbName.Text, f.tbQTH.Text, f.tbLocator.Text, f.tbAzimuth.Text})
                 Assert.Equal(Drawing.Color.Green, f.lblQRZcom.BackColor)
                 f.qrzQuery("ZZ9ZZZ") ' not in the callbook: nothing filled
                 Assert.Equal({"", "", ""}, {f.tbName.Text, f.tbQTH.Text, f.tbLocator.Text})
             End Sub)
        ' Only the QRZ password changes here; a refused login turns the label OrangeRed and leaves
        ' the name field empty.
        ApplyIni("wrong", "", "")
        OnUi(Sub()
                 Forms.Form1.qrzQuery("K1ABC")
                 Assert.Equal(Drawing.Color.OrangeRed, Forms.Form1.lblQRZcom.BackColor)
                 Assert.Equal("", Forms.Form1.tbName.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub UploadQsoToQrzKeepsItAndWrongKeyIsRefused()
        StartWeb()
        ApplyIni("qrzpass", "A1B2-C3D4-E5F6-7890", "clubpass")
        ' The key and callsign are passed from what readIni loaded, so this also covers the
        ' encrypted key round-tripping through the INI.
        OnUi(Sub() Forms.Form1.UploadQSOToQRZ(Qso("DL1ABC"), Forms.Form1.qrzapikey, Form1.myCallsign))
        ' Assert.Single checks that exactly one record arrived and returns it; Contains then
        ' matches only the leading fields.
        Assert.Contains("<CALL:6>DL1ABC <BAND:3>20M <MODE:3>FT8 <QSO_DATE:8>20240102 <TIME_ON:6>030405", Assert.Single(Kept("qrz-logbook.adi")))
        ApplyIni("qrzpass", "BAD-KEY", "clubpass")
        OnUi(Sub() Forms.Form1.UploadQSOToQRZ(Qso("K1ABC"), Forms.Form1.qrzapikey, Form1.myCallsign))
        Assert.Single(Kept("qrz-logbook.adi"))
    End Sub

    <Fact>
    Public Sub UploadQsoToClublogKeepsItAndWrongPasswordIsRefused()
        StartWeb()
        ApplyIni("qrzpass", "A1B2-C3D4-E5F6-7890", "clubpass")
        ' Club Log takes the email and decrypted password where QRZ takes an API key; the record
        ' kept has the same leading fields.
        OnUi(Sub() Forms.Form1.UploadQSOToClublog(Qso("DL1ABC"), Forms.Form1.clublogemail, Forms.Form1.clublogpassword, Form1.myCallsign))
        Assert.Contains("<CALL:6>DL1ABC <BAND:3>20M <MODE:3>FT8 <QSO_DATE:8>20240102 <TIME_ON:6>030405", Assert.Single(Kept("clublog.adi")))
        ' Only the Club Log password is wrong now, so the second upload must be refused and the
        ' file keeps one record.
        ApplyIni("qrzpass", "A1B2-C3D4-E5F6-7890", "wrong")
        OnUi(Sub() Forms.Form1.UploadQSOToClublog(Qso("K1ABC"), Forms.Form1.clublogemail, Forms.Form1.clublogpassword, Form1.myCallsign))
        Assert.Single(Kept("clublog.adi"))
    End Sub

    <Fact>
    Public Sub UpdateCheckOpensUpdaterForNewerAndMarksPrereleaseForOlder()
        StartWeb()
        Dim check = Sub(served As String)
                        File.WriteAllText(Path.Combine(data, "version.txt"), served)
                        Dim t = OnUi(Function() Forms.updater.CheckVersionAsync())
                        Assert.True(WaitFor(Function() t.IsCompleted))
                    End Sub
        ' Strips any earlier prerelease marker so that each comparison starts from the plain
        ' title.
        Dim title = OnUi(Function() Forms.Form1.Text.Replace("P R E R E L E A S E   ", ""))
        OnUi(Sub() Forms.Form1.Text = title)
        ' When the served version equals the running one, the updater stays hidden and the title
        ' is left as it is.
        check(OnUi(Function() Application.ProductVersion)) ' the same: nothing
        Assert.False(OnUi(Function() Forms.updater.Visible))
        Assert.Equal(title, OnUi(Function() Forms.Form1.Text))
        check("0.9") ' older
        ' An older served version means the running build is ahead, so the title gains the
        ' prerelease prefix.
        Assert.Equal("P R E R E L E A S E   " & title, OnUi(Function() Forms.Form1.Text))
        check("99.0.0") ' newer: the update window, closing by itself
        OnUi(Sub()
                 Assert.True(Forms.updater.Visible)
                 Assert.Equal("99.0.0", Forms.updater.lblLatestVersion.Text)
             End Sub)
        ' Given a longer wait of 12 than the other WaitFor calls, since the updater has to close
        ' by itself.
        Assert.True(WaitFor(Function() Not Forms.updater.Visible, 12))
    End Sub

    <Fact>
    Public Sub QrzSessionExpiryLogsInAgainAndLookupsAreCached()
        StartWeb()
        ApplyIni("qrzpass", "", "")
        Assert.Equal("John", QrzLookup.myGetDicValue(OnUi(Function() QrzLookup.GetQrzData("K1ABC")), "fname"))
        StopWeb()
        ' A lower-case call with a trailing space still hits the entry stored for K1ABC.
        Assert.Equal("John", QrzLookup.myGetDicValue(OnUi(Function() QrzLookup.GetQrzData("k1abc ")), "fname")) ' from the cache
        StartWeb() ' a new server knows no session: the old key gets "Session Timeout", then one new login
        Dim r = OnUi(Function() QrzLookup.GetQrzData("G4XYZ"))
        ' An empty error with filled name and grid shows that the retry after the new login
        ' succeeded within the same GetQrzData call.
        Assert.Equal({"", "Jane", "IO91WM"}, {QrzLookup.myGetDicValue(r, "error"), QrzLookup.myGetDicValue(r, "fname"), QrzLookup.myGetDicValue(r, "grid")})
    End Sub

    ''' <summary>Serves one fixed callbook reply on 443 (stand-in stopped), returns the error of a fresh login.</summary>
    Private Function LoginErrorFor(session As String, pw As String) As String
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 443)
        listener.Start()
        Dim served = Task.Run(Sub()
                                  ' Accepts a single connection, so each call serves one request,
                                  ' the login.
                                  Using client = listener.AcceptTcpClient(), ssl As New Net.Security.SslStream(client.GetStream())
                                      ssl.AuthenticateAsServer(New Security.Cryptography.X509Certificates.X509Certificate2("/var/lib/webserver-stub/server.pfx", "webserver"))
                                      Dim head As New Text.StringBuilder
                                      ' Reads the request head byte by byte until the blank line
                                      ' that ends it; any body is not read.
                                      Do Until head.ToString().EndsWith(vbCrLf & vbCrLf)
                                          head.Append(ChrW(ssl.ReadByte()))
                                      Loop
                                      ' The caller's fragment is placed inside Session, which is
                                      ' where the cases put Error, Message, Key or GMTime.
                                      Dim body = Text.Encoding.UTF8.GetBytes("<QRZDatabase><Session>" & session & "</Session></QRZDatabase>")
                                      Dim head2 = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                      ssl.Write(head2, 0, head2.Length)
                                      ssl.Write(body, 0, body.Length)
                                  End Using
                              End Sub)
        ' Finally stops the listener even when the lookup throws, which frees the port for the
        ' next call.
        Try
            Return OnUi(Function()
                            ' User and password are set directly instead of through the INI, and
                            ' each case passes its own password.
                            Forms.Form1.qrzuser = "DL9TST"
                            Forms.Form1.qrzpwdecrypted = pw
                            Return QrzLookup.myGetDicValue(QrzLookup.GetQrzData("JA1XYZ"), "error")
                        End Function)
        Finally
            listener.Stop()
        End Try
    End Function

    <Fact>
    Public Sub QrzLoginErrorPrecedence()
        Assert.Equal("QRZ username or password missing", LoginErrorFor("", "")) ' before any request
        ' Error wins over Message and over a present Key; a Message alone becomes the error; with
        ' neither and no Key the code reports the missing session key.
        Assert.Equal("bad", LoginErrorFor("<Error>bad</Error><Message>note</Message><Key>k1</Key>", "p1"))
        Assert.Equal("note", LoginErrorFor("<Message>note</Message>", "p2"))
        Assert.Equal("QRZ session key missing", LoginErrorFor("<GMTime>now</GMTime>", "p3"))
    End Sub

    <Fact>
    Public Sub UploadsWriteAdifLengthPrefixesOfTheValues()
        StartWeb()
        ApplyIni("qrzpass", "A1B2-C3D4-E5F6-7890", "clubpass")
        ' The call is upper-cased, so "dl1abc/p" becomes <CALL:8>DL1ABC/P; each prefix counts the
        ' value's characters, and FREQ keeps a point although the German culture set below would
        ' write a comma.
        Dim expected = "<CALL:8>DL1ABC/P <BAND:3>20M <MODE:3>FT8 <QSO_DATE:8>20240102 <TIME_ON:6>030405 <RST_SENT:3>-10 <RST_RCVD:3>+05 <FREQ:9>14.074000 <STATION_CALLSIGN:6>DL9TST <EOR>"
        OnUi(Sub()
                 Dim culture = Threading.Thread.CurrentThread.CurrentCulture
                 Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE") ' 14,074000 in the LogData
                 Try
                     Forms.Form1.UploadQSOToQRZ(Qso("dl1abc/p"), Forms.Form1.qrzapikey, Form1.myCallsign)
                     Forms.Form1.UploadQSOToClublog(Qso("dl1abc/p"), Forms.Form1.clublogemail, Forms.Form1.clublogpassword, Form1.myCallsign)
                 Finally
                     ' Restores the culture so later work on the UI thread is not formatted the
                     ' German way.
                     Threading.Thread.CurrentThread.CurrentCulture = culture
                 End Try
             End Sub)
        Assert.Equal(expected, Assert.Single(Kept("qrz-logbook.adi")))
        Assert.Equal(expected, Assert.Single(Kept("clublog.adi")))
    End Sub

    <Fact>
    Public Sub CompareVersionsByNumericParts()
        OnUi(Sub()
                 Dim u = Forms.updater
                 Assert.Equal({0, 1, -1, -1, 1}, {u.CompareVersions("1.2", "1.2.0"), u.CompareVersions("1.10", "1.9"),
                              u.CompareVersions("1.0.0", "1.0.1"), u.CompareVersions("2", "10"), u.CompareVersions("1.0.0.1", "1.0")})
                 ' A part that is not a number throws FormatException instead of being skipped.
                 Assert.Throws(Of FormatException)(Function() u.CompareVersions("1.0.0+abc", "1.0.0"))
             End Sub)
    End Sub

    <Fact>
    Public Sub SetupStoresSecretsThatReadIniDecrypts()
        ' This INI holds no secrets at all; the Setup save below is what writes them.
        WriteIni("General|Callsign=DL9TST", "General|IsDataMigrated=1", "TCI|IP=127.0.0.1", "TCI|Port=1", "Misc|Debug=0")
        OnUi(Sub()
                 Forms.Form1.Show()
                 Dim s = Forms.settings
                 s.Show()
                 s.cbQRZenabled.Checked = True : s.tbQRZUser.Text = "DL9TST" : s.tbQRZPassword.Text = "qrzpass"
                 s.cbQRZUpload.Checked = True : s.tbQRZAPIKey.Text = "A1B2-C3D4-E5F6-7890"
                 s.cbClublogEnabled.Checked = True : s.tbClublogEmail.Text = "dl9tst@example.org" : s.tbClublogPassword.Text = "clubpäss" ' kept as typed, not ASCII only
                 s.btnSave.PerformClick()
             End Sub)
        ' The plain password must not appear anywhere in the saved file.
        Assert.DoesNotContain("qrzpass", File.ReadAllText(IniFile))
        OnUi(Sub()
                 Dim f = Forms.Form1
                 ' After the save, Form1 holds the decrypted values, including the non-ASCII
                 ' password.
                 Assert.Equal({"qrzpass", "A1B2-C3D4-E5F6-7890", "clubpäss"}, {f.qrzpwdecrypted, f.qrzapikey, f.clublogpassword})
             End Sub)
    End Sub
End Class
