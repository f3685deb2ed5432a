' On load and on button click alike, this clears the title text and hides the control box, then
' repaints at once.
Imports System.Windows.Forms
Public Class test1
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Text = String.Empty
        ControlBox = False
        Refresh()
    End Sub

    Private Sub test1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = String.Empty
        ControlBox = False
        Refresh()
    End Sub
End Class
