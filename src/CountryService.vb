' Resolves callsigns to DXCC entity codes and country names, preferring matching QRZ data and
' otherwise using a prefix table built from CTY text. Parse keeps only CTY entities whose primary
' prefix appears in the embedded ADIF entity catalog. Initialize loads the local cty.dat, or the
' embedded copy, once under the gate lock. CheckForUpdateAsync downloads a new file, validates it
' by parsing, replaces the local file and swaps the shared lookup. Enrich fills blank country
' fields on a log entry, and AdifFields formats them as ADIF tags.
Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

Public NotInheritable Class CountryService
    Public Class CountryLookup
        Public ReadOnly Prefixes As New Dictionary(Of String, QsoCountry)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Exact As New Dictionary(Of String, QsoCountry)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' The checks run in this order: exact callsign, then /MM or /AM gives an empty result,
        ''' then a slash suffix that is itself a known prefix, then the longest leading prefix. For
        ''' example, "W1AW" tries "W1AW", "W1A", "W1" and then "W".
        ''' </summary>
        Public Function Resolve(ByVal callVal As String) As QsoCountry
            callVal = (If(callVal, "")).Trim.ToUpperInvariant
            Dim exactMatch As QsoCountry = Nothing
            If Exact.TryGetValue(callVal, exactMatch) Then Return Copy(exactMatch)

            Dim parts = callVal.Split("/"c)
            If parts.Contains("MM") OrElse parts.Contains("AM") Then Return New QsoCountry
            Dim match As QsoCountry = Nothing
            If parts.Length > 1 AndAlso Not {"P", "M", "R", "QRP", "QRPP"}.Contains(parts.Last) _
               AndAlso Prefixes.TryGetValue(parts.Last, match) Then Return Copy(match)

            For length As Integer = callVal.Length To 1 Step -1
                If Prefixes.TryGetValue(callVal.Substring(0, length), match) Then Return Copy(match)
            Next
            Return New QsoCountry
        End Function

        ''' <summary>
        ''' Each caller gets a new instance, so changes to the result never reach the shared table
        ''' entries.
        ''' </summary>
        Private Shared Function Copy(ByVal value As QsoCountry) As QsoCountry
            Return New QsoCountry With {.DXCC = value.DXCC, .Country = value.Country, .Source = value.Source}
        End Function
    End Class

    ''' <summary>
    ''' The active lookup. It is read and replaced only while holding gate, so a reader always sees
    ''' a complete table.
    ''' </summary>
    Private Shared current As CountryLookup
    Private Const DownloadUrl As String = "https://www.country-files.com/bigcty/cty.dat"
    Private Shared ReadOnly gate As New Object
    ''' <summary>
    ''' Maps a DXCC code to {entity name, primary prefix}. The resource is read on first use and
    ''' reused afterward.
    ''' </summary>
    Private Shared ReadOnly catalog As New Lazy(Of Dictionary(Of String, String()))(AddressOf LoadCatalog)

    Public Shared Sub Initialize()
        SyncLock gate
            ' Once loaded, the lookup is replaced only by CheckForUpdateAsync.
            If current IsNot Nothing Then Exit Sub
            Try
                Dim localFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cty.dat")
                If File.Exists(localFile) Then current = Parse(File.ReadAllText(localFile))
            Catch ex As Exception
                Logger.WriteDebug("CountryService: local CTY unavailable/invalid: " & ex.Message, 2)
            End Try
            If current Is Nothing Then
                Using manifestStream = GetType(CountryService).Assembly.GetManifestResourceStream("Twigger.cty.dat")
                    Using reader As New StreamReader(manifestStream)
                        current = Parse(reader.ReadToEnd)
                    End Using
                End Using
            End If
        End SyncLock
    End Sub

    Public Shared Function Resolve(ByVal callsign As String, ByVal qsoDate As Date,
                                   Optional ByVal qrzData As Dictionary(Of String, String) = Nothing) As QsoCountry
        ' Only QSOs dated on the current UTC day are resolved. Any other date returns an empty
        ' QsoCountry without consulting QRZ or CTY.
        If qsoDate.Date <> Date.UtcNow.Date Then Return New QsoCountry
        Dim normalizedCall = (If(callsign, "")).Trim.ToUpperInvariant
        ' QRZ data counts only when it has no error and its call equals the normalized callsign. A
        ' dxcc of "0", or one missing from the catalog, falls through to CTY.
        If qrzData IsNot Nothing AndAlso QrzLookup.myGetDicValue(qrzData, "error") = "" AndAlso
           String.Equals(QrzLookup.myGetDicValue(qrzData, "call"), normalizedCall, StringComparison.OrdinalIgnoreCase) Then
            Dim dxcc = QrzLookup.myGetDicValue(qrzData, "dxcc")
            If dxcc <> "0" AndAlso catalog.Value.ContainsKey(dxcc) Then
                Return New QsoCountry With {.DXCC = dxcc, .Country = catalog.Value(dxcc)(0), .Source = "QRZ"}
            End If
        End If
        Initialize()
        Dim local As CountryLookup
        ' The reference is copied under the lock and resolved outside it, so a concurrent update
        ' cannot block lookups in progress.
        SyncLock gate
            local = current
        End SyncLock
        Return local.Resolve(normalizedCall)
    End Function

    Public Shared Sub Enrich(ByVal qso As Form1.LogData, Optional ByVal qrzData As Dictionary(Of String, String) = Nothing)
        ' The lookup runs only when both DXCC and COUNTRY are blank, so partial manual data is
        ' kept. Failures are logged and leave the entry unchanged.
        If qso IsNot Nothing AndAlso qso.DXCC = "" AndAlso qso.COUNTRY = "" Then
            Try
                Dim resolved = Resolve(qso.Callsign, qso.QSODateTime, qrzData)
                qso.DXCC = resolved.DXCC
                qso.COUNTRY = resolved.Country
                qso.CountrySource = resolved.Source
            Catch ex As Exception
                Logger.WriteDebug("CountryService: country lookup failed for " & qso.Callsign & ": " & ex.Message, 2)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Blank values are omitted. The length is the character count, so dxcc "123" yields "
    ''' &lt;DXCC:3&gt;123", and the leading space separates it from preceding tags.
    ''' </summary>
    Public Shared Function AdifFields(ByVal dxcc As String, ByVal country As String) As String
        Dim result As New Text.StringBuilder
        If Not String.IsNullOrWhiteSpace(dxcc) Then result.Append(" <DXCC:" & dxcc.Length & ">" & dxcc)
        If Not String.IsNullOrWhiteSpace(country) Then result.Append(" <COUNTRY:" & country.Length & ">" & country)
        Return result.ToString
    End Function

    Private Shared Function Hash(ByVal text As String) As String
        Using sha As SHA256 = SHA256.Create
            ' The BOM is stripped and CRLF is normalized, so the same content with different
            ' encoding artifacts hashes the same.
            Return Convert.ToBase64String(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text.TrimStart(ChrW(65279)).Replace(vbCrLf, vbLf))))
        End Using
    End Function

    Private Shared Function LoadCatalog() As Dictionary(Of String, String())
        Dim result As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        Using manifestStream = GetType(CountryService).Assembly.GetManifestResourceStream("Twigger.adif-dxcc-entities.txt")
            Using reader As New StreamReader(manifestStream)
                Do Until reader.EndOfStream
                    Dim line = reader.ReadLine
                    ' Lines are pipe-separated: field 0 is the code, 1 the name and 3 the primary
                    ' prefix. A later duplicate code overwrites an earlier one.
                    If line.StartsWith("#") OrElse line.Trim = "" Then Continue Do
                    Dim fields = line.Split("|"c)
                    result(fields(0)) = {fields(1), fields(3)}
                Loop
            End Using
        End Using
        Return result
    End Function

    Public Shared Function Parse(ByVal text As String) As CountryLookup
        Dim result As New CountryLookup
        ' This reverse index lets CTY header prefixes find their catalog entity. Entities with an
        ' empty prefix cannot be matched.
        Dim byPrimary As New Dictionary(Of String, QsoCountry)(StringComparer.OrdinalIgnoreCase)
        For Each entry In catalog.Value
            If entry.Value(1) <> "" Then byPrimary(entry.Value(1)) = New QsoCountry With {.DXCC = entry.Key, .Country = entry.Value(0), .Source = "CTY"}
        Next
        Dim entity As QsoCountry = Nothing
        Dim prefixCount As Integer = 0
        ' A header line has a name, two integers, a two-letter code, three decimals and a primary
        ' prefix, all colon-separated and ending with ":".
        Dim headerPattern As New Regex("^(?<name>.+?):\s*-?\d+:\s*-?\d+:\s*[A-Z]{2}:\s*-?[\d.]+:\s*-?[\d.]+:\s*-?[\d.]+:\s*(?<prefix>[^:]+):$")
        For Each rawLine In text.TrimStart(ChrW(65279)).Replace(vbCr, "").Split(CChar(vbLf))
            Dim lineText = rawLine.Trim
            Dim match = headerPattern.Match(lineText)
            If match.Success Then
                prefixCount += 1
                Dim primaryPrefix = match.Groups("prefix").Value.Trim
                entity = Nothing
                ' A prefix starting with "*" or absent from the catalog sets entity to Nothing,
                ' so that entry's alias lines are ignored.
                If Not primaryPrefix.StartsWith("*") AndAlso byPrimary.TryGetValue(primaryPrefix, entity) Then result.Prefixes(primaryPrefix) = entity
            ElseIf entity IsNot Nothing AndAlso lineText <> "" Then
                ' Alias lines are comma-separated, with ";" ending an entity. "=W1AW(5)[8]"
                ' becomes the Exact key "W1AW", and annotations from the first bracket or "~"
                ' onward are dropped.
                For Each item In lineText.Split(","c)
                    Dim token = item.Trim.TrimEnd(";"c)
                    Dim exactMatch = token.StartsWith("=", StringComparison.Ordinal)
                    If exactMatch Then token = token.Substring(1)
                    Dim metadataStart = token.IndexOfAny({"("c, "["c, "{"c, "<"c, "~"c})
                    If metadataStart >= 0 Then token = token.Substring(0, metadataStart)
                    If token <> "" Then
                        If exactMatch Then result.Exact(token) = entity Else result.Prefixes(token) = entity
                    End If
                Next
            End If
        Next
        ' A truncated or foreign file yields few entries. Under 100 headers or 100 prefixes is
        ' rejected rather than used as a partial table.
        If prefixCount < 100 OrElse result.Prefixes.Count < 100 Then Throw New InvalidDataException("CTY file does not contain a complete country list.")
        Return result
    End Function

    Public Shared Async Function CheckForUpdateAsync() As Task
        Dim targetFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cty.dat")
        ' A unique temporary name keeps concurrent updates from writing to the same file.
        Dim temporaryFile = targetFile & "." & Guid.NewGuid.ToString("N") & ".tmp"
        Try
            ' This hash is a snapshot taken before the download. It is "" when no local file
            ' exists.
            Dim oldHash = If(File.Exists(targetFile), Hash(File.ReadAllText(targetFile)), "")
            Using client As New HttpClient
                client.Timeout = TimeSpan.FromSeconds(15)
                client.MaxResponseContentBufferSize = 5000000
                Dim text = Await client.GetStringAsync(DownloadUrl).ConfigureAwait(False)
                If text.Length > 5000000 Then Throw New InvalidDataException("CTY download is unexpectedly large.")
                ' Parsing before anything is written means an invalid download throws, is logged,
                ' and leaves the local file untouched.
                Dim downloadedLookup = Parse(text)
                ' Identical content exits without rewriting the file or swapping the lookup.
                If Hash(text) = oldHash Then Exit Function
                Dim localHash = If(File.Exists(targetFile), Hash(File.ReadAllText(targetFile)), "")
                ' The second hash detects a local file changed during the download, so that change
                ' is not overwritten.
                If localHash <> oldHash Then Throw New IOException("Local CTY changed while downloading; update skipped.")
                File.WriteAllText(temporaryFile, text, New System.Text.UTF8Encoding(False))
                If File.Exists(targetFile) Then
                    ' File.Replace needs an existing target, so a first install moves the
                    ' temporary file instead.
                    File.Replace(temporaryFile, targetFile, Nothing)
                Else
                    File.Move(temporaryFile, targetFile)
                End If
                SyncLock gate
                    ' Only later lookups use the new table. QSOs already enriched keep their
                    ' stored values.
                    current = downloadedLookup
                End SyncLock
                Logger.WriteDebug("CountryService: CTY updated; existing QSO country assignments unchanged", 1)
            End Using
        Catch ex As Exception
            Logger.WriteDebug("CountryService: CTY update unavailable; keeping local/embedded data. " & ex.Message, 2)
        Finally
            Try
                ' A temporary file left over from an error or early exit is removed, and failures
                ' to delete it are ignored.
                If File.Exists(temporaryFile) Then File.Delete(temporaryFile)
            Catch
            End Try
        End Try
    End Function
End Class
