' A drag handle resizes the form. Mouse-down sets the flag and records the form size and the
' screen cursor position. While the flag is set, each move adds the cursor's offset to that
' recorded size. Mouse-up clears the flag and forces a relayout and repaint.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class test
    Private resizing As Boolean = False
    Private originalSize As Size
    Private originalMousePosition As Point

    Private Sub pbResize_MouseDown(sender As Object, e As MouseEventArgs) Handles pbResize.MouseDown
        resizing = True
        originalSize = Me.Size
        originalMousePosition = Cursor.Position
    End Sub

    Private Sub pbResize_MouseMove(sender As Object, e As MouseEventArgs) Handles pbResize.MouseMove
        If resizing Then
            Dim deltaX = Cursor.Position.X - originalMousePosition.X
            Dim deltaY = Cursor.Position.Y - originalMousePosition.Y
            ' Original 400x300 with the cursor moved 50 right and 20 up gives 450x280.
            Me.Size = New Size(originalSize.Width + deltaX, originalSize.Height + deltaY)
        End If
    End Sub

    Private Sub pbResize_MouseUp(sender As Object, e As MouseEventArgs) Handles pbResize.MouseUp
        resizing = False
        ' Refresh the layout and controls on the form
        Panel1.PerformLayout()
        Panel1.Invalidate() ' Invalidate the control to cause a repaint
        Me.Invalidate()
    End Sub

End Class
