Imports System.Runtime.InteropServices

Public Class about
    'Declare a constant. This constant is SW_SHOWNORMAL which is
    'used later to refer to the way you want the website to be displayed 
    Private Const SW_SHOWNORMAL As Integer = 1
    Private mainTopMost As Boolean

    'Declare the shell32 ShellExecute function, used to open the website
    'in the default browser.
    Private Declare Auto Function ShellExecute Lib "shell32.dll" (ByVal _
    hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String,
    ByVal lpParameters As String, ByVal lpDirectory As String, ByVal _
    nShowCmd As Int32) As Int32

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
            Handles LinkLabel1.LinkClicked

        ShellExecute(Me.Handle, "open", "https://www.zenridor.example/twigger/", _
        "", "", SW_SHOWNORMAL)
    End Sub

    Private Sub about_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)
        Text = "About " & Application.ProductName & " by Ixdarel, ZENRIDOR"
        Label3.Text = "by Ixdarel / ZENRIDOR"

        ' Remembers whether Form1 was on top and lifts it, so this window can stay above it;
        ' closing restores that state.
        mainTopMost = Form1.TopMost
        Form1.TopMost = False
        ' Opens offset from Form1's corner, 20 right and 80 down.
        Me.Left = Form1.Left + 20
        Me.Top = Form1.Top + 80
        Me.TopMost = True


        ' The version text is drawn at -29 degrees by a label added at run time.
        Dim lbl As New RotatedLabel
        lbl.Text = "V " & Application.ProductVersion
        lbl.RotationAngle = -29
        lbl.Font = New Font("Arial", 18, FontStyle.Bold) 'RESIZE
        lbl.Size = New Size(220, 55)
        lbl.ForeColor = Color.PowderBlue
        lbl.Location = New Point(150, 260)

        Me.Controls.Add(lbl)
    End Sub


    Private Sub about_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.TopMost = False
        ' Only restores TopMost when Form1 had it before this window opened.
        If mainTopMost = True Then Form1.TopMost = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Drops TopMost first so windows opened for key entry are not hidden behind this one.
        Me.TopMost = False
        helper.EnterDonationKey()
    End Sub
End Class
