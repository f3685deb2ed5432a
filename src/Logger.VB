Imports System.IO
Public Class Logger

    Private Shared _debugEnabled As Boolean = False
    Private Shared _debugConsole As Boolean = False
    Private Shared _fileStream As FileStream
    Private Shared _streamWriter As StreamWriter
    Private Shared _logFilePath As String = ""
    Private Shared ReadOnly _logLock As New Object()
    Private Shared logMem As Boolean = False
    ' Memory-related variables
    Private Shared managedMB As Double
    Private Shared workingMB As Double
    Private Shared privateMB As Double


    Public Shared Property DebugEnabled As Boolean
        Get
            Return _debugEnabled
        End Get
        Set(value As Boolean)
            If _debugEnabled <> value Then
                _debugEnabled = value
                If _debugEnabled Then
                    InitializeLogFile()
                Else
                    CloseLogFile()
                End If
            End If
        End Set
    End Property

    Public Shared Property DebugConsole As Boolean
        Get
            Return _debugConsole
        End Get
        Set(value As Boolean)
            _debugConsole = value
            If _debugConsole Then
                ' Notify the user that the console is active
                WriteToConsole("Debugging console enabled.", 0)
            Else
                ' Notify the user that the console is being disabled
                WriteToConsole("Debugging console disabled.", 0)
            End If
        End Set
    End Property
    Private Shared Sub InitializeLogFile()
        Try
            ' Initialize log file path if not already set
            If String.IsNullOrEmpty(_logFilePath) Then
                Dim logDirectory As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

                ' Create the logs directory if it doesn't exist
                If Not Directory.Exists(logDirectory) Then
                    Directory.CreateDirectory(logDirectory)
                End If

                ' Generate a unique log file name using the current date and time
                Dim timestamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss")
                _logFilePath = Path.Combine(logDirectory, $"{Application.ProductName}_{timestamp}.log")

                ' Create or open the log file for writing
                _fileStream = New FileStream(_logFilePath, FileMode.Append, FileAccess.Write, FileShare.Read)
                _streamWriter = New StreamWriter(_fileStream) With {
                    .AutoFlush = True
                }
            End If
        Catch ex As Exception
            ' Log an error message if log file initialization fails
            WriteToConsole($"Error initializing log file: {ex.Message}", 2)
        End Try
    End Sub

    Private Shared Sub CloseLogFile()
        Try
            ' Close the StreamWriter and FileStream
            _streamWriter?.Close()
            _fileStream?.Close()
            _logFilePath = ""
        Catch ex As Exception
            ' Log an error message if closing the log file fails
            WriteToConsole($"Error closing log file: {ex.Message}", 2)
        End Try
    End Sub

    Public Shared Sub WriteDebug(message As String, Optional code As Integer = 0)
        If DebugEnabled = False And DebugConsole = False Then Exit Sub

        Try
            ' create the full line
            Dim line As String = $"{DateTime.Now:dd.MM.yyyy HH:mm:ss}: {message}"

            ' read current memory usage
            If logMem Then
                Dim proc As Process = Process.GetCurrentProcess()
                managedMB = GC.GetTotalMemory(False) / 1024.0 / 1024.0
                workingMB = proc.WorkingSet64 / 1024.0 / 1024.0
                privateMB = proc.PrivateMemorySize64 / 1024.0 / 1024.0
            End If

            ' If console logging is enabled, write to the console
            If DebugConsole Then
                WriteToConsole(line, code)
                ' also log memory usage to console
                If logMem Then
                    WriteToConsole(
                    $"MEM: managed={managedMB:F1}MB | working={workingMB:F1}MB | private={privateMB:F1}MB", 6)
                End If
            End If

            ' If file logging is enabled, write to the log file
            If DebugEnabled AndAlso _streamWriter IsNot Nothing Then
                SyncLock _logLock
                    Try
                        ' Write the log message to the log file
                        _streamWriter.WriteLine(line)
                        If logMem Then
                            _streamWriter.WriteLine(
                                $"MEM: managed={managedMB:F1}MB | working={workingMB:F1}MB | private={privateMB:F1}MB")
                        End If
                    Catch ex As Exception
                        ' If file write fails, log an error message
                        WriteToConsole($"Logger file write error: {ex.Message}", 3)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ' If there's an issue with the debugging code itself, log an error message
            WriteToConsole($"Error writing debug log: {ex.Message}", 2)
        End Try
    End Sub

    Private Shared Sub WriteToConsole(message As String, code As Integer)
        Try
            ' Avoid writing to a closed form
            If My.Forms.consoleout Is Nothing OrElse My.Forms.consoleout.IsDisposed Then
                ' Console form is not initialized or has been closed by the user
                Exit Sub
            End If

            ' Show the console if it's not visible, unless it was manually closed by the user
            If Not My.Forms.consoleout.Visible AndAlso Not Form1.userClosedConsole Then
                My.Forms.consoleout.Show()
            End If

            ' Ensure thread safety when updating UI
            If My.Forms.consoleout.InvokeRequired Then
                My.Forms.consoleout.Invoke(Sub() AppendColoredText(message & vbCrLf, GetColorByCode(code)))
            Else
                AppendColoredText(message & vbCrLf, GetColorByCode(code))
            End If

        Catch ex As Exception
            ' If console writing fails, log an error message with a default color
            AppendColoredText("Error writing to console: " & ex.Message & vbCrLf, Color.OrangeRed)
        End Try
    End Sub
    Private Shared Sub AppendColoredText(text As String, color As Color)
        Try
            Dim rtb = My.Forms.consoleout.rtConsole

            ' Avoid excessive memory usage in console
            If rtb.Lines.Length >= 1000 Then
                Dim lines = rtb.Lines.ToList()
                lines.RemoveAt(0) ' Remove oldest line to prevent memory overload
                rtb.Lines = lines.ToArray()
            End If

            rtb.SelectionStart = rtb.TextLength
            rtb.SelectionLength = 0
            rtb.SelectionColor = color
            rtb.AppendText(text)
            rtb.SelectionColor = rtb.ForeColor
            rtb.ScrollToCaret()
        Catch
            ' no multi_logging of error here to prevent recursive loop
        End Try
    End Sub


    Private Shared Function GetColorByCode(code As Integer) As Color
        Select Case code
            Case 1 : Return Color.Lime         ' Success
            Case 2 : Return Color.OrangeRed    ' Error
            Case 3 : Return Color.Orange       ' Warning
            Case 4 : Return Color.Magenta      ' Console
            Case 5 : Return Color.Cyan         ' Debugging & Logging
            Case 6 : Return Color.Yellow       ' Info
            Case Else : Return Color.White     ' Default
        End Select
    End Function
End Class
