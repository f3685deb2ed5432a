<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Import
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Import))
        Me.BtnImport = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnBrowseAdifFile = New System.Windows.Forms.Button()
        Me.rtImportInfo = New System.Windows.Forms.RichTextBox()
        Me.lstAdifFiles = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'BtnImport
        '
        Me.BtnImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnImport.BackColor = System.Drawing.Color.OliveDrab
        Me.BtnImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnImport.Location = New System.Drawing.Point(469, 355)
        Me.BtnImport.Name = "BtnImport"
        Me.BtnImport.Size = New System.Drawing.Size(115, 35)
        Me.BtnImport.TabIndex = 9
        Me.BtnImport.Text = "Start import"
        Me.BtnImport.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Select file(s) for import"
        '
        'btnBrowseAdifFile
        '
        Me.btnBrowseAdifFile.BackColor = System.Drawing.Color.DimGray
        Me.btnBrowseAdifFile.FlatAppearance.BorderSize = 0
        Me.btnBrowseAdifFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowseAdifFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowseAdifFile.ForeColor = System.Drawing.Color.White
        Me.btnBrowseAdifFile.Location = New System.Drawing.Point(533, 28)
        Me.btnBrowseAdifFile.Name = "btnBrowseAdifFile"
        Me.btnBrowseAdifFile.Size = New System.Drawing.Size(51, 20)
        Me.btnBrowseAdifFile.TabIndex = 204
        Me.btnBrowseAdifFile.Text = "..."
        Me.btnBrowseAdifFile.UseVisualStyleBackColor = False
        '
        'rtImportInfo
        '
        Me.rtImportInfo.BackColor = System.Drawing.Color.MidnightBlue
        Me.rtImportInfo.Location = New System.Drawing.Point(12, 286)
        Me.rtImportInfo.Name = "rtImportInfo"
        Me.rtImportInfo.Size = New System.Drawing.Size(447, 104)
        Me.rtImportInfo.TabIndex = 205
        Me.rtImportInfo.Text = ""
        '
        'lstAdifFiles
        '
        Me.lstAdifFiles.FormattingEnabled = True
        Me.lstAdifFiles.Location = New System.Drawing.Point(12, 28)
        Me.lstAdifFiles.Name = "lstAdifFiles"
        Me.lstAdifFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstAdifFiles.Size = New System.Drawing.Size(524, 238)
        Me.lstAdifFiles.TabIndex = 206
        '
        'Import
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(596, 402)
        Me.Controls.Add(Me.lstAdifFiles)
        Me.Controls.Add(Me.rtImportInfo)
        Me.Controls.Add(Me.btnBrowseAdifFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnImport)
        Me.ForeColor = System.Drawing.Color.Gainsboro
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Import"
        Me.Text = "Import"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnImport As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents btnBrowseAdifFile As Button
    Friend WithEvents rtImportInfo As RichTextBox
    Friend WithEvents lstAdifFiles As ListBox
End Class
