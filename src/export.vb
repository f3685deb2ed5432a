''' <summary>
''' Writes the whole log to a CSV file that Excel opens: a header with the log's columns, then
''' one row a QSO.
''' </summary>
Public Class export

    Private ReadOnly dbLogger As SQLiteLogger

    Public Sub New(logger As SQLiteLogger)
        InitializeComponent()
        dbLogger = logger
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        SaveFileDialog1.FileName = Application.ProductName & "_" & DateTime.UtcNow.ToString("yyyyMMdd") & ".csv"
        If SaveFileDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        Try
            lblResult.Text = ExportToCsv(SaveFileDialog1.FileName) & " QSOs written to " & SaveFileDialog1.FileName
        Catch ex As Exception
            lblResult.Text = "Export failed: " & ex.Message
            Logger.WriteDebug("export: " & ex.Message, 2)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of QSOs written. Fields holding the separator, a quote or a line break
    ''' are quoted; the UTF-8 byte order mark lets Excel read umlauts.
    ''' </summary>
    Public Function ExportToCsv(fileName As String) As Integer
        Dim qsos = dbLogger.LoadAllQSOs_List(0)
        Dim columns = GetType(QSOEntry).GetProperties()
        Using writer As New StreamWriter(fileName, False, New UTF8Encoding(True))
            writer.WriteLine(String.Join(",", columns.Select(Function(c) c.Name)))
            For Each q In qsos
                writer.WriteLine(String.Join(",", columns.Select(Function(c) CsvField(c.GetValue(q)))))
            Next
        End Using
        Return qsos.Count
    End Function

    Private Shared Function CsvField(value As Object) As String
        Dim text As String
        If TypeOf value Is Date Then
            text = CDate(value).ToString("yyyy-MM-dd")
        ElseIf TypeOf value Is IFormattable Then
            text = DirectCast(value, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
        Else
            text = If(value?.ToString(), "")
        End If
        If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then text = """" & text.Replace("""", """""") & """"
        Return text
    End Function
End Class
