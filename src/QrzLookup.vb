' Looks up callsigns through the QRZ XML service and returns each result as a case-insensitive
' dictionary of lowercased element names to text. GetQrzData first checks a per-callsign cache,
' then EnsureSession logs in when needed, and QueryCallsign fetches the record through
' ExecuteQRZRequest and ParseQRZResponse. A session error leads to one re-login and retry.
' Successful results are cached as copies, and failures are returned as dictionaries with
' "callsign" and "error" keys. Form1's QRZ status is set to active, running or error along the
' way.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Xml

Module QrzLookup

#Region "QRZ"
    ''' <summary>
    ''' Keys are trimmed, upper-cased callsigns, and the comparer ignores case as well; every read
    ''' and write takes a lock on this object.
    ''' </summary>
    Private QRZCache As Dictionary(Of String, Dictionary(Of String, String)) = New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Session key from the last login, together with the user and password it was obtained with,
    ''' so EnsureSession can tell when the credentials in Form1 have changed.
    ''' </summary>
    Private currentSessionKey As String = ""
    Private currentSessionUser As String = ""
    Private currentSessionPassword As String = ""

    Public Function GetQrzData(ByVal callsign As String) As Dictionary(Of String, String)
        ' Trim() throws on a Nothing callsign before the Try block, so the exception reaches the
        ' caller.
        Dim lookupCall As String = callsign.Trim().ToUpperInvariant()
        WriteDebug("getQRZData for " & lookupCall, 0)
        Form1.writeConnStatus("active", "", "QRZ")
        Dim cached As Dictionary(Of String, String) = GetCachedLookup(lookupCall)
        If cached IsNot Nothing Then
            WriteDebug("getQRZData - Data found in cache for " & lookupCall, 4)
            Form1.writeConnStatus("running", "", "QRZ")
            Return cached
        End If

        Try
            Dim sessionError As String = EnsureSession()
            If sessionError <> "" Then
                Form1.writeConnStatus("error", "", "QRZ")
                Return CreateErrorDictionary(lookupCall, sessionError)
            End If

            Dim result As Dictionary(Of String, String) = QueryCallsign(lookupCall)
            Dim queryError As String = myGetDicValue(result, "error")
            ' The check is case-insensitive through lowercasing, so an error such as "Session
            ' Timeout" matches. Clearing the key forces EnsureSession to log in again, and the
            ' query is retried only once.
            If queryError <> "" AndAlso queryError.ToLowerInvariant().Contains("session") Then
                WriteDebug("getQRZData - session expired, re-login", 1)
                currentSessionKey = ""

                sessionError = EnsureSession()
                If sessionError <> "" Then
                    Form1.writeConnStatus("error", "", "QRZ")
                    Return CreateErrorDictionary(lookupCall, sessionError)
                End If

                result = QueryCallsign(lookupCall)
            End If

            If result Is Nothing Then
                Form1.writeConnStatus("error", "", "QRZ")
                Return CreateErrorDictionary(lookupCall, "no response from QRZ")
            End If

            ' Only results without an "error" entry are cached, so a failed lookup is fetched
            ' again on the next call.
            If myGetDicValue(result, "error") = "" Then
                SyncLock QRZCache
                    ' A copy is cached, so the caller can change the result without altering it.
                    QRZCache(lookupCall) = New Dictionary(Of String, String)(result, StringComparer.OrdinalIgnoreCase)
                End SyncLock
                Form1.writeConnStatus("running", "", "QRZ")
            Else
                Form1.writeConnStatus("error", "", "QRZ")
            End If

            Return result
        Catch ex As Exception
            WriteDebug("ERROR: getQRZData ex=" & ex.Message, 0)
            WriteDebug("ERROR: getQRZData ex=" & ex.StackTrace, 0)
            Form1.writeConnStatus("error", "", "QRZ")
            Return CreateErrorDictionary(lookupCall, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Normalizes the callsign the same way GetQrzData does, treating Nothing as an empty string,
    ''' and returns a copy so the caller cannot change the cached entry.
    ''' </summary>
    Public Function GetCachedLookup(ByVal callsign As String) As Dictionary(Of String, String)
        SyncLock QRZCache
            Dim cachedResult As Dictionary(Of String, String) = Nothing
            If QRZCache.TryGetValue((If(callsign, "")).Trim().ToUpperInvariant(), cachedResult) Then
                Return New Dictionary(Of String, String)(cachedResult, StringComparer.OrdinalIgnoreCase)
            End If
        End SyncLock

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty string when a session key is ready, otherwise an error text. An existing
    ''' key is reused unless the user or password in Form1 differs from the pair it was obtained
    ''' with.
    ''' </summary>
    Private Function EnsureSession() As String
        If String.IsNullOrWhiteSpace(Form1.qrzuser) OrElse String.IsNullOrWhiteSpace(Form1.qrzpwdecrypted) Then
            Return "QRZ username or password missing"
        End If

        If currentSessionUser <> Form1.qrzuser OrElse currentSessionPassword <> Form1.qrzpwdecrypted Then
            currentSessionKey = ""
        End If

        If currentSessionKey <> "" Then
            Return ""
        End If

        currentSessionUser = Form1.qrzuser
        currentSessionPassword = Form1.qrzpwdecrypted

        ' Parameters are separated by semicolons, and each value is escaped with EscapeDataString.
        Dim loginUrl As String = "https://xmldata.qrz.com/xml/current/?username=" & Uri.EscapeDataString(Form1.qrzuser) _
            & ";password=" & Uri.EscapeDataString(Form1.qrzpwdecrypted)
        WriteDebug("getQRZData - QRZ login", 1)

        ' The user name is passed only as the "callsign" label of the returned dictionary.
        Dim loginResult As Dictionary(Of String, String) = ExecuteQRZRequest(loginUrl, Form1.qrzuser)
        Dim loginError As String = myGetDicValue(loginResult, "error")
        If loginError <> "" Then
            Return loginError
        End If

        ' A response without an error but also without a key returns the server's message if there
        ' is one, otherwise a fixed text.
        currentSessionKey = myGetDicValue(loginResult, "key")
        If currentSessionKey = "" Then
            Dim message As String = myGetDicValue(loginResult, "message")
            If message <> "" Then
                Return message
            End If

            Return "QRZ session key missing"
        End If

        Return ""
    End Function

    Private Function QueryCallsign(ByVal callsign As String) As Dictionary(Of String, String)
        Dim lookupUrl As String = "https://xmldata.qrz.com/xml/current/?s=" & Uri.EscapeDataString(currentSessionKey) _
            & ";callsign=" & Uri.EscapeDataString(callsign)
        WriteDebug("getQRZData - QRZ query " & callsign, 1)
        Return ExecuteQRZRequest(lookupUrl, callsign)
    End Function

    Private Function ExecuteQRZRequest(ByVal url As String, ByVal callsign As String) As Dictionary(Of String, String)
        ' ServicePointManager.SecurityProtocol is process-wide, so setting it here also affects
        ' other HTTPS requests in the program.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.Method = "GET"
        request.UserAgent = "Twigger"
        request.Timeout = 15000

        ' GetResponse already throws WebException for most error statuses; the explicit check also
        ' turns any other non-200 response into an exception. These exceptions are caught in
        ' GetQrzData.
        Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            If response.StatusCode <> HttpStatusCode.OK Then
                Throw New Exception("Could not retrieve document from the URL, response code: " & CInt(response.StatusCode))
            End If
            WriteDebug("getQRZData - response status is OK", 0)

            Using receiveStream As Stream = response.GetResponseStream()
                Using reader As StreamReader = New StreamReader(receiveStream)
                    Return ParseQRZResponse(reader.ReadToEnd(), callsign)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' LoadXml throws on malformed content. local-name() matches elements regardless of XML
    ''' namespace. Session children are added first, so a Callsign child with the same lowercased
    ''' name overwrites them, and a child named callsign replaces the argument stored first.
    ''' </summary>
    Private Function ParseQRZResponse(ByVal contents As String, ByVal callsign As String) As Dictionary(Of String, String)
        Dim doc As XmlDocument = New XmlDocument()
        doc.LoadXml(contents)

        Dim dic As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        dic("callsign") = callsign

        Dim sessionNode As XmlNode = doc.SelectSingleNode("/*[local-name()='QRZDatabase']/*[local-name()='Session']")
        If sessionNode IsNot Nothing Then
            For Each node As XmlNode In sessionNode.ChildNodes
                AddOrUpdate(dic, node.Name.ToLowerInvariant(), node.InnerText)
            Next
        End If

        Dim callsignNode As XmlNode = doc.SelectSingleNode("/*[local-name()='QRZDatabase']/*[local-name()='Callsign']")
        If callsignNode IsNot Nothing Then
            For Each node As XmlNode In callsignNode.ChildNodes
                AddOrUpdate(dic, node.Name.ToLowerInvariant(), node.InnerText)
            Next
        End If

        Return dic
    End Function

    Private Sub AddOrUpdate(ByVal dictionary As Dictionary(Of String, String), ByVal key As String, ByVal value As String)
        ' Removes every semicolon and trims the text, so " a;b " is stored as "ab", overwriting
        ' any earlier value for the key.
        dictionary(key) = Replace(value, ";", "").Trim()
    End Sub

    Private Function CreateErrorDictionary(ByVal callsign As String, ByVal errorMessage As String) As Dictionary(Of String, String)
        Dim dic As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        dic("callsign") = callsign
        dic("error") = errorMessage
        Return dic
    End Function

    ''' <summary>
    ''' Returns "" for a Nothing dictionary or a missing key, so an element with empty text cannot
    ''' be told apart from an absent one. A Nothing key makes ContainsKey throw; that exception is
    ''' logged and "" is returned.
    ''' </summary>
    Public Function myGetDicValue(ByVal dic As Dictionary(Of String, String), ByVal key As String) As String
        Try
            If dic Is Nothing Then Return ""
            If dic.ContainsKey(key) Then
                Return dic(key)
            Else
                Return ""
            End If
        Catch ex As Exception
            WriteDebug("ERROR: myGetDicValue ex=" & ex.Message, 0)
            WriteDebug("ERROR: myGetDicValue ex=" & ex.StackTrace, 0)
        End Try

        Return ""
    End Function
#End Region
End Module
''' <summary>
''' Holds three string properties that all start as empty strings instead of Nothing.
''' </summary>
Public Class QsoCountry
    Public Property DXCC As String = ""
    Public Property Country As String = ""
    Public Property Source As String = ""
End Class
