' A form that collects ADIF file paths, either from a file picker or handed in through
' PreloadAdifFiles, and imports the selected ones through the SQLiteLogger given to its
' constructor. The import handler awaits ImportSingleAdiFileAsync once per file, sends progress
' text to a colored rich-text log through AppendImportLog, and adds up the three counts returned
' for each file. IsMigration is shared state: PreloadAdifFiles sets it, each per-file import
' receives it, and a run that ends without an exception records the migration in the INI file and
' clears the flag.
Imports System.IO

Public Class Import
    Private ReadOnly dbLogger As SQLiteLogger
    ''' <summary>
    ''' Only PreloadAdifFiles sets this, and only an import that finishes without an exception
    ''' clears it, so it stays True after an import that threw.
    ''' </summary>
    Private IsMigration As Boolean = False  ' Default to False!
    Public Sub New(logger As SQLiteLogger)
        InitializeComponent()
        dbLogger = logger  ' Store logger reference
    End Sub
    Private Sub Import_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Set the background color
        Me.BackColor = Color.FromArgb(25, 35, 45) ' Dark gray

        ' Apply dark mode to the title bar
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True) ' Enable dark mode for the title bar

        ' Set the form title
        Me.Text = "Import - " & Application.ProductName & " V " & Application.ProductVersion


        ' Get the current mouse cursor position
        Dim cursorPos As Point = Cursor.Position

        ' Set the form's start position to Manual
        Me.StartPosition = FormStartPosition.Manual

        ' Ensure the form appears where the mouse is, adjusted for screen bounds
        Dim screenBounds As Rectangle = Screen.FromPoint(cursorPos).WorkingArea
        ' Clamping example: a working area 1920 wide, a form 400 wide and the cursor at X 1800
        ' give Min(1800, 1520) = 1520, so the form's right edge stays on screen; Y is clamped the
        ' same way.
        Dim newX As Integer = Math.Max(screenBounds.Left, Math.Min(cursorPos.X, screenBounds.Right - Me.Width))
        Dim newY As Integer = Math.Max(screenBounds.Top, Math.Min(cursorPos.Y, screenBounds.Bottom - Me.Height))

        ' Set the form's location
        Me.Location = New Point(newX, newY)
    End Sub

    Private Sub btnBrowseAdifFile_Click(sender As Object, e As EventArgs) Handles btnBrowseAdifFile.Click
        Using openFileDialog As New OpenFileDialog()
            openFileDialog.Title = "Please select one or more ADIF files"
            openFileDialog.Filter = "ADIF files (*.adi)|*.adi"
            openFileDialog.CheckFileExists = True
            openFileDialog.CheckPathExists = True
            openFileDialog.Multiselect = True  ' ⬅️ allow multiple files

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                If lstAdifFiles Is Nothing Then
                    Exit Sub
                End If

                ' Add all selected files to the ListBox
                For Each file As String In openFileDialog.FileNames
                    ' Contains compares path strings exactly, so a file picked twice is listed
                    ' once, but two spellings of the same path that differ only in letter case
                    ' would both be added.
                    If Not lstAdifFiles.Items.Contains(file) Then
                        lstAdifFiles.Items.Add(file)
                    End If
                Next

                ' Optional: Select all files in the list
                For i As Integer = 0 To lstAdifFiles.Items.Count - 1
                    ' Every listed file, including ones added earlier, ends up selected, and
                    ' BtnImport_Click imports only the selected entries.
                    lstAdifFiles.SetSelected(i, True)
                Next
            End If
        End Using
    End Sub


    Private Sub AppendImportLog(message As String, color As Color)
        ' When called off the control's thread, the same call is passed to that thread with
        ' Invoke, which waits for it to finish, and this call returns, so the rich text box is
        ' only changed on its own thread.
        If rtImportInfo.InvokeRequired Then
            rtImportInfo.Invoke(New Action(Of String, Color)(AddressOf AppendImportLog), message, color)
            Exit Sub
        End If

        ' The selection is collapsed at the end so that SelectionColor applies only to the
        ' appended text, and resetting it to ForeColor afterward keeps the color out of later
        ' text.
        rtImportInfo.SelectionStart = rtImportInfo.TextLength
        rtImportInfo.SelectionLength = 0
        rtImportInfo.SelectionColor = color
        rtImportInfo.AppendText(message & Environment.NewLine)
        rtImportInfo.SelectionColor = rtImportInfo.ForeColor
        rtImportInfo.ScrollToCaret()
    End Sub
    Public Sub PreloadAdifFiles(adifFiles As String())
        Try
            If adifFiles Is Nothing OrElse adifFiles.Length = 0 Then
                Exit Sub
            End If

            IsMigration = True

            ' Unlike the browse button, this clears the list first, so only the handed-in files
            ' remain.
            lstAdifFiles.Items.Clear()

            For Each file As String In adifFiles
                If Not lstAdifFiles.Items.Contains(file) Then
                    lstAdifFiles.Items.Add(file)
                End If
            Next
            For i As Integer = 0 To lstAdifFiles.Items.Count - 1
                lstAdifFiles.SetSelected(i, True)
            Next

            ' The count is adifFiles.Length, so duplicates that were listed only once are still
            ' counted.
            AppendImportLog(String.Format("Preloaded {0} ADIF file(s) for import.", adifFiles.Length), Color.Cyan)

        Catch ex As Exception
            AppendImportLog(String.Format("Error preloading ADIF files: {0}", ex.Message), Color.Red)
        End Try
    End Sub


    Private Async Sub BtnImport_Click(sender As Object, e As EventArgs) Handles BtnImport.Click
        Try
            If lstAdifFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Please select at least one ADIF file to import.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' While the import runs, no file can be added and no second import started.
            BtnImport.Enabled = False
            btnBrowseAdifFile.Enabled = False
            rtImportInfo.Clear()
            rtImportInfo.BackColor = Color.Black
            AppendImportLog(String.Format("Starting import of {0} file(s)...", lstAdifFiles.SelectedItems.Count), Color.Cyan)

            ' Tracking variables for total summary
            Dim totalImported As Integer = 0
            Dim totalSkipped As Integer = 0
            Dim totalErrors As Integer = 0

            ' Import loop
            For Each adifFilePath As String In lstAdifFiles.SelectedItems
                AppendImportLog(String.Format("--- Importing {0} ---", IO.Path.GetFileName(adifFilePath)), Color.LightBlue)

                ' The lambda passes each progress message and its color to AppendImportLog, and
                ' the result's Item1, Item2 and Item3 are read as imported, skipped and error
                ' counts.
                Dim result = Await dbLogger.ImportSingleAdiFileAsync(
                adifFilePath,
                IsMigration,
                Sub(msg, clr) AppendImportLog(msg, clr)
            )

                AppendImportLog(
                String.Format("Finished {0} → Imported={1}, Skipped={2}, Errors={3}",
                              IO.Path.GetFileName(adifFilePath),
                              result.Item1, result.Item2, result.Item3),
                Color.LightGray
            )

                ' Example: files returning (10, 2, 0) and (5, 0, 1) give totals of Imported=15,
                ' Skipped=2 and Errors=1.
                totalImported += result.Item1
                totalSkipped += result.Item2
                totalErrors += result.Item3
            Next


            ' Show final totals
            AppendImportLog("=== All imports done ===", Color.Cyan)
            AppendImportLog(String.Format("Total: Imported={0}, Skipped={1}, Errors={2}",
            totalImported, totalSkipped, totalErrors), Color.Lime)

            ' === Reload data immediately ===
            Await Form1.ReadSQLiteAndDisplayInGrid(0)

            ' This is reached only if no step threw, so per-file error counts alone do not stop
            ' IsDataMigrated from being written.
            If IsMigration Then
                helper.INI_WriteValueToFile("General", "IsDataMigrated", "1", Form1.inifile)
            End If
            IsMigration = False

        Catch ex As Exception
            ' An exception ends the loop, so files after the failing one are not imported, and the
            ' red background marks the failed run.
            rtImportInfo.BackColor = Color.Red
            AppendImportLog(String.Format("Error: {0}", ex.Message), Color.White)
            Logger.WriteDebug(String.Format("BtnImport_Click() error: {0}", ex.Message), 2)
        Finally
            ' Finally re-enables both buttons whether the run finished or threw.
            BtnImport.Enabled = True
            btnBrowseAdifFile.Enabled = True
        End Try
    End Sub


End Class
