<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sendspot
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sendspot))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.tbComment = New System.Windows.Forms.TextBox()
        Me.tbFreq = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbCallsign = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbSpotCommentsTemplates = New System.Windows.Forms.ComboBox()
        Me.pbClear = New System.Windows.Forms.PictureBox()
        CType(Me.pbClear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.DarkGreen
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.LightGray
        Me.Button1.Location = New System.Drawing.Point(224, 93)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "send"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'tbComment
        '
        Me.tbComment.Location = New System.Drawing.Point(79, 67)
        Me.tbComment.Name = "tbComment"
        Me.tbComment.Size = New System.Drawing.Size(221, 20)
        Me.tbComment.TabIndex = 3
        '
        'tbFreq
        '
        Me.tbFreq.Location = New System.Drawing.Point(79, 41)
        Me.tbFreq.Name = "tbFreq"
        Me.tbFreq.Size = New System.Drawing.Size(88, 20)
        Me.tbFreq.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Comment"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Freq (kHz)"
        '
        'tbCallsign
        '
        Me.tbCallsign.Location = New System.Drawing.Point(79, 15)
        Me.tbCallsign.Name = "tbCallsign"
        Me.tbCallsign.Size = New System.Drawing.Size(88, 20)
        Me.tbCallsign.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Callsign"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Templates"
        '
        'cbSpotCommentsTemplates
        '
        Me.cbSpotCommentsTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSpotCommentsTemplates.FormattingEnabled = True
        Me.cbSpotCommentsTemplates.Location = New System.Drawing.Point(79, 94)
        Me.cbSpotCommentsTemplates.Name = "cbSpotCommentsTemplates"
        Me.cbSpotCommentsTemplates.Size = New System.Drawing.Size(139, 21)
        Me.cbSpotCommentsTemplates.TabIndex = 16
        Me.cbSpotCommentsTemplates.TabStop = False
        '
        'pbClear
        '
        Me.pbClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbClear.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbClear.Image = My.Resources.Resources.clear
        Me.pbClear.Location = New System.Drawing.Point(173, 17)
        Me.pbClear.Name = "pbClear"
        Me.pbClear.Size = New System.Drawing.Size(16, 16)
        Me.pbClear.TabIndex = 64
        Me.pbClear.TabStop = False
        '
        'sendspot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(308, 126)
        Me.Controls.Add(Me.pbClear)
        Me.Controls.Add(Me.cbSpotCommentsTemplates)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.tbComment)
        Me.Controls.Add(Me.tbFreq)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbCallsign)
        Me.Controls.Add(Me.Label1)
        Me.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(324, 165)
        Me.MinimumSize = New System.Drawing.Size(324, 165)
        Me.Name = "sendspot"
        Me.Text = "Send Cluster Spot"
        CType(Me.pbClear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents tbComment As TextBox
    Friend WithEvents tbFreq As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents tbCallsign As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents cbSpotCommentsTemplates As ComboBox
    Friend WithEvents pbClear As PictureBox
End Class
