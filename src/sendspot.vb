Imports System.Globalization

Public Class sendspot

    ' erzeugt Properties für die übergebenen Parameter
    Private _CallerForm As String
    Public Property CallerForm() As String
        Get
            Return Me._CallerForm
        End Get
        Set(ByVal Value As String)
            Me._CallerForm = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens at the mouse position, clamped so the whole form stays inside that screen's working
    ''' area.
    ''' </summary>
    Private Sub sendspot_Load(sender As Object, e As EventArgs) Handles Me.Load

        DarkModeHelper.UseImmersiveDarkMode(Handle, True)

        ' based on mouse position
        Dim mousePosition As Point = Cursor.Position

        ' screen that contains the mouse position
        Dim screenBounds As Rectangle = Screen.FromPoint(mousePosition).WorkingArea

        ' form dimensions
        Dim formWidth As Integer = Me.Width
        Dim formHeight As Integer = Me.Height

        ' adjust position to be on the screen and within its working area
        If mousePosition.X + formWidth > screenBounds.Right Then
            mousePosition.X = screenBounds.Right - formWidth
        End If
        ' Left/top are checked after right/bottom, so a form larger than the area keeps its
        ' top-left corner visible.
        If mousePosition.X < screenBounds.Left Then
            mousePosition.X = screenBounds.Left
        End If

        If mousePosition.Y + formHeight > screenBounds.Bottom Then
            mousePosition.Y = screenBounds.Bottom - formHeight
        End If
        If mousePosition.Y < screenBounds.Top Then
            mousePosition.Y = screenBounds.Top
        End If

        ' set position of form
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = mousePosition


        ' default freq is rx freq of connected radio
        tbFreq.Text = If(Form1.radioConn = "OmniRig", Form1.MyOmniRig.RXFreq, TCIinterface.RXFreq).ToString("F2", CultureInfo.InvariantCulture)

        ' Any other CallerForm value leaves the callsign empty. An empty call field falls back to
        ' the previous QSO label.
        If CallerForm = "mini" Then
            tbCallsign.Text = mini.tbCall.Text
            If mini.tbCall.Text = "" Then tbCallsign.Text = mini.lblPrevQSO.Text
        ElseIf CallerForm = "Form1" Then
            tbCallsign.Text = Form1.tbCall.Text
            If Form1.tbCall.Text = "" Then tbCallsign.Text = Form1.lblPrevQSO.Text
        End If

        ' Selecting a template replaces the whole comment text.
        cbSpotCommentsTemplates.Items.AddRange(Form1.spotComments)


        Me.TopMost = True

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SendSpot()
    End Sub

    Private Sub SendSpot()

        'if telnetcluster is connected and telnettelnet is enabled
        If Not (Form1.commStateTelnet = True) Or Not (Form1.telnetEnabled = True) Then
            MsgBox("Telnet-Cluster is offline. Unable to send spot")
            Exit Sub ' <---------- exit
        End If

        Dim strCallsign As String = tbCallsign.Text
        Dim strFreq As String = ConvertFrequencyForTelnet(tbFreq.Text)

        Dim strComment As String = tbComment.Text

        ' An empty frequency result only comes from empty input. Failed checks keep the dialog
        ' open.
        If strCallsign = "" Or strFreq = "" Then ' validate
            MsgBox("Callsign and frequency is required to send a spot!")
            Exit Sub ' <---------exit
        End If

        ' "DX callsign 7185.50 comment"
        Dim strSpotLine As String = "DX" & " " & strCallsign & " " & strFreq & " " & strComment

        ' trimm whitespaces
        strSpotLine = strSpotLine.Trim()

        ' Trim drops the trailing space when the comment is empty, e.g. "DX DL1ABC 7185.50".
        Form1.TelnetCluster.SendData(strSpotLine, True)

        Me.Close()
    End Sub

    Private Function ConvertFrequencyForTelnet(ByVal input As String) As String
        Dim output As String

        ' With both separators, dots are thousands marks: "14.074,50" becomes "14074.50". With
        ' only a comma, "7185,5" becomes "7185.5". With only a dot, the text is unchanged.
        If input.Contains(".") AndAlso input.Contains(",") Then
            ' Wenn sowohl Punkt als auch Komma in der Eingabe vorhanden sind
            output = input.Replace(".", "").Replace(",", ".")
        ElseIf input.Contains(".") Then
            output = input.Replace(",", "").Replace(".", ".")
        ElseIf input.Contains(",") Then
            ' Wenn nur Komma in der Eingabe vorhanden ist, setze ihn auf Dezimalstelle
            output = input.Replace(".", "").Replace(",", ".")
        Else
            ' Wenn weder Punkt noch Komma vorhanden sind, Eingabe unverändert zurückgeben
            output = input
        End If

        Return output
    End Function

    Private Sub cbSpotCommentsTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbSpotCommentsTemplates.SelectedIndexChanged

        tbComment.Text = CStr(cbSpotCommentsTemplates.SelectedItem)
        tbComment.Focus()

    End Sub

    Private Sub pbClear_Click(sender As Object, e As EventArgs) Handles pbClear.Click
        tbCallsign.Clear()
    End Sub
End Class
