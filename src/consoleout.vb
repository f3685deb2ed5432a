''' <summary>
''' Debug console window that titles itself with the product name and version, asks for a dark title
''' bar, and on closing sets Form1.userClosedConsole.
''' </summary>
Public Class consoleout

    Private Sub consoleout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "DEBUG-Console - " & Application.ProductName & " (V " & Application.ProductVersion & ")"
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)
    End Sub

    Private Sub consoleout_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Form1.userClosedConsole = True
    End Sub

End Class
