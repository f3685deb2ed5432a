<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class consoleout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(consoleout))
        Me.rtConsole = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'rtConsole
        '
        Me.rtConsole.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rtConsole.BackColor = System.Drawing.Color.Black
        Me.rtConsole.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtConsole.ForeColor = System.Drawing.Color.Gainsboro
        Me.rtConsole.Location = New System.Drawing.Point(-2, -2)
        Me.rtConsole.Name = "rtConsole"
        Me.rtConsole.Size = New System.Drawing.Size(1098, 683)
        Me.rtConsole.TabIndex = 0
        Me.rtConsole.Text = ""
        '
        'consoleout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(1095, 680)
        Me.Controls.Add(Me.rtConsole)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "consoleout"
        Me.Text = "consoleout"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rtConsole As System.Windows.Forms.RichTextBox
End Class
