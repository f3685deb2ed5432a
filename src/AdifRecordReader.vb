' Parses ADIF text into a lazily produced sequence of case-insensitive field dictionaries, one per
' record, and provides a lookup that returns an empty string for absent fields. ReadRecords walks
' the text tag by tag: header fields are discarded at EOH, each EOR yields the fields gathered so
' far, and leftover fields at the end raise an error.
Imports System.Globalization
Imports System.IO

Public NotInheritable Class AdifRecordReader
    Public Shared Iterator Function ReadRecords(ByVal text As String) As IEnumerable(Of Dictionary(Of String, String))
        Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim index As Integer = 0
        Dim hasFields = False
        Do While index < text.Length
            Dim open = text.IndexOf("<"c, index)
            If open < 0 Then Exit Do
            ' A "<" with no later ">" means the tag can never be completed, so parsing stops with
            ' an error instead of guessing.
            Dim close = text.IndexOf(">"c, open + 1)
            If close < 0 Then Throw New InvalidDataException("Unterminated ADIF field at character " & open)
            Dim token = text.Substring(open + 1, close - open - 1)
            index = close + 1
            If String.Equals(token, "EOH", StringComparison.OrdinalIgnoreCase) Then
                ' Everything read before EOH is header data, so it is dropped rather than merged
                ' into the first record.
                fields.Clear()
                hasFields = False
            ElseIf String.Equals(token, "EOR", StringComparison.OrdinalIgnoreCase) Then
                If hasFields Then
                    Yield fields
                End If
                ' A fresh dictionary is needed because the yielded one now belongs to the
                ' consumer, and reusing it would change records already handed out.
                fields = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                hasFields = False
            Else
                Dim tagParts = token.Split(":"c)
                ' Tags without a ":length" part are skipped. "<CALL:4>W1AW" gives length 4, stores
                ' "W1AW" under CALL and moves index past the value. "<CALL:4:S>" also works,
                ' because only part 1 is read.
                If tagParts.Length >= 2 Then
                    Dim length As Integer
                    ' NumberStyles.None rejects signs and spaces. A length running past the end of
                    ' the text is refused before Substring can throw.
                    If Not Integer.TryParse(tagParts(1), NumberStyles.None, CultureInfo.InvariantCulture, length) OrElse length > text.Length - index Then
                        Throw New InvalidDataException("Invalid ADIF field length at character " & open)
                    End If
                    fields(tagParts(0)) = text.Substring(index, length).Trim
                    hasFields = True
                    index += length
                End If
            End If
        Loop
        If hasFields Then Throw New InvalidDataException("The last ADIF record has no <EOR> terminator.")
    End Function

    Public Shared Function Value(ByVal fields As Dictionary(Of String, String), ByVal name As String) As String
        Dim result As String = Nothing
        ' A missing field becomes "" so callers can compare without null checks.
        If Not fields.TryGetValue(name, result) Then Return ""
        Return result
    End Function
End Class
