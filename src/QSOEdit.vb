''' <summary>
''' Edits one QSO of the log. Form1.OpenQSOEditForRow fills the fields, QsoID and DbLogger; Save
''' writes the QSO back through DbLogger.UpdateQSO, whose QSOUpdated event refreshes the grid.
''' Cancel changes nothing.
''' </summary>
Public Class QSOEdit

    Public Property QsoID As Integer
    Public Property DbLogger As SQLiteLogger

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim q As New QSOEntry With {
            .ID = QsoID,
            .Callsign = tbCallsign.Text.Trim().ToUpperInvariant(),
            .QSO_DATE = dtDate.Value.Date,
            .TIME_ON = dtTime.Value.TimeOfDay,
            .FREQ = numFreq.Value,
            .FREQ_RX = numFreqRX.Value,
            .BAND = tbBand.Text,
            .BAND_RX = tbBandRX.Text,
            .MODE = tbMode.Text,
            .RST_SENT = tbRSTSent.Text,
            .RST_RCVD = tbRSTRcvd.Text,
            .NAME = tbName.Text,
            .QTH = tbQTH.Text,
            .COMMENT = tbComment.Text,
            .ANT_AZ = tbAntAZ.Text
        }
        DbLogger.UpdateQSO(q)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
