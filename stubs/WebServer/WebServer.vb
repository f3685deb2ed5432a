' Stand-in for the web services the program calls over HTTPS: QRZ.com's XML callbook
' (xmldata.qrz.com/xml/current/), QRZ.com's logbook API (logbook.qrz.com/api), Club Log's
' real-time upload (clublog.org/realtime.php), the program's version file
' (www.radio-tools.example/wordp/wp-content/uploads/twigger-version.txt) and the cty.dat download
' (www.country-files.com/bigcty/cty.dat). One TLS server on 127.0.0.1; the Host header picks the
' service. setup-tls.sh (root) makes the certificate and maps the host names to 127.0.0.1.
' Run: mono WebServer.exe [port]   (default 443)
' Data (read on every request): data/accounts.txt, data/callbook.txt, data/version.txt; cty.dat
' comes from Debian's hamradio-files. Accepted uploads are appended as one ADIF record a line to
' received/qrz-logbook.adi and received/clublog.adi. WEBSERVER_DATA and WEBSERVER_RECEIVED
' override the two folders.
Module WebServer
    Private Const PfxFile As String = "/var/lib/webserver-stub/server.pfx"
    Private Const PfxPassword As String = "webserver"
    Private Const CtyFile As String = "/usr/share/hamradio-files/cty.dat"

    Private certificate As X509Certificate2
    Private dataDir As String
    Private receivedDir As String
    Private ReadOnly sessions As New HashSet(Of String)
    Private ReadOnly gate As New Object
    Private nextLogId As Integer = 1000

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 443)
        Dim baseDir As String = FindBaseDir()
        dataDir = If(Environment.GetEnvironmentVariable("WEBSERVER_DATA"), Path.Combine(baseDir, "data"))
        receivedDir = If(Environment.GetEnvironmentVariable("WEBSERVER_RECEIVED"), Path.Combine(baseDir, "received"))
        Directory.CreateDirectory(receivedDir)
        certificate = New X509Certificate2(PfxFile, PfxPassword)

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("WebServer: listening on 127.0.0.1:" & port & ", data " & dataDir & ", received " & receivedDir)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    ' The folder above the exe that holds data/accounts.txt (stubs/WebServer when built in place).
    Private Function FindBaseDir() As String
        Dim dir As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do While dir IsNot Nothing
            If File.Exists(Path.Combine(dir.FullName, "data", "accounts.txt")) Then Return dir.FullName
            dir = dir.Parent
        Loop
        Return Directory.GetCurrentDirectory()
    End Function

