' Shared helpers for the main form: reading and writing settings in an INI file through the
' Windows profile-string API, validating typed input (IP addresses, ports, grid locators,
' azimuths) and mapping frequencies to band names. The donation-key routines derive an
' eight-character hex key from the callsign and product name, store the outcome in the INI file
' and switch Form1's donate and callsign controls. The geographic helpers convert between
' Maidenhead locators and coordinates and compute bearings. GetDetailsByCallsign resolves a
' callsign against the country list, which Initialize must store before any lookup. Several
' routines read Form1 state directly, such as inifile, myCallsign and adifpath.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports System.Data.SQLite

Module helper

    ''' <summary>
    ''' Stays Nothing until Initialize runs; GetDetailsByCallsign loops over it, so a lookup made
    ''' before Initialize throws.
    ''' </summary>
    Private countryData As List(Of CountryInfo)

    Private debugfile As String
    ''' <summary>
    ''' Ansi marshalling sends strings as single-byte text; the function fills the caller's buffer
    ''' and returns the number of characters copied, not counting the terminating null.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns nonzero on success and zero on failure.
    ''' </summary>
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private fs As System.IO.FileStream
    Private debugAbort As Boolean = False

    ''' <summary>
    ''' Initializes the helper module with necessary data dependencies.
    ''' </summary>
    ''' <param name="data">The list of CountryInfo objects required for callsign lookups.</param>
    Public Sub Initialize(data As List(Of CountryInfo))
        countryData = data
    End Sub

    ''' <summary>
    ''' The parameter and return value are untyped, so the path is late-bound and the result comes
    ''' back as a boxed Boolean; File.Exists is False for a directory or an invalid path.
    ''' </summary>
    Public Function checkAdifExists(adiffile)
        If System.IO.File.Exists(adiffile) Then
            Return True
        Else
            Return False
        End If
    End Function


    'wird geladen beim start.
    Public Sub checkINIExists(inifile)
        ' When the INI file is missing, Form1 gives up TopMost and the settings form is raised
        ' above it, so the user can enter the values that create the file.
        If (System.IO.File.Exists(inifile)) Then
            Form1.iniLoaded = True
        Else
            Form1.iniLoaded = False
            Form1.TopMost = False
            settings.TopMost = True
            settings.Show()
        End If

    End Sub

    Public Function INI_ReadValueFromFile(strSection As String, strKey As String, strDefault As String, strFile As String) As String
        ' The API writes into this 1024-space buffer and truncates longer values to fit; the
        ' Substring then keeps only the count it reports, removing the padding and the null, so a
        ' stored "abc" returns 3 and yields "abc".
        Dim strReturnedString As String = Space$(1024)
        Dim strLengthRead As Integer = GetPrivateProfileString(strSection, strKey, strDefault, _
                                                         strReturnedString, strReturnedString.Length, strFile)
        Return strReturnedString.Substring(0, strLengthRead)
    End Function

    Public Function INI_WriteValueToFile(strSection As String, strKey As String, strValue As String, strFile As String) As Boolean
        ' The integer result converts implicitly to Boolean: any nonzero value becomes True, zero
        ' becomes False.
        Return WritePrivateProfileString(strSection, strKey, strValue, strFile)
    End Function

    ''' <summary>
    ''' Null or empty input returns an empty string instead of a hash. Otherwise the result is
    ''' always 32 lowercase hex characters, two for each of the 16 MD5 bytes; failures are logged
    ''' and also return an empty string.
    ''' </summary>
    Public Function GetMD5Hash(input As String) As String
        Try
            If String.IsNullOrEmpty(input) Then Return String.Empty

            Using md5Provider As MD5 = MD5.Create()

                Dim inputBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(input)
                Dim hashBytes As Byte() = md5Provider.ComputeHash(inputBytes)

                Dim sb As New StringBuilder()
                For Each b As Byte In hashBytes
                    ' "x2" writes each byte as two lowercase hex digits with a leading zero, so
                    ' byte 10 becomes "0a".
                    sb.Append(b.ToString("x2"))
                Next

                Return sb.ToString()
            End Using
        Catch ex As Exception
            Logger.WriteDebug($"helper.GetMD5Hash error: {ex.Message}", 2)
            Return String.Empty
        End Try
    End Function

    Private Function CleanString(input As String) As String
        ' Entfernt alle nicht druckbaren Zeichen wie \0
        Return New String(input.Where(Function(c) Not Char.IsControl(c)).ToArray())
    End Function

    ''' <summary>
    ''' The text is converted with CInt, which throws on non-numeric input, and read as a signed
    ''' ARGB value; alpha is dropped and red, green and blue are packed as 0xRRGGBB. Example:
    ''' "-16776961" is ARGB FF0000FF, giving r=0, g=0, b=255 and a result of 255.
    ''' </summary>
    Function GetARGBFromValue(wert As String)
        Dim iColor As Integer
        Dim oDrawingColor As Drawing.Color

        oDrawingColor = Drawing.Color.FromArgb(CInt(wert))

        Dim r As Integer = oDrawingColor.R ' Get Red component value
        Dim g As Integer = oDrawingColor.G ' Get Green component value
        Dim b As Integer = oDrawingColor.B ' Get Blue component value
        ' Shifts bind tighter than Or in VB, so this evaluates as (r<<16) Or (g<<8) Or b.
        iColor = r << 16 Or g << 8 Or b
        Return iColor
    End Function

    ''' <summary>
    ''' Scans every process whose name contains the fixed fragment, asks WMI for its command line
    ''' and compares it with this executable's path. If a different process was started from the
    ''' same path, the user is told, Application.Exit is requested and the method returns; the
    ''' caller's code after this call still runs.
    ''' </summary>
    Public Sub checkRunningInstance()
        Dim ownProcessId As Double = Process.GetCurrentProcess().Id
        Dim procID As Double
        Dim procs() As Process = Process.GetProcesses()
        Dim thisfile As String = Application.ExecutablePath
        Dim file As String

        Dim p As Process


        Try
            Logger.WriteDebug("helper: checkRunningInstance() checking if an instance of the program is already running from the same directory", 0)

            ' Any exception, such as a command line that cannot be read, ends the whole scan in
            ' the Catch block, which only logs it.
            For Each p In procs
                If InStr(p.ProcessName.ToLower, "twigger") > 0 Then
                    Logger.WriteDebug("helper: checkRunningInstance() We found a running instance", 0)
                    Using searcher As New ManagementObjectSearcher("SELECT CommandLine FROM Win32_Process " & _
                                "WHERE ProcessId = " & CStr(p.Id))

                        For Each match As ManagementObject In searcher.Get()

                            procID = p.Id
                            ' Quotes are stripped before the case-insensitive, trimmed comparison
                            ' below, so a match requires the command line to be exactly the
                            ' executable path; a command line carrying arguments does not match.
                            file = Replace(match("CommandLine").ToString, """", "")

                            ' The current process also passes the name filter, so its own entry is
                            ' skipped here.
                            If procID <> ownProcessId Then

                                Logger.WriteDebug("helper: checkRunningInstance() found ProcID=" & procID & " this ProcID=" & ownProcessId, 0)


                                If Trim(LCase(file)) = Trim(LCase(thisfile)) Then
                                    Logger.WriteDebug("helper: checkRunningInstance() found file=" & file & " thisfile=" & thisfile, 0)

                                    MsgBox("An instance of " & Application.ProductName & " is already running from this directory. Exiting now!")
                                    Logger.WriteDebug("helper: checkRunningInstance() An instance of " & Application.ProductName & " is already running from this directory. Exiting now!", 2)

                                    Application.Exit()
                                    Exit Sub
                                End If
                            Else
                                Logger.WriteDebug("helper: checkRunningInstance() Found instance is own. All good here.", 1)
                            End If

                        Next

                    End Using

                End If
            Next

        Catch ex As Exception
            Logger.WriteDebug("ERROR: check running processes. Ex=" & ex.Message, 2)
            Logger.WriteDebug("ERROR: check running processes ex=" + ex.StackTrace, 2)

        End Try

    End Sub

    Public Function IsIPAddressValid(addrString As String) As Boolean
        Try
            ' If address doesn't able to split by 4
            Dim splittedValues() As String = addrString.Split("."c)
            If splittedValues.Length <> 4 Then Return False

            ' Check ip address parts
            For Each strVal As String In splittedValues
                'Check if part is number
                Dim val As Integer = 1
                If Integer.TryParse(strVal, val) = False Then Return False

                'Check if part has correct range
                If val > 255 Or val < 0 Then Return False
            Next

            'All are ok..
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parsed as Double so decimal input can be rejected by the Floor test: "8080" passes, while
    ''' "80.5", "0" and "65536" fail. Parsing follows the current culture, so in a culture using
    ''' commas for thousands "1,000" is read as 1000 and accepted.
    ''' </summary>
    Public Function isValidPort(portStr) As Boolean
        Try
            Dim portText As String = CStr(portStr)
            Dim portNumber As Double = 0

            If Double.TryParse(portText, portNumber) = False Then Return False
            ' A port is a whole number from 1 to 65535.
            If portNumber < 1 Or portNumber > 65535 Or portNumber <> Math.Floor(portNumber) Then Return False


            Return True

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so cancelling the callsign prompt does nothing,
    ''' while a whitespace-only callsign is rejected. The key must equal GenerateKey's uppercase hex
    ''' output exactly, so a lowercase entry fails. Both outcomes rewrite the three INI entries,
    ''' close the about form, stop connections and rerun Form1.initApp.
    ''' </summary>
    Public Sub EnterDonationKey()
        Dim s As String = InputBox("Please enter your callsign:", "Callsign", Form1.myCallsign)

        If s <> "" Then
            If String.IsNullOrWhiteSpace(s) Then
                MessageBox.Show("Callsign cannot be empty. Please try again.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim userInputKey As String = InputBox("Please enter or paste key:", "Key", "")

            ' Validate if the input is empty
            If String.IsNullOrWhiteSpace(userInputKey) Then
                MessageBox.Show("Key cannot be empty. Please try again.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Generate the valid key based on the callsign
            Dim validKey As String = GenerateKey(s, Application.ProductName)

            ' Compare the input key with the valid key
            If userInputKey <> validKey Then
                MsgBox("Sorry the entered key is not valid!")
                INI_WriteValueToFile("General", "KeyValue", "", Form1.inifile)
                INI_WriteValueToFile("General", "KeyCallsign", "", Form1.inifile)
                INI_WriteValueToFile("General", "KeyValid", "0", Form1.inifile)

                about.Close()
                Form1.stopAllConnections()
                Form1.initApp()

            Else
                MsgBox("Key is valid. Donate-Button will be hidden! Thank you very much! 73 de Alex, XX0ABC")
                INI_WriteValueToFile("General", "KeyValue", userInputKey, Form1.inifile)
                INI_WriteValueToFile("General", "KeyCallsign", s, Form1.inifile)
                INI_WriteValueToFile("General", "KeyValid", "1", Form1.inifile)
                about.Close()
                Form1.stopAllConnections()
                Form1.initApp()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hashes "CALLSIGN|product|secret" with SHA-256 and keeps the first four bytes as eight
    ''' uppercase hex characters. Only the callsign is uppercased, so "abc" and "ABC" give the same
    ''' key, while the product name is taken with its exact case.
    ''' </summary>
    Public Function GenerateKey(ByVal callsign As String, ByVal applicationName As String) As String
        Dim secret As String = "YOUR_KEY_SECRET"
        ' Combine inputs into a single string
        Dim combinedString As String = $"{callsign.ToUpper()}|{applicationName}|{secret}"

        ' Compute the SHA256 hash of the combined string
        Using sha256 As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = sha256.ComputeHash(Encoding.UTF8.GetBytes(combinedString))
            ' Convert the byte array to a hexadecimal string
            Dim hashString As String = BitConverter.ToString(hashBytes).Replace("-", "").Substring(0, 8).ToUpper()
            Return hashString
        End Using
    End Function

    ''' <summary>
    ''' A KeyValid of "1" is not enough on its own: the stored key is recomputed from the stored
    ''' callsign, and on a mismatch all three entries are cleared and the donate button is shown.
    ''' Any other KeyValid value, including a missing entry read as "", shows the button and hides
    ''' the callsign label.
    ''' </summary>
    Public Sub CheckDonationKey()
        Dim keyValid = INI_ReadValueFromFile("General", "KeyValid", "", Form1.inifile)
        If keyValid = "1" Then
            Dim keyCallsign = INI_ReadValueFromFile("General", "KeyCallsign", "", Form1.inifile)
            Dim keyValue = INI_ReadValueFromFile("General", "KeyValue", "", Form1.inifile)
            Dim validKey As String = GenerateKey(keyCallsign, Application.ProductName)


            If keyValue <> validKey Then
                INI_WriteValueToFile("General", "KeyValue", "", Form1.inifile)
                INI_WriteValueToFile("General", "KeyCallsign", "", Form1.inifile)
                INI_WriteValueToFile("General", "KeyValid", "0", Form1.inifile)
                Form1.pbDonate.Visible = True
                Form1.LblCallsign.Visible = False

            Else
                Form1.LblCallsign.Visible = True
                Form1.LblCallsign.Text = keyCallsign.ToUpper
                Form1.pbDonate.Visible = False
            End If

        Else
            Form1.pbDonate.Visible = True
            Form1.LblCallsign.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Determines the amateur radio band based on a given frequency.
    ''' </summary>
    ''' <param name="freqDbl">The frequency in kHz.</param>
    ''' <returns>A string representing the band (e.g. "40M"), or an empty string if invalid.</returns>
    Public Function getBand(freqDbl)
        Try
            If freqDbl = 0 Then Return ""


            If freqDbl > 470 And freqDbl < 475 Then
                Return "630M"
            ElseIf freqDbl >= 1800 And freqDbl <= 2000 Then
                Return "160M"
            ElseIf freqDbl >= 3500 And freqDbl <= 4000 Then
                Return "80M"
            ElseIf freqDbl > 5000 And freqDbl < 6000 Then
                Return "60M"
            ElseIf freqDbl >= 7000 And freqDbl <= 7300 Then
                Return "40M"
            ElseIf freqDbl >= 10000 And freqDbl <= 10500 Then
                Return "30M"
            ElseIf freqDbl >= 14000 And freqDbl <= 14350 Then
                Return "20M"
            ElseIf freqDbl >= 18000 And freqDbl <= 18200 Then
                Return "17M"
            ElseIf freqDbl >= 21000 And freqDbl <= 21450 Then
                Return "15M"
            ElseIf freqDbl >= 24000 And freqDbl <= 25000 Then
                Return "12M"
            ElseIf freqDbl >= 28000 And freqDbl <= 30000 Then
                Return "10M"
            ElseIf freqDbl >= 50000 And freqDbl <= 56000 Then
                Return "6M"
            ElseIf freqDbl >= 70000 And freqDbl <= 71000 Then
                Return "4M"
            ElseIf freqDbl >= 144000 And freqDbl <= 146000 Then
                Return "2M"
            ElseIf freqDbl >= 430000 And freqDbl <= 440000 Then
                Return "70CM"
            ElseIf freqDbl >= 1240000 And freqDbl <= 1300000 Then
                Return "23CM"
            ElseIf freqDbl >= 2300000 And freqDbl <= 2450000 Then
                Return "13CM"
            ElseIf freqDbl >= 3300000 And freqDbl <= 3500000 Then
                Return "9CM"
            ElseIf freqDbl >= 5650000 And freqDbl <= 5925000 Then
                Return "5CM"
            ElseIf freqDbl >= 10000000 And freqDbl <= 10500000 Then
                Return "3CM"
            ElseIf freqDbl >= 24000000 And freqDbl <= 24250000 Then
                Return "1.2CM"
            Else
                Return ""
            End If
        Catch ex As Exception
            ' Logs only when Form1.debugLog is set; the empty-string result is returned either
            ' way.
            If Form1.debugLog Then Logger.WriteDebug("helper: getBand for frequency " & freqDbl & " : EXCEPTION " & ex.Message, 2)

            Return ""
        End Try


    End Function


    ''' <summary>
    ''' Built from Form1.adifpath, the product name and the local date in yyyyMMdd form, so each
    ''' calendar day gets its own .adi file.
    ''' </summary>
    Function getADIFfilename() As String
        Dim currDate As String = DateTime.Now.ToString("yyyyMMdd")
        Return Form1.adifpath & "\" & Application.ProductName & "_" & currDate + ".adi"
    End Function

    ''' <summary>
    ''' The argument is untyped, so each field is resolved at runtime; an object lacking one of
    ''' these members throws. Field values are written verbatim between the tags, with no escaping,
    ''' and each line ends with Environment.NewLine.
    ''' </summary>
    Function GetXMLForUDP(logDataNew)
        ' Define your values for the XML
        Dim appName As String = Application.ProductName
        Dim callsign As String = CStr(logDataNew.Callsign)
        Dim timestamp As String = CStr(logDataNew.XMLTimestamp)
        Dim mycallXML As String = Form1.myCallsign
        Dim rxfreq As String = CStr(logDataNew.RXFreqXML)
        Dim txfreq As String = CStr(logDataNew.TXFreqXML)
        Dim mode As String = CStr(logDataNew.Mode)
        Dim callXML As String = callsign
        Dim snt As String = CStr(logDataNew.RSTSent)
        Dim rcv As String = CStr(logDataNew.RSTRec)

        ' Create an XML string using StringBuilder
        Dim xmlString As New StringBuilder()
        xmlString.AppendLine("<?xml version=""1.0"" encoding=""utf-8""?>")
        xmlString.AppendLine("<contactinfo>")
        xmlString.AppendLine($"    <app>{appName}</app>")
        xmlString.AppendLine($"    <timestamp>{timestamp}</timestamp>")
        xmlString.AppendLine($"    <mycall>{mycallXML}</mycall>")
        xmlString.AppendLine($"    <rxfreq>{rxfreq}</rxfreq>")
        xmlString.AppendLine($"    <txfreq>{txfreq}</txfreq>")
        xmlString.AppendLine($"    <mode>{mode}</mode>")
        xmlString.AppendLine($"    <call>{callXML}</call>")
        xmlString.AppendLine($"    <snt>{snt}</snt>")
        xmlString.AppendLine($"    <rcv>{rcv}</rcv>")
        xmlString.AppendLine("</contactinfo>")

        Return xmlString.ToString()

    End Function

    ''' <summary>
    ''' Initial great-circle bearing in degrees from point 1 to point 2. Atan2 returns -180..180,
    ''' and adding 360 before Mod folds it into [0, 360): from (0,0) to (0,90), x=1 and y=0, giving
    ''' 90; to (0,-90), x=-1, giving -90, which becomes 270.
    ''' </summary>
    Public Function CalculateAzimuth(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
        ' Convert degrees to radians
        Dim lat1Rad As Double = lat1 * Math.PI / 180.0
        Dim lat2Rad As Double = lat2 * Math.PI / 180.0
        Dim deltaLon As Double = (lon2 - lon1) * Math.PI / 180.0

        ' Calculate the azimuth
        Dim x As Double = Math.Sin(deltaLon) * Math.Cos(lat2Rad)
        Dim y As Double = Math.Cos(lat1Rad) * Math.Sin(lat2Rad) - Math.Sin(lat1Rad) * Math.Cos(lat2Rad) * Math.Cos(deltaLon)
        Dim initialBearing As Double = Math.Atan2(x, y)

        ' Convert initial bearing to degrees
        initialBearing = initialBearing * 180.0 / Math.PI
        Dim finalBearing As Double = (initialBearing + 360.0) Mod 360.0
        Return finalBearing
    End Function

    ''' <summary>
    ''' Converts a Maidenhead locator (grid square) to latitude and longitude.
    ''' </summary>
    ''' <param name="locator">The locator string (4 or 6 characters).</param>
    ''' <returns>Tuple containing latitude and longitude. Returns (999.0, 999.0) on error.</returns>
    Function LocatorToLatLon(ByVal locator As String) As (Latitude As Double, Longitude As Double)
        ' Only 4 or 6 characters are decoded; an 8-character locator that IsValidLocator accepts
        ' returns the (999, 999) error value here. A non-digit in positions 3-4 throws in CDbl and
        ' is caught the same way.
        Try
            If String.IsNullOrEmpty(locator) OrElse (locator.Length <> 4 AndAlso locator.Length <> 6) Then
                Return (999.000, 999.000)
            End If
            locator = locator.ToUpper()

            ' Decode field (first two letters)
            Dim longitude As Double = (Asc(locator(0)) - Asc("A")) * 20 - 180
            Dim latitude As Double = (Asc(locator(1)) - Asc("A")) * 10 - 90

            ' Decode square (digits)
            longitude += CDbl(locator(2).ToString) * 2
            latitude += CDbl(locator(3).ToString) * 1

            ' Optional subsquare (6-character locator)
            If locator.Length = 6 Then
                ' Subsquare letters step 2/24 degree (5') in longitude and 1/24 degree (2.5') in
                ' latitude; "JN58TD" adds 19*2/24 and 3/24, and the half-subsquare offsets then
                ' give about (48.146, 11.625).
                longitude += (Asc(locator(4)) - Asc("A")) * (2 / 24)
                latitude += (Asc(locator(5)) - Asc("A")) * (1 / 24)

                ' Add half a subsquare for accuracy
                longitude += (1 / 24)
                latitude += (1 / 48)
            Else
                longitude += 1
                latitude += 0.5

            End If

            Return (latitude, longitude)

        Catch ex As Exception
            Return (999.000, 999.000)
        End Try


    End Function

    ''' <summary>
    ''' Returns a 6-character locator and reverses LocatorToLatLon's steps: lat 48.146, lon 11.625
    ''' gives fields 9 and 13 ("JN"), squares Floor(11.625/2)=5 and 8, and subsquares
    ''' Floor(1.625*12)=19 and Floor(0.146*24)=3 ("TD"), so "JN58TD". The square values are Doubles
    ''' but format as "5" and "8" with no decimals.
    ''' </summary>
    Function LatLonToLocator(ByVal latitude As Double, ByVal longitude As Double) As String
        Dim fieldLon As Double = Math.Floor((longitude + 180) / 20)
        Dim fieldLat As Double = Math.Floor((latitude + 90) / 10)
        Dim squareLon As Double = Math.Floor(((longitude + 180) Mod 20) / 2)
        Dim squareLat As Double = Math.Floor((latitude + 90) Mod 10)
        Dim subsquareLon As Double = Math.Floor(((longitude + 180) Mod 2) * 60 / 5)
        Dim subsquareLat As Double = Math.Floor(((latitude + 90) Mod 1) * 60 / 2.5)
        Return String.Format("{0}{1}", Chr(65 + fieldLon), Chr(65 + fieldLat)) _
            & String.Format("{0}{1}", squareLon, squareLat) _
            & String.Format("{0}{1}", Chr(65 + subsquareLon), Chr(65 + subsquareLat))
    End Function

    ''' <summary>
    ''' Trims and uppercases first, so "jn58td " is valid; it accepts 4, 6 or 8 characters with
    ''' fields A–R, subsquares A–X and a trailing digit pair, so "JS58" fails because S lies beyond
    ''' R.
    ''' </summary>
    Function IsValidLocator(ByVal locator As String) As Boolean
        locator = locator.ToUpper().Trim()

        If locator.Length <> 4 AndAlso locator.Length <> 6 AndAlso locator.Length <> 8 Then
            Return False
        End If

        ' Validiere FIELD (Buchstaben A–R)
        If Not Char.IsLetter(locator(0)) OrElse locator(0) < "A"c OrElse locator(0) > "R"c Then Return False
        If Not Char.IsLetter(locator(1)) OrElse locator(1) < "A"c OrElse locator(1) > "R"c Then Return False

        ' Validiere SQUARE (Ziffern 0–9)
        If Not Char.IsDigit(locator(2)) OrElse Not Char.IsDigit(locator(3)) Then Return False

        ' Optional: SUBSQUARE (Buchstaben A–X)
        If locator.Length >= 6 Then
            If Not Char.IsLetter(locator(4)) OrElse locator(4) < "A"c OrElse locator(4) > "X"c Then Return False
            If Not Char.IsLetter(locator(5)) OrElse locator(5) < "A"c OrElse locator(5) > "X"c Then Return False
        End If

        ' Optional: Weitere 2 Ziffern (optional)
        If locator.Length = 8 Then
            If Not Char.IsDigit(locator(6)) OrElse Not Char.IsDigit(locator(7)) Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Accepts whole numbers 0..360 inclusive and posts the reason to Form1's status line on
    ''' failure: "45" passes, "361" and "45.5" fail.
    ''' </summary>
    Public Function ValidateAzimuthInput(azStr)
        Dim az As Integer

        If Integer.TryParse(azStr, az) Then
            If az < 0 OrElse az > 360 Then
                Form1.ShowStatusMessage("AZ must be 0-360", 2)
                Return False
            End If
        Else
            Form1.ShowStatusMessage("AZ must be integer", 2)
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' An entry starting with "=" is an exact full-callsign match and returns at once. Otherwise
    ''' the longest matching prefix wins: for a callsign starting "DL", prefix "DL" beats "D"
    ''' because 2 &gt; 1. The strict &gt; keeps the first entry seen on ties, an empty prefix never
    ''' wins, and matching is case-sensitive.
    ''' </summary>
    Public Function GetDetailsByCallsign(callsign As String) As (Country As String, Continent As String, Latitude As Double, Longitude As Double)
        ' Returned when no prefix matches: both names "Unknown" and coordinates (0, 0).
        Dim bestMatch = ("Unknown", "Unknown", 0.0, 0.0)
        Dim longestPrefixLength As Integer = 0

        For Each info As CountryInfo In countryData
            For Each prefix In info.Prefixes
                If prefix.StartsWith("=") AndAlso callsign = prefix.Substring(1) Then
                    Return (info.Country, info.Continent, info.Latitude, info.Longitude)
                ElseIf callsign.StartsWith(prefix) AndAlso prefix.Length > longestPrefixLength Then
                    bestMatch = (info.Country, info.Continent, info.Latitude, info.Longitude)
                    longestPrefixLength = prefix.Length
                End If
            Next
        Next

        Return bestMatch
    End Function

End Module
