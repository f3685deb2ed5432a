<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class trayform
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(trayform))
        Me.traymenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemCenter = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemShowMain = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemExit = New System.Windows.Forms.ToolStripMenuItem
        Me.traymenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'traymenu
        '
        Me.traymenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemAbout, Me.ToolStripMenuItemSettings, Me.ToolStripMenuItemCenter, Me.ToolStripMenuItemShowMain, Me.ToolStripMenuItemExit})
        Me.traymenu.Name = "traymenu"
        Me.traymenu.Size = New System.Drawing.Size(181, 136)
        '
        'ToolStripMenuItemAbout
        '
        Me.ToolStripMenuItemAbout.Image = CType(resources.GetObject("ToolStripMenuItemAbout.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemAbout.Name = "ToolStripMenuItemAbout"
        Me.ToolStripMenuItemAbout.Size = New System.Drawing.Size(180, 22)
        Me.ToolStripMenuItemAbout.Text = "About"
        '
        'ToolStripMenuItemSettings
        '
        Me.ToolStripMenuItemSettings.Image = CType(resources.GetObject("ToolStripMenuItemSettings.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemSettings.Name = "ToolStripMenuItemSettings"
        Me.ToolStripMenuItemSettings.Size = New System.Drawing.Size(180, 22)
        Me.ToolStripMenuItemSettings.Text = "Settings"
        '
        'ToolStripMenuItemCenter
        '
        Me.ToolStripMenuItemCenter.Image = CType(resources.GetObject("ToolStripMenuItemCenter.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemCenter.Name = "ToolStripMenuItemCenter"
        Me.ToolStripMenuItemCenter.Size = New System.Drawing.Size(180, 22)
        Me.ToolStripMenuItemCenter.Text = "Center 1st screen"
        '
        'ToolStripMenuItemShowMain
        '
        Me.ToolStripMenuItemShowMain.Image = CType(resources.GetObject("ToolStripMenuItemShowMain.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemShowMain.Name = "ToolStripMenuItemShowMain"
        Me.ToolStripMenuItemShowMain.Size = New System.Drawing.Size(180, 22)
        Me.ToolStripMenuItemShowMain.Text = "Show main window"
        '
        'ToolStripMenuItemExit
        '
        Me.ToolStripMenuItemExit.Image = CType(resources.GetObject("ToolStripMenuItemExit.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemExit.Name = "ToolStripMenuItemExit"
        Me.ToolStripMenuItemExit.Size = New System.Drawing.Size(180, 22)
        Me.ToolStripMenuItemExit.Text = "Exit"
        '
        'trayform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "trayform"
        Me.ShowInTaskbar = False
        Me.Text = "trayform"
        Me.TopMost = True
        Me.traymenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents traymenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCenter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemShowMain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemExit As System.Windows.Forms.ToolStripMenuItem
End Class
