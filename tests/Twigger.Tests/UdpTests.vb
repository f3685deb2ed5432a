Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text

''' <summary>QSOs received as ADIF over UDP, contact info sent as XML, the PST rotator.</summary>
Public Class UdpTests
    ''' <summary>
    ''' Recreated empty by each Apply, so a test's Single() finds exactly the one daily file it
    ''' caused.
    ''' </summary>
    Private ReadOnly adifDir As String = Path.Combine(Dir, "udp-adif")

    ''' <summary>Writes the INI and applies it the way Setup's save does (stopAllConnections, initApp).</summary>
    Private Sub Apply(ParamArray entries As String())
        If Directory.Exists(adifDir) Then Directory.Delete(adifDir, True)
        Directory.CreateDirectory(adifDir)
        ' Unlike UseRadio, the given entries are appended rather than merged, so callers only add
        ' keys the base lacks; WriteIni groups them into their sections.
        WriteIni({"General|Callsign=DL9TST", "General|RadioConn=TCI", "General|IsDataMigrated=1", "General|AdifPath=" & adifDir,
                  "TCI|IP=127.0.0.1", "TCI|Port=1", "Misc|Debug=0"}.Concat(entries).ToArray())
        OnUi(Sub() Forms.Form1.Show())
        ' initApp runs only after the country count shows, so Load has got that far before the
        ' connections are rebuilt.
        Assert.True(WaitFor(Function() Forms.Form1.lblCountryCount.Text.StartsWith("Countries loaded: ")))
        OnUi(Sub()
                 Forms.Form1.fromSetup = True
                 Forms.Form1.stopAllConnections()
                 Forms.Form1.initApp()
             End Sub)
    End Sub

    Private Shared Sub Send(port As Integer, text As String)
        Using c As New UdpClient()
            Dim data = Encoding.ASCII.GetBytes(text)
            c.Send(data, data.Length, "127.0.0.1", port)
        End Using
    End Sub

    ''' <summary>
    ''' Receive is called only once Available shows data, so the polled lambda never blocks the UI
    ''' thread. If no datagram arrives within 5 seconds, the assertion fails; otherwise one
    ''' datagram's text is returned.
    ''' </summary>
    Private Shared Function Receive(peer As UdpClient) As String
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        Dim data As Byte() = Nothing
        Assert.True(WaitFor(Function()
                                If peer.Available > 0 Then data = peer.Receive(from)
                                Return data IsNot Nothing
                            End Function, 5))
        Return Encoding.ASCII.GetString(data)
    End Function

    ''' <summary>Raises a form's private event handler as its control would.</summary>
    Private Shared Sub Raise(form As Object, handler As String, e As EventArgs)
        ' The handler is found by name among non-public instance methods and called with Nothing
        ' as sender; a wrong name gives Nothing from GetMethod and the call throws.
        form.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Nothing, e})
    End Sub

    <Fact>
    Public Sub ReceivedAdifIsLoggedWithCountryInSqliteGridAndDailyFile()
        Apply("UDPReceive|Enabled=1", "UDPReceive|IP=127.0.0.1", "UDPReceive|Port=47311")
        OnUi(Sub()
                 Assert.Equal("UDP in: 127.0.0.1:47311", Forms.Form1.lblUDPReceive.Text)
                 Assert.Equal(Drawing.Color.Lime, Forms.Form1.lblUDPReceive.ForeColor)
             End Sub)
        ' Today's UTC date in yyyyMMdd form, used both in the sent records and in the expected
        ' file line.
        Dim d = Date.UtcNow.ToString("yyyyMMdd")
        ' two records, the last without <EOR>, 4- and 6-digit TIME_ON, SUBMODE over MODE
        Send(47311, $"<CALL:6>KH6UDP <QSO_DATE:8>{d} <TIME_ON:4>1432 <FREQ:6>14.074 <MODE:3>FT8 <RST_SENT:3>-10 <EOR>" &
                    $"<call:6>JA1UDP <qso_date:8>{d} <time_on:6>143315 <freq:5>7.074 <mode:4>MFSK <submode:3>FT4")
        ' A length of 99 runs past the one-character value, which must show the parse error
        ' message.
        Send(47311, "<CALL:99>X")
        Assert.True(WaitFor(Function() Forms.Form1.lblMsg.Text = "Error parsing ADIF from UDP!"))
        ' country sent with the record, no TIME_ON
        Send(47311, $"<CALL:6>G4UDPX <QSO_DATE:8>{d} <FREQ:6>21.074 <MODE:3>FT8 <DXCC:3>227 <COUNTRY:6>France <EOR>")

        Dim calls = {"KH6UDP", "JA1UDP", "G4UDPX"}
        ' Only these three calls are counted, since the shared database may hold rows from other
        ' tests.
        Assert.True(WaitFor(Function() Forms.Form1.DataGridViewLog.Rows.Cast(Of DataGridViewRow).Count(Function(r) calls.Contains(CStr(r.Cells("Callsign").Value))) = 3))
        OnUi(Sub()
                 Dim row = Forms.Form1.DataGridViewLog.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Callsign").Value) = "KH6UDP")
                 Assert.Equal("Hawaii", row.Cells("COUNTRY").Value)
             End Sub)
        Dim rows = New SQLiteLogger(DbFile).LoadAllQSOs_List().Where(Function(q) calls.Contains(q.Callsign)).ToDictionary(Function(q) q.Callsign)
        ' KH6UDP carried no country, so it is resolved from CTY data; G4UDPX's own DXCC and
        ' country are kept, with source UDP.
        Assert.Equal({"110", "Hawaii", "CTY"}, {rows("KH6UDP").DXCC, rows("KH6UDP").COUNTRY, rows("KH6UDP").CountrySource})
        ' JA1UDP is stored as FT4 because SUBMODE wins over MODE MFSK.
        Assert.Equal({"339", "Japan", "FT4"}, {rows("JA1UDP").DXCC, rows("JA1UDP").COUNTRY, rows("JA1UDP").MODE})
        Assert.Equal({"227", "France", "UDP"}, {rows("G4UDPX").DXCC, rows("G4UDPX").COUNTRY, rows("G4UDPX").CountrySource})
        ' TIME_ON 1432 becomes 14:32:00, 143315 becomes 14:33:15, and a missing TIME_ON is stored
        ' as zero.
        Assert.Equal({New TimeSpan(14, 32, 0), New TimeSpan(14, 33, 15), TimeSpan.Zero}, {rows("KH6UDP").TIME_ON.Value, rows("JA1UDP").TIME_ON.Value, rows("G4UDPX").TIME_ON.Value})
        Assert.Equal(14.074, rows("KH6UDP").FREQ.Value, 3)

        ' Only lines ending in <EOR> are records; a count of three means the broken datagram added
        ' none.
        Dim lines = File.ReadAllLines(Directory.GetFiles(adifDir, "Twigger_*.adi").Single()).Where(Function(l) l.EndsWith("<EOR>")).ToList()
        Assert.Equal(3, lines.Count)
        ' In the file, TIME_ON is padded to 143200, FREQ gets six decimals (length 9) and an
        ' upper-case BAND is added.
        Assert.StartsWith($"<CALL:6>KH6UDP <QSO_DATE:8>{d} <TIME_ON:6>143200 <FREQ:9>14.074000 <BAND:3>20M", lines(0))
    End Sub

    <Fact>
    Public Sub QsoWrittenToDailyFileIsSentAsContactInfoXml()
        ' The peer is bound before Apply, so the XML sent after the write has somewhere to arrive.
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 47312))
            Apply("UDP|Enabled=1", "UDP|IP=127.0.0.1", "UDP|Port=47312")
            OnUi(Sub()
                     Assert.Equal("UDP out: 127.0.0.1:47312", Forms.Form1.lblUDPinfo.Text)
                     Forms.Form1.logDataNew = New Form1.LogData With {.Callsign = "oh2udp", .TXFreq = 14074, .RXFreq = 14075.5, .Mode = "FT8",
                         .RSTSent = "-10", .RSTRec = "-12", .QSODateTime = New Date(2024, 5, 6, 7, 8, 9), .GUID = Guid.NewGuid().ToString()}
                     Forms.Form1.WriteAdifFileDaily()
                 End Sub)
            Dim xml = Receive(peer)
            ' Frequencies go out as kHz times 100: 14074 gives 1407400 and 14075.5 gives 1407550.
            ' The lowercase call is sent upper-cased.
            For Each part In {"<contactinfo>", "<app>Twigger</app>", "<mycall>DL9TST</mycall>", "<timestamp>2024-05-06 07:08:09</timestamp>", "<rxfreq>1407550</rxfreq>",
                              "<txfreq>1407400</txfreq>", "<mode>FT8</mode>", "<call>OH2UDP</call>", "<snt>-10</snt>", "<rcv>-12</rcv>"}
                Assert.Contains(part, xml)
            Next
            ' The same QSO lands in the daily file, with date and time taken from QSODateTime.
            Assert.Contains("<CALL:6>OH2UDP <QSO_DATE:8>20240506 <TIME_ON:6>070809", File.ReadAllText(Directory.GetFiles(adifDir, "Twigger_*.adi").Single()))
        End Using
    End Sub

    <Fact>
    Public Sub AzimuthFieldsTurnTheRotator()
        Using rotator As New UdpClient(New IPEndPoint(IPAddress.Loopback, 47313))
            Apply("General|Locator=JO40HD", "PSTRotator|Enabled=1", "PSTRotator|IP=127.0.0.1", "PSTRotator|Port=47313")
            OnUi(Sub()
                     Dim letter As New KeyPressEventArgs("a"c)
                     ' A letter typed into the mini window's azimuth box is marked handled, so it
                     ' never reaches the text.
                     Raise(Forms.mini, "tbAzimuth_KeyPress", letter)
                     Assert.True(letter.Handled)
                     Forms.Form1.tbAzimuth.Text = "45"
                     Raise(Forms.Form1, "tbAzimuth_KeyDown", New KeyEventArgs(Keys.Enter))
                 End Sub)
            ' The azimuth goes out zero-padded to three digits, so 45 becomes 045.
            Assert.Equal("<PST><AZIMUTH>045</AZIMUTH><TRACK>1</TRACK></PST>", Receive(rotator))
            OnUi(Sub()
                     Forms.Form1.tbAzimuth.Text = "400"
                     Raise(Forms.Form1, "lblBtnPSTGo_Click", EventArgs.Empty)
                     ' 400 is rejected with the range message before anything is sent.
                     Assert.Equal("AZ must be 0-360", Forms.Form1.lblMsg.Text)
                     Forms.mini.tbAzimuth.Text = "360"
                     Raise(Forms.mini, "lblBtnPSTGo_Click", EventArgs.Empty)
                 End Sub)
            ' the next datagram is the mini window's: 400 sent nothing
            Assert.Equal("<PST><AZIMUTH>360</AZIMUTH><TRACK>1</TRACK></PST>", Receive(rotator))
        End Using
    End Sub

    <Fact>
    Public Sub AdifReaderSkipsHeaderAndRejectsBrokenFields()
        ' Text before <EOH> is skipped, field names match regardless of case, a bare <EOR> yields
        ' no record, and an absent field reads as an empty string.
        Dim records = AdifRecordReader.ReadRecords("WSJT-X log <PROGRAMID:6>WSJT-X <EOH> <call:5>K1ABC <Mode:3>FT8 <EOR> <EOR> <CALL:4>G4AB<EOR>").ToList()
        Assert.Equal(2, records.Count)
        Assert.Equal({"K1ABC", "FT8", ""}, {AdifRecordReader.Value(records(0), "CALL"), AdifRecordReader.Value(records(0), "MODE"), AdifRecordReader.Value(records(0), "PROGRAMID")})
        Assert.Equal("G4AB", AdifRecordReader.Value(records(1), "CALL"))
        ' An unclosed tag, a length past the data, a negative or non-numeric length and a record
        ' without <EOR> all throw; ToList forces the reading inside Assert.Throws.
        For Each broken In {"<CALL:5>K1ABC <EOR> <MODE:3", "<CALL:9>K1ABC<EOR>", "<CALL:-1>K1ABC<EOR>", "<CALL:x>K1ABC<EOR>", "<CALL:5>K1ABC"}
            Assert.Throws(Of InvalidDataException)(Sub() AdifRecordReader.ReadRecords(broken).ToList())
        Next
    End Sub

    <Fact>
    Public Sub CountryResolvesExactCallThenSuffixThenLongestPrefixAndNotMaritime()
        Dim today = Date.UtcNow
        Dim dxcc = Function(callsign As String) CountryService.Resolve(callsign, today).DXCC
        Assert.Equal("110", dxcc("K6HI"))        ' exact entry of Hawaii, prefix K would give the USA
        Assert.Equal("110", dxcc("K1ABC/KH6"))   ' suffix as prefix
        Assert.Equal("291", dxcc("K1ABC/M"))     ' mobile: M (England) is not taken
        Assert.Equal("110", dxcc("KH6ABC"))      ' longest prefix KH6 before K
        Assert.Equal("223", dxcc("G4ABC/P"))
        ' A /MM or /AM suffix resolves to no entity at all.
        Assert.Equal("", dxcc("K6HI/MM"))
        Assert.Equal("", dxcc("G4ABC/AM"))
        ' One day earlier the same call resolves to no entity, so resolution depends on the date
        ' passed.
        Assert.Equal("", CountryService.Resolve("K1ABC", today.AddDays(-1)).DXCC)
        Dim qrz As New Dictionary(Of String, String) From {{"call", "K1ABC"}, {"dxcc", "110"}}
        ' The QRZ data counts only when its call matches, so K1ABD falls back to CTY.
        Assert.Equal("QRZ", CountryService.Resolve("K1ABC", today, qrz).Source)
        Assert.Equal("CTY", CountryService.Resolve("K1ABD", today, qrz).Source)
    End Sub

    <Fact>
    Public Sub AzimuthCheckAcceptsZeroTo360()
        OnUi(Sub()
                 Assert.True(helper.ValidateAzimuthInput("0"))
                 Assert.True(helper.ValidateAzimuthInput("360"))
                 For Each value In {"361", "-1", "", "4.5"}
                     Forms.Form1.lblMsg.Text = ""
                     Assert.False(helper.ValidateAzimuthInput(value))
                     ' 361 and -1 start with 3 or -, giving the range message; the empty string
                     ' and 4.5 get the integer message.
                     Assert.Equal(If(value.StartsWith("3") OrElse value.StartsWith("-"), "AZ must be 0-360", "AZ must be integer"), Forms.Form1.lblMsg.Text)
                 Next
             End Sub)
    End Sub
End Class
