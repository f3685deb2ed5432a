' Checks a remote text file for the latest version number and pops this form up when the running
' build is older. CheckVersionAsync downloads the version, ranks it with CompareVersions, and then
' either shows this form or marks the main form's title. While this form is shown, it takes over
' the main form's TopMost setting. The auto-close timer or the OK button hands that setting back.
Imports System.Net.Http
Public Class updater
    ''' <summary>
    ''' The shell "open" verb hands a URL to the default browser.
    ''' </summary>
    Private Declare Auto Function ShellExecute Lib "shell32.dll" (
    ByVal hWnd As IntPtr,
    ByVal lpOperation As String,
    ByVal lpFile As String,
    ByVal lpParameters As String,
    ByVal lpDirectory As String,
    ByVal nShowCmd As Integer) As Int32
    ''' <summary>
    ''' Holds the main form's TopMost value from just before this form forced it off, so the
    ''' auto-close path can restore it.
    ''' </summary>
    Private mainTopMost As Boolean
    Const SW_SHOWNORMAL As Integer = 1
    Private closecounter As Short
    Private timerCount As Short

    ''' <summary>
    ''' Restores the main form's TopMost from the INI "OnTop" value rather than from mainTopMost, so
    ''' only "1" re-enables it.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If (INI_ReadValueFromFile("Misc", "OnTop", "", Form1.inifile)) = "1" Then
            Form1.TopMost = True
        Else
            Form1.TopMost = False
        End If
        Me.Close()
    End Sub


    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        ShellExecute(Me.Handle, "open", "https://www.radio-tools.example/twigger/", "", "", SW_SHOWNORMAL)
    End Sub

    Private Sub updater_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Returns -1, 0 or 1 by comparing dot-separated numeric parts from left to right. The first
    ''' unequal part decides the result.
    ''' </summary>
    Public Function CompareVersions(version1 As String, version2 As String) As Integer
        Dim v1Parts() As String = version1.Split("."c)
        Dim v2Parts() As String = version2.Split("."c)
        For i As Integer = 0 To Math.Max(v1Parts.Length, v2Parts.Length) - 1
            ' A missing part counts as 0, so "1.2" vs "1.2.1" compares 0 with 1 at index 2 and
            ' returns -1. "1.2" and "1.2.0" are equal. A non-numeric part makes Integer.Parse
            ' throw.
            Dim num1 As Integer = If(i < v1Parts.Length, Integer.Parse(v1Parts(i)), 0)
            Dim num2 As Integer = If(i < v2Parts.Length, Integer.Parse(v2Parts(i)), 0)
            If num1 < num2 Then Return -1
            If num1 > num2 Then Return 1
        Next
        Return 0
    End Function

    Public Async Function CheckVersionAsync() As Task
        Try
            Dim currentVersion As String = Application.ProductVersion
            Dim versionUrl As String = "https://www.radio-tools.example/wordp/wp-content/uploads/twigger-version.txt"

            Using client As New HttpClient()
                Dim newestVersion As String
                ' Set before the request is sent so the download negotiates TLS 1.2.
                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                newestVersion = Await client.GetStringAsync(versionUrl)
                Dim versionComparison As Integer = CompareVersions(Application.ProductVersion, newestVersion)
                If versionComparison < 0 Then
                    ' The code after Await may resume off the UI thread. Both branches do the same
                    ' form work, one marshalled through Invoke.
                    If InvokeRequired Then
                        Me.Invoke(Sub()
                                      lblThisVersion.Text = currentVersion
                                      lblLatestVersion.Text = newestVersion
                                      ' Places the form at a quarter of the screen size: on a
                                      ' 1920x1080 screen, x=960 gives left 480 and y=540 gives top
                                      ' 270.
                                      Dim x As Integer = CInt(My.Computer.Screen.Bounds.Width / 2)
                                      Dim y As Integer = CInt(My.Computer.Screen.Bounds.Height / 2)
                                      Dim leftPos As Double = x / 2
                                      Dim topPos As Double = y / 2

                                      mainTopMost = Form1.TopMost

                                      lblTitle.Text = Application.ProductName & " - Update available"
                                      ' Starts the visible countdown at 6. The timer restarts so a
                                      ' previous countdown doesn't carry over.
                                      closecounter = 6
                                      Button1.Text = "OK (" & CStr(closecounter) & ")"
                                      TimerAutoClose.Stop()
                                      TimerAutoClose.Start()
                                      ' Clears the main form's TopMost so this form can stay above
                                      ' it.
                                      Form1.TopMost = False
                                      TopMost = True
                                      Show()
                                      Location = New Point(CInt(leftPos), CInt(topPos))
                                      BringToFront()
                                  End Sub)
                    Else
                        lblThisVersion.Text = currentVersion
                        lblLatestVersion.Text = newestVersion
                        Dim x As Integer = CInt(My.Computer.Screen.Bounds.Width / 2)
                        Dim y As Integer = CInt(My.Computer.Screen.Bounds.Height / 2)
                        Dim leftPos As Double = x / 2
                        Dim topPos As Double = y / 2

                        mainTopMost = Form1.TopMost

                        lblTitle.Text = Application.ProductName & " - Update available"
                        closecounter = 6
                        Button1.Text = "OK (" & CStr(closecounter) & ")"
                        TimerAutoClose.Stop()
                        TimerAutoClose.Start()
                        Form1.TopMost = False
                        TopMost = True
                        Show()
                        Location = New Point(CInt(leftPos), CInt(topPos))
                        BringToFront()
                    End If

                ElseIf versionComparison > 0 Then
                    'My Version is newer than on the server: pre-release
                    Form1.Text = "P R E R E L E A S E   " + Form1.Text
                Else
                    'Same version: all good!
                End If


            End Using
        Catch ex As Exception
            ' Any download or parse failure, including a non-numeric version, ends here as a
            ' message box.
            MessageBox.Show("Fehler beim Überprüfen der Version: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Runs seven ticks before closing. The label shows the count before decrementing, so ticks 1
    ''' to 6 display 6 down to 1, and tick 7 closes the form.
    ''' </summary>
    Private Sub TimerAutoClose_Tick(sender As Object, e As EventArgs) Handles TimerAutoClose.Tick
        timerCount += 1
        Button1.Text = "OK (" & CStr(closecounter) & ")"
        closecounter -= 1
        ' Resets timerCount so a later check starts a fresh seven-tick countdown.
        If timerCount >= 7 Then
            timerCount = 0
            TimerAutoClose.Stop()
            Button1.Text = "OK"
            Me.Close()
            ' Runs after Close and hands back the TopMost value saved when the form was shown.
            Form1.TopMost = mainTopMost
        End If
    End Sub
End Class