#Region "HTTP"
    Private Sub Serve(client As TcpClient)
        Try
            Using client
                Using ssl As New SslStream(client.GetStream(), False)
                    ssl.AuthenticateAsServer(certificate, False, SslProtocols.Tls12, False)
                    Dim head As String = ReadHead(ssl)
                    If head = "" Then Exit Sub
                    Dim lines As String() = head.Split(New String() {vbCrLf}, StringSplitOptions.None)
                    Dim requestLine As String() = lines(0).Split(" "c)
                    Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each line As String In lines.Skip(1)
                        Dim colon As Integer = line.IndexOf(":"c)
                        If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                    Next

                    Dim body As Byte() = New Byte() {}
                    Dim length As Integer = If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0)
                    If length > 0 Then
                        If headers.ContainsKey("Expect") Then Send(ssl, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                        body = ReadBytes(ssl, length)
                    End If

                    Dim host As String = If(headers.ContainsKey("Host"), headers("Host").Split(":"c)(0).ToLowerInvariant(), "")
                    Dim target As String = requestLine(1)
                    Dim query As String = If(target.Contains("?"), target.Substring(target.IndexOf("?"c) + 1), "")
                    Dim urlPath As String = target.Split("?"c)(0)
                    Dim reply = HandleRequest(host, urlPath, query, headers, body)

                    Console.WriteLine("WebServer: " & requestLine(0) & " " & host & urlPath & " -> " & reply.Status)
                    Send(ssl, "HTTP/1.1 " & reply.Status & " " & ReasonPhrase(reply.Status) & vbCrLf &
                         "Content-Type: " & reply.ContentType & vbCrLf &
                         "Content-Length: " & reply.Body.Length & vbCrLf &
                         "Connection: close" & vbCrLf & vbCrLf)
                    ssl.Write(reply.Body, 0, reply.Body.Length)
                    ssl.Flush()
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine("WebServer: connection error: " & ex.Message)
        End Try
    End Sub

    ' Reads up to the blank line that ends the headers; "" when the client closes first.
    Private Function ReadHead(stream As Stream) As String
        Dim head As New StringBuilder()
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Return ""
            head.Append(ChrW(b))
            If head.Length >= 4 AndAlso head.ToString(head.Length - 4, 4) = vbCrLf & vbCrLf Then
                Return head.ToString(0, head.Length - 4)
            End If
        Loop
    End Function

    Private Function ReadBytes(stream As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        Do While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n <= 0 Then Throw New IOException("body ended early")
            done += n
        Loop
        Return buffer
    End Function

    Private Sub Send(stream As Stream, text As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Function ReasonPhrase(status As Integer) As String
        Select Case status
            Case 200 : Return "OK"
            Case 400 : Return "Bad Request"
            Case 403 : Return "Forbidden"
            Case Else : Return "Not Found"
        End Select
    End Function

    Private Function Reply(status As Integer, text As String, Optional contentType As String = "text/plain") As (Status As Integer, ContentType As String, Body As Byte())
        Return (status, contentType, Encoding.UTF8.GetBytes(text))
    End Function

    Private Function HandleRequest(host As String, urlPath As String, query As String, headers As Dictionary(Of String, String), body As Byte()) As (Status As Integer, ContentType As String, Body As Byte())
        Select Case host & urlPath.TrimEnd("/"c)
            Case "xmldata.qrz.com/xml/current"
                Return Reply(200, Callbook(ParseForm(query, "&;")), "text/xml")
            Case "logbook.qrz.com/api"
                Return Reply(200, QrzLogbook(ParseForm(Encoding.UTF8.GetString(body), "&")))
            Case "clublog.org/realtime.php"
                Return ClubLog(If(headers.ContainsKey("Content-Type"), headers("Content-Type"), ""), body)
            Case "www.radio-tools.example/wordp/wp-content/uploads/twigger-version.txt"
                Dim versionFile As String = Path.Combine(dataDir, "version.txt")
                If File.Exists(versionFile) Then Return Reply(200, File.ReadAllText(versionFile).Trim())
            Case "www.country-files.com/bigcty/cty.dat"
                If File.Exists(CtyFile) Then Return (200, "text/plain", File.ReadAllBytes(CtyFile))
        End Select
        Return Reply(404, "Not found")
    End Function

    ' name=value pairs split at any of the separators, values URL-decoded.
    Private Function ParseForm(text As String, separators As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair As String In text.Split(separators.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            Dim eq As Integer = pair.IndexOf("="c)
            If eq > 0 Then result(pair.Substring(0, eq)) = Uri.UnescapeDataString(pair.Substring(eq + 1).Replace("+", " "))
        Next
        Return result
    End Function
#End Region

#Region "Data"
    ' The fields after the service name of each accounts.txt line for that service.
    Private Function Accounts(service As String) As List(Of String())
        Return ReadRecords("accounts.txt").Where(Function(f) f(0) = service).Select(Function(f) f.Skip(1).ToArray()).ToList()
    End Function

    Private Function ReadRecords(fileName As String) As List(Of String())
        Dim result As New List(Of String())
        Dim file As String = Path.Combine(dataDir, fileName)
        If Not IO.File.Exists(file) Then Return result
        For Each line As String In IO.File.ReadAllLines(file)
            If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
            result.Add(line.Split("|"c).Select(Function(f) f.Trim()).ToArray())
        Next
        Return result
    End Function

    ' The fields of the first record of an ADIF text (after <EOH> when there is a header).
    Private Function ParseAdif(text As String) As List(Of KeyValuePair(Of String, String))
        Dim fields As New List(Of KeyValuePair(Of String, String))
        Dim pos As Integer = text.IndexOf("<EOH>", StringComparison.OrdinalIgnoreCase)
        pos = If(pos < 0, 0, pos + 5)
        Do
            Dim open As Integer = text.IndexOf("<"c, pos)
            Dim close As Integer = If(open < 0, -1, text.IndexOf(">"c, open))
            If close < 0 Then Exit Do
            Dim tag As String() = text.Substring(open + 1, close - open - 1).Split(":"c)
            If tag(0).ToUpperInvariant() = "EOR" Then Exit Do
            Dim length As Integer
            If tag.Length < 2 OrElse Not Integer.TryParse(tag(1), length) OrElse close + 1 + length > text.Length Then Exit Do
            fields.Add(New KeyValuePair(Of String, String)(tag(0).ToUpperInvariant(), text.Substring(close + 1, length)))
            pos = close + 1 + length
        Loop
        Return fields
    End Function

    Private Function HasQsoFields(fields As List(Of KeyValuePair(Of String, String))) As Boolean
        Return {"CALL", "QSO_DATE", "TIME_ON"}.All(Function(name) fields.Any(Function(f) f.Key = name AndAlso f.Value.Trim() <> ""))
    End Function

    Private Sub KeepQso(fileName As String, fields As List(Of KeyValuePair(Of String, String)))
        Dim line As String = String.Concat(fields.Select(Function(f) "<" & f.Key & ":" & f.Value.Length & ">" & f.Value & " ")) & "<EOR>"
        SyncLock gate
            File.AppendAllText(Path.Combine(receivedDir, fileName), line & vbLf)
        End SyncLock
    End Sub
#End Region

#Region "Services"
    ' QRZ.com XML callbook: login (username, password) gives a session key; a lookup (s, callsign)
    ' with a known key gives the record. Keys live as long as the server.
    Private Function Callbook(q As Dictionary(Of String, String)) As String
        Dim key As String = ""
        Dim errorText As String = ""
        If q.ContainsKey("username") Then
            Dim user As String = q("username")
            Dim pass As String = If(q.ContainsKey("password"), q("password"), "")
            If Accounts("qrz").Any(Function(a) a.Length >= 2 AndAlso String.Equals(a(0), user, StringComparison.OrdinalIgnoreCase) AndAlso a(1) = pass) Then
                key = Guid.NewGuid().ToString("N")
                SyncLock gate
                    sessions.Add(key)
                End SyncLock
            Else
                errorText = "Username/password incorrect"
            End If
        Else
            SyncLock gate
                If q.ContainsKey("s") AndAlso sessions.Contains(q("s")) Then key = q("s")
            End SyncLock
            If key = "" Then errorText = "Session Timeout"
        End If

        Dim xml As New StringBuilder("<?xml version=""1.0"" encoding=""utf-8"" ?>" & vbLf & "<QRZDatabase version=""1.34"">" & vbLf)
        If key <> "" AndAlso q.ContainsKey("callsign") Then
            Dim lookupCall As String = q("callsign").Trim().ToUpperInvariant()
            Dim record As String() = ReadRecords("callbook.txt").FirstOrDefault(Function(r) r(0).ToUpperInvariant() = lookupCall)
            If record Is Nothing Then
                errorText = "Not found: " & lookupCall
            Else
                xml.Append("  <Callsign>" & vbLf)
                ' Only these seven fields are filled, taken in the order of the callbook.txt
                ' fields; QRZ.com's XML service returns many more, such as addr1, state, zip, lat
                ' and lon.
                Dim names As String() = {"call", "fname", "name", "addr2", "country", "grid", "dxcc"}
                For i As Integer = 0 To Math.Min(names.Length, record.Length) - 1
                    xml.Append("    <" & names(i) & ">" & System.Security.SecurityElement.Escape(record(i)) & "</" & names(i) & ">" & vbLf)
                Next
                xml.Append("  </Callsign>" & vbLf)
            End If
        End If
        xml.Append("  <Session>" & vbLf)
        If key <> "" Then xml.Append("    <Key>" & key & "</Key>" & vbLf)
        If errorText <> "" Then xml.Append("    <Error>" & System.Security.SecurityElement.Escape(errorText) & "</Error>" & vbLf)
        xml.Append("    <GMTime>" & DateTime.UtcNow.ToString("ddd MMM d HH:mm:ss yyyy", Globalization.CultureInfo.InvariantCulture) & "</GMTime>" & vbLf)
        xml.Append("  </Session>" & vbLf & "</QRZDatabase>" & vbLf)
        Return xml.ToString()
    End Function

    ' QRZ.com logbook API: KEY, ACTION=INSERT, ADIF; the QSO goes to received/qrz-logbook.adi.
    Private Function QrzLogbook(form As Dictionary(Of String, String)) As String
        Dim key As String = If(form.ContainsKey("KEY"), form("KEY"), "")
        If Not Accounts("qrzlogbook").Any(Function(a) a.Length >= 1 AndAlso a(0) = key) Then Return "RESULT=FAIL&REASON=invalid api key"
        ' Only INSERT is handled, and any other action fails here; QRZ.com's logbook API also
        ' accepts other actions such as STATUS, FETCH and DELETE.
        If Not form.ContainsKey("ACTION") OrElse form("ACTION").ToUpperInvariant() <> "INSERT" Then Return "RESULT=FAIL&REASON=unsupported action"
        Dim fields = ParseAdif(If(form.ContainsKey("ADIF"), form("ADIF"), ""))
        If Not HasQsoFields(fields) Then Return "RESULT=FAIL&REASON=ADIF needs CALL, QSO_DATE and TIME_ON"
        ' Every QSO with the three fields is appended, duplicates included, and an OPTION field is
        ' ignored; QRZ.com refuses a duplicate QSO unless OPTION=REPLACE is sent.
        KeepQso("qrz-logbook.adi", fields)
        Return "RESULT=OK&LOGID=" & Interlocked.Increment(nextLogId) & "&COUNT=1"
    End Function

    ' Club Log real-time upload: multipart email, password, callsign, api, adif; the QSO goes to
    ' received/clublog.adi. A wrong login is refused with 403.
    Private Function ClubLog(contentType As String, body As Byte()) As (Status As Integer, ContentType As String, Body As Byte())
        Dim form As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim marker As Integer = contentType.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase)
        If marker >= 0 Then
            Dim boundary As String = "--" & contentType.Substring(marker + 9).Trim(""""c)
            For Each part As String In Encoding.UTF8.GetString(body).Split(New String() {boundary}, StringSplitOptions.None)
                Dim split As Integer = part.IndexOf(vbCrLf & vbCrLf)
                Dim nameAt As Integer = part.IndexOf("name=""")
                If split < 0 OrElse nameAt < 0 OrElse nameAt > split Then Continue For
                Dim name As String = part.Substring(nameAt + 6, part.IndexOf(""""c, nameAt + 6) - nameAt - 6)
                Dim value As String = part.Substring(split + 4)
                If value.EndsWith(vbCrLf) Then value = value.Substring(0, value.Length - 2)
                form(name) = value
            Next
        End If

        Dim field = Function(n As String) If(form.ContainsKey(n), form(n), "")
        If Not Accounts("clublog").Any(Function(a) a.Length >= 3 AndAlso String.Equals(a(0), field("email"), StringComparison.OrdinalIgnoreCase) _
                                          AndAlso a(1) = field("password") AndAlso String.Equals(a(2), field("callsign"), StringComparison.OrdinalIgnoreCase)) Then
            Return Reply(403, "Login rejected: wrong email, password or callsign")
        End If
        ' Any non-empty api value is accepted here; Club Log checks it against the application
        ' keys it has issued.
        If field("api") = "" Then Return Reply(403, "Missing API key")
        Dim fields = ParseAdif(field("adif"))
        If Not HasQsoFields(fields) Then Return Reply(400, "Invalid ADIF: needs CALL, QSO_DATE and TIME_ON")
        KeepQso("clublog.adi", fields)
        Return Reply(200, "OK")
    End Function
#End Region
End Module
