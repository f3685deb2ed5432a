''' <summary>
''' Holds one logged contact as a flat record whose date, time and frequencies are nullable, so
''' missing values differ from zero, and defines a control that draws its text rotated about its
''' centre.
''' </summary>
Public Class QSOEntry
    Public Property ID As Long
    Public Property Callsign As String
    Public Property QSO_DATE As Date?
    Public Property TIME_ON As TimeSpan?
    Public Property FREQ As Double?
    Public Property FREQ_RX As Double?
    Public Property BAND As String
    Public Property BAND_RX As String
    Public Property MODE As String
    Public Property RST_RCVD As String
    Public Property RST_SENT As String
    Public Property NAME As String
    Public Property QTH As String
    Public Property DXCC As String
    Public Property COUNTRY As String
    Public Property CountrySource As String
    Public Property COMMENT As String
    Public Property STATION_CALLSIGN As String
    Public Property ANT_AZ As String
    Public Property GUID As String
    Public Property SRC As String
    Public Property CREATED_UTC As String
End Class

Public Class RotatedLabel
    Inherits Control

    ''' <summary>
    ''' Degrees, clockwise, passed straight to RotateTransform; 0 draws normal horizontal text.
    ''' </summary>
    Public Property RotationAngle As Single = 0.0F

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g As Graphics = e.Graphics
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        ' Moves the origin to the centre so rotation pivots there; a 100x40 control pivots at (50,
        ' 20).
        g.TranslateTransform(Me.Width / 2, Me.Height / 2)
        g.RotateTransform(Me.RotationAngle)

        Using format As New StringFormat(), brush As New SolidBrush(Me.ForeColor)
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center

            ' Centre alignment on both axes at the pivot keeps text centred at any angle.
            g.DrawString(Me.Text, Me.Font, brush, 0, 0, format)
        End Using
        ' Clears the rotation so later painting with this Graphics is not rotated.
        g.ResetTransform()
    End Sub
End Class
