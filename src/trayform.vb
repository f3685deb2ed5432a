' This popup hosts the tray menu, shows it at the cursor, and closes itself once it loses
' activation. Each menu item acts on Form1's default instance or opens another form.
Imports System.Windows.Forms
Public Class trayform

    Private Sub trayform_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        traymenu.Show(Cursor.Position)
        ' Places this form one pixel inside the menu's top-left corner.
        Left = traymenu.Left + 1
        Top = traymenu.Top + 1
    End Sub

    ''' <summary>
    ''' Any click elsewhere deactivates the form, which dismisses the menu.
    ''' </summary>
    Private Sub trayform_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        Close()
    End Sub

    Private Sub ToolStripMenuItemExit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExit.Click
        ' End stops the process at once without the usual form closing, so the icon is hidden and
        ' the position saved first.
        Form1.tray.Visible = False
        Form1.SavePosition(Form1, Application.ProductName)
        End
    End Sub

    Private Sub ToolStripMenuItemShowMain_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemShowMain.Click
        Close()
        Form1.Visible = True
        Form1.Show()
        Form1.BringToFront()
        Form1.WindowState = FormWindowState.Normal
    End Sub

    Private Sub ToolStripMenuItemCenter_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemCenter.Click
        ' Centers window to current raw screen centers: 2k, 4k or whatever
        Form1.Visible = True
        Form1.BringToFront()
        Form1.WindowState = FormWindowState.Normal
        Dim s As Screen
        Dim p As Point
        p = Cursor.Position
        s = Screen.FromPoint(p)
        ' A 2560x1440 screen and an 800x600 form give (880, 420).
        Form1.Location = New Point((s.Bounds.Width / 2) - (Form1.Width / 2), (s.Bounds.Height / 2) - (Form1.Height / 2))
        Form1.BringToFront()
    End Sub

    Private Sub ToolStripMenuItemSettings_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSettings.Click
        ' Stores this form's topmost state in Form1 before clearing it, so the settings window can
        ' sit on top.
        Form1.ontopState = Me.TopMost
        Me.TopMost = False
        settings.TopMost = True
        settings.Show()
    End Sub

    Private Sub ToolStripMenuItemAbout_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAbout.Click
        about.Show()
    End Sub


End Class
