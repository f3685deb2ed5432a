<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class test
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(test))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pbOnTopActive = New System.Windows.Forms.PictureBox
        Me.pbOnTopInactive = New System.Windows.Forms.PictureBox
        Me.pbMain = New System.Windows.Forms.PictureBox
        Me.pbClose = New System.Windows.Forms.PictureBox
        Me.pbMove = New System.Windows.Forms.PictureBox
        Me.pbResize = New System.Windows.Forms.PictureBox
        Me.Panel1.SuspendLayout()
        CType(Me.pbOnTopActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbOnTopInactive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMove, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbResize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Maroon
        Me.Panel1.Controls.Add(Me.pbOnTopActive)
        Me.Panel1.Controls.Add(Me.pbOnTopInactive)
        Me.Panel1.Controls.Add(Me.pbMain)
        Me.Panel1.Controls.Add(Me.pbClose)
        Me.Panel1.Controls.Add(Me.pbMove)
        Me.Panel1.Location = New System.Drawing.Point(623, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(165, 29)
        Me.Panel1.TabIndex = 71
        '
        'pbOnTopActive
        '
        Me.pbOnTopActive.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbOnTopActive.Cursor = System.Windows.Forms.Cursors.UpArrow
        Me.pbOnTopActive.Image = My.Resources.Resources.ontop
        Me.pbOnTopActive.Location = New System.Drawing.Point(30, 6)
        Me.pbOnTopActive.Name = "pbOnTopActive"
        Me.pbOnTopActive.Size = New System.Drawing.Size(16, 16)
        Me.pbOnTopActive.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbOnTopActive.TabIndex = 53
        Me.pbOnTopActive.TabStop = False
        '
        'pbOnTopInactive
        '
        Me.pbOnTopInactive.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbOnTopInactive.Image = My.Resources.Resources.ontop
        Me.pbOnTopInactive.Location = New System.Drawing.Point(3, 7)
        Me.pbOnTopInactive.Name = "pbOnTopInactive"
        Me.pbOnTopInactive.Size = New System.Drawing.Size(16, 16)
        Me.pbOnTopInactive.TabIndex = 52
        Me.pbOnTopInactive.TabStop = False
        '
        'pbMain
        '
        Me.pbMain.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbMain.Image = My.Resources.Resources.restore
        Me.pbMain.Location = New System.Drawing.Point(59, 6)
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(16, 16)
        Me.pbMain.TabIndex = 69
        Me.pbMain.TabStop = False
        '
        'pbClose
        '
        Me.pbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbClose.Image = My.Resources.Resources.close
        Me.pbClose.Location = New System.Drawing.Point(140, 6)
        Me.pbClose.Name = "pbClose"
        Me.pbClose.Size = New System.Drawing.Size(16, 16)
        Me.pbClose.TabIndex = 56
        Me.pbClose.TabStop = False
        '
        'pbMove
        '
        Me.pbMove.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbMove.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.pbMove.Image = My.Resources.Resources.move
        Me.pbMove.Location = New System.Drawing.Point(89, 7)
        Me.pbMove.Name = "pbMove"
        Me.pbMove.Size = New System.Drawing.Size(16, 16)
        Me.pbMove.TabIndex = 55
        Me.pbMove.TabStop = False
        '
        'pbResize
        '
        Me.pbResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbResize.BackColor = System.Drawing.Color.Transparent
        Me.pbResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pbResize.Image = CType(resources.GetObject("pbResize.Image"), System.Drawing.Image)
        Me.pbResize.Location = New System.Drawing.Point(780, 430)
        Me.pbResize.Name = "pbResize"
        Me.pbResize.Size = New System.Drawing.Size(8, 8)
        Me.pbResize.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbResize.TabIndex = 72
        Me.pbResize.TabStop = False
        '
        'test
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.pbResize)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "test"
        Me.Text = "test"
        Me.Panel1.ResumeLayout(False)
        CType(Me.pbOnTopActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbOnTopInactive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMove, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbResize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pbOnTopActive As System.Windows.Forms.PictureBox
    Friend WithEvents pbOnTopInactive As System.Windows.Forms.PictureBox
    Friend WithEvents pbMain As System.Windows.Forms.PictureBox
    Friend WithEvents pbClose As System.Windows.Forms.PictureBox
    Friend WithEvents pbMove As System.Windows.Forms.PictureBox
    Friend WithEvents pbResize As System.Windows.Forms.PictureBox
End Class
