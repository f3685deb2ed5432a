' Looks up a callsign on the QRZ XML web service and flattens the response into a dictionary keyed
' by lowercased element names, plus a "callsign" entry. Results without an "error" key are kept in
' a module-level cache, so repeated lookups skip the network. Form1's QRZ status is set to active
' at each call, then to running or error. On any failure getQRZData logs and returns Nothing, and
' myGetDicValue returns "" for keys that are absent.
Imports System.IO
Imports System.Net
Imports System.Xml

Module qrz

    ''' <summary>
    ''' Keyed by the callsign string exactly as passed, so lookups are case-sensitive. Entries are
    ''' never removed.
    ''' </summary>
    Private QRZCache As New Dictionary(Of String, Dictionary(Of String, String))

    Public Function getQRZData(callsign As String) As Dictionary(Of String, String)
        Logger.WriteDebug("getQRZData for " & callsign, 0)
        Form1.writeConnStatus("active", "", "QRZ")
        If QRZCache.ContainsKey(callsign) Then
            Logger.WriteDebug("getQRZData - Data found in cache for " & callsign, 4)
            Form1.writeConnStatus("running", "", "QRZ")
            ' Returns the cached dictionary object itself, so every caller for this callsign
            ' shares one instance.
            Return QRZCache(callsign)
        Else
            Try
                Dim request As HttpWebRequest = WebRequest.Create("https://xmldata.qrz.com/xml/current/?username=" & Form1.qrzuser & ";password=" & Form1.qrzpwdecrypted & ";callsign=" & callsign)
                Dim response As HttpWebResponse = request.GetResponse()
                ' A non-OK status throws into the Catch below, so the caller gets Nothing here
                ' too.
                If response.StatusCode = HttpStatusCode.OK Then
                    Logger.WriteDebug("getQRZData - response status is OK", 0)
                    Dim receiveStream As Stream = response.GetResponseStream()
                    Dim xmlResponse As String
                    ' Closing the reader closes the response stream and frees the connection.
                    Using readStream As StreamReader = New StreamReader(receiveStream)
                        xmlResponse = readStream.ReadToEnd
                    End Using
                    Dim doc As New System.Xml.XmlDocument
                    ' With no resolver, LoadXml does not fetch external DTDs or entities.
                    doc.XmlResolver = Nothing
                    doc.LoadXml(xmlResponse)
                    Dim rootNodes As System.Xml.XmlNodeList = doc.DocumentElement.SelectNodes("/*") ' gets all child nodes
                    Dim itemValue As String
                    Dim qrzDataDic = New Dictionary(Of String, String)
                    qrzDataDic.Add("callsign", callsign)
                    For Each rootnode As XmlNode In rootNodes
                        ' Only the root's first child is read; e.g.
                        ' <X><Y><Fname>A;</Fname></Y></X> yields "fname" = "A".
                        For Each childnode As XmlNode In rootnode.FirstChild
                            itemValue = childnode.InnerText
                            itemValue = Replace(itemValue, ";", "") ' there are items with ";" at the end
                            ' A repeated element name, or one named callsign, makes Add throw, and
                            ' the lookup returns Nothing.
                            qrzDataDic.Add(LCase(childnode.Name), itemValue)
                        Next
                    Next
                    ' The result is cached only after the whole response has been parsed, and
                    ' only when the service reported no error.
                    If Not qrzDataDic.ContainsKey("error") Then QRZCache(callsign) = qrzDataDic
                    Form1.writeConnStatus("running", "", "QRZ")
                    Return qrzDataDic
                Else
                    Logger.WriteDebug("getQRZData - response status is NOT OK - return nothing", 0)
                    response.Close()
                    Throw New Exception("Could not retrieve document from the URL, response code: " & response.StatusCode)
                End If
            Catch ex As Exception
                Logger.WriteDebug("ERROR: getQRZData ex=" & ex.Message, 0)
                Logger.WriteDebug("ERROR: getQRZData ex=" & ex.StackTrace, 0)
                Form1.writeConnStatus("error", "", "QRZ")
                Return Nothing
            End Try
        End If
    End Function

    Public Function myGetDicValue(dic As Dictionary(Of String, String), key As String) As String   'Function is needed because in datastructure the key could be non existing
        Try
            If dic.ContainsKey(key) Then
                Return dic(key)
            Else
                Return ""
            End If
        Catch ex As Exception
            Logger.WriteDebug("ERROR: myGetDicValue ex=" & ex.Message, 0)
            Logger.WriteDebug("ERROR: myGetDicValue ex=" & ex.StackTrace, 0)
        End Try
        ' Reached when dic or key is Nothing and the lookup throws.
        Return ""
    End Function

End Module
