<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QSOEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbCallsign = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtDate = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtTime = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numFreq = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.numFreqRX = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbBand = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbBandRX = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbMode = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbRSTSent = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tbRSTRcvd = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tbQTH = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tbComment = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tbAntAZ = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 20)
        Me.Label1.Text = "Call"
        '
        'tbCallsign
        '
        Me.tbCallsign.Location = New System.Drawing.Point(92, 12)
        Me.tbCallsign.Name = "tbCallsign"
        Me.tbCallsign.Size = New System.Drawing.Size(150, 20)
        Me.tbCallsign.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 20)
        Me.Label2.Text = "Date"
        '
        'dtDate
        '
        Me.dtDate.Location = New System.Drawing.Point(92, 38)
        Me.dtDate.Name = "dtDate"
        Me.dtDate.Size = New System.Drawing.Size(150, 20)
        Me.dtDate.TabIndex = 1
        Me.dtDate.CustomFormat = "yyyy-MM-dd"
        Me.dtDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 20)
        Me.Label3.Text = "Time"
        '
        'dtTime
        '
        Me.dtTime.Location = New System.Drawing.Point(92, 64)
        Me.dtTime.Name = "dtTime"
        Me.dtTime.Size = New System.Drawing.Size(150, 20)
        Me.dtTime.TabIndex = 2
        Me.dtTime.CustomFormat = "HH:mm:ss"
        Me.dtTime.ShowUpDown = True
        Me.dtTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 20)
        Me.Label4.Text = "Freq MHz"
        '
        'numFreq
        '
        Me.numFreq.Location = New System.Drawing.Point(92, 90)
        Me.numFreq.Name = "numFreq"
        Me.numFreq.Size = New System.Drawing.Size(150, 20)
        Me.numFreq.TabIndex = 3
        Me.numFreq.DecimalPlaces = 6
        Me.numFreq.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 119)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(75, 20)
        Me.Label5.Text = "Freq RX MHz"
        '
        'numFreqRX
        '
        Me.numFreqRX.Location = New System.Drawing.Point(92, 116)
        Me.numFreqRX.Name = "numFreqRX"
        Me.numFreqRX.Size = New System.Drawing.Size(150, 20)
        Me.numFreqRX.TabIndex = 4
        Me.numFreqRX.DecimalPlaces = 6
        Me.numFreqRX.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 145)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 20)
        Me.Label6.Text = "Band"
        '
        'tbBand
        '
        Me.tbBand.Location = New System.Drawing.Point(92, 142)
        Me.tbBand.Name = "tbBand"
        Me.tbBand.Size = New System.Drawing.Size(150, 20)
        Me.tbBand.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 171)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(75, 20)
        Me.Label7.Text = "Band RX"
        '
        'tbBandRX
        '
        Me.tbBandRX.Location = New System.Drawing.Point(92, 168)
        Me.tbBandRX.Name = "tbBandRX"
        Me.tbBandRX.Size = New System.Drawing.Size(150, 20)
        Me.tbBandRX.TabIndex = 6
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(262, 15)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 20)
        Me.Label8.Text = "Mode"
        '
        'tbMode
        '
        Me.tbMode.Location = New System.Drawing.Point(342, 12)
        Me.tbMode.Name = "tbMode"
        Me.tbMode.Size = New System.Drawing.Size(150, 20)
        Me.tbMode.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(262, 41)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 20)
        Me.Label9.Text = "RST sent"
        '
        'tbRSTSent
        '
        Me.tbRSTSent.Location = New System.Drawing.Point(342, 38)
        Me.tbRSTSent.Name = "tbRSTSent"
        Me.tbRSTSent.Size = New System.Drawing.Size(150, 20)
        Me.tbRSTSent.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(262, 67)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(75, 20)
        Me.Label10.Text = "RST rcvd"
        '
        'tbRSTRcvd
        '
        Me.tbRSTRcvd.Location = New System.Drawing.Point(342, 64)
        Me.tbRSTRcvd.Name = "tbRSTRcvd"
        Me.tbRSTRcvd.Size = New System.Drawing.Size(150, 20)
        Me.tbRSTRcvd.TabIndex = 9
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(262, 93)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(75, 20)
        Me.Label11.Text = "Name"
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(342, 90)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(150, 20)
        Me.tbName.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(262, 119)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(75, 20)
        Me.Label12.Text = "QTH"
        '
        'tbQTH
        '
        Me.tbQTH.Location = New System.Drawing.Point(342, 116)
        Me.tbQTH.Name = "tbQTH"
        Me.tbQTH.Size = New System.Drawing.Size(150, 20)
        Me.tbQTH.TabIndex = 11
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(262, 145)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(75, 20)
        Me.Label13.Text = "Comment"
        '
        'tbComment
        '
        Me.tbComment.Location = New System.Drawing.Point(342, 142)
        Me.tbComment.Name = "tbComment"
        Me.tbComment.Size = New System.Drawing.Size(150, 20)
        Me.tbComment.TabIndex = 12
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(262, 171)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(75, 20)
        Me.Label14.Text = "Ant AZ"
        '
        'tbAntAZ
        '
        Me.tbAntAZ.Location = New System.Drawing.Point(342, 168)
        Me.tbAntAZ.Name = "tbAntAZ"
        Me.tbAntAZ.Size = New System.Drawing.Size(150, 20)
        Me.tbAntAZ.TabIndex = 13
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(262, 200)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 25)
        Me.btnSave.TabIndex = 14
        Me.btnSave.Text = "Save"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(392, 200)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 25)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "Cancel"
        '
        'QSOEdit
        '
        Me.AcceptButton = Me.btnSave
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(504, 237)
        Me.Controls.Add(Me.tbCallsign)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dtDate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtTime)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.numFreq)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.numFreqRX)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbBand)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tbBandRX)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.tbMode)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.tbRSTSent)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.tbRSTRcvd)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.tbName)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.tbQTH)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.tbComment)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.tbAntAZ)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QSOEdit"
        Me.Text = "Edit QSO"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbCallsign As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dtTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numFreq As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents numFreqRX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbBand As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbBandRX As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tbMode As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tbRSTSent As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tbRSTRcvd As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tbName As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbQTH As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents tbComment As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tbAntAZ As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
