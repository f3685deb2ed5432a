<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mini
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mini))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbCall = New System.Windows.Forms.TextBox()
        Me.lblMiniFreq = New System.Windows.Forms.Label()
        Me.pbSave = New System.Windows.Forms.PictureBox()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.pbOnTopInactive = New System.Windows.Forms.PictureBox()
        Me.pbOnTopActive = New System.Windows.Forms.PictureBox()
        Me.pbMove = New System.Windows.Forms.PictureBox()
        Me.pbClose = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMode = New System.Windows.Forms.Label()
        Me.LblTimeOn = New System.Windows.Forms.Label()
        Me.lblMsgCounter = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.pbClear = New System.Windows.Forms.PictureBox()
        Me.lblSendSpot = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbRSTSent = New System.Windows.Forms.TextBox()
        Me.tbRSTRec = New System.Windows.Forms.TextBox()
        Me.TimerHighlight = New System.Windows.Forms.Timer(Me.components)
        Me.pbResize = New System.Windows.Forms.PictureBox()
        Me.pbMain = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblComment = New System.Windows.Forms.Label()
        Me.tbComment = New System.Windows.Forms.TextBox()
        Me.lblBkCallsign = New System.Windows.Forms.Label()
        Me.pbSettings = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbAzimuth = New System.Windows.Forms.TextBox()
        Me.lblBtnPSTGo = New System.Windows.Forms.Label()
        Me.lblQRZcom = New System.Windows.Forms.Label()
        Me.tbLocator = New System.Windows.Forms.TextBox()
        Me.lblPrevQSO = New System.Windows.Forms.Label()
        CType(Me.pbSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbOnTopInactive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbOnTopActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMove, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbClear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbResize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.pbSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(2, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(28, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Call"
        '
        'tbCall
        '
        Me.tbCall.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbCall.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbCall.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCall.Location = New System.Drawing.Point(45, 4)
        Me.tbCall.MaxLength = 16
        Me.tbCall.Name = "tbCall"
        Me.tbCall.Size = New System.Drawing.Size(101, 23)
        Me.tbCall.TabIndex = 1
        '
        'lblMiniFreq
        '
        Me.lblMiniFreq.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMiniFreq.AutoSize = True
        Me.lblMiniFreq.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMiniFreq.ForeColor = System.Drawing.Color.Lime
        Me.lblMiniFreq.Location = New System.Drawing.Point(116, 104)
        Me.lblMiniFreq.Name = "lblMiniFreq"
        Me.lblMiniFreq.Size = New System.Drawing.Size(56, 17)
        Me.lblMiniFreq.TabIndex = 2
        Me.lblMiniFreq.Text = "Label2"
        '
        'pbSave
        '
        Me.pbSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbSave.Image = My.Resources.Resources.Save
        Me.pbSave.Location = New System.Drawing.Point(148, 7)
        Me.pbSave.Name = "pbSave"
        Me.pbSave.Size = New System.Drawing.Size(16, 16)
        Me.pbSave.TabIndex = 50
        Me.pbSave.TabStop = False
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.BackColor = System.Drawing.Color.Maroon
        Me.lblMsg.Location = New System.Drawing.Point(0, 103)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(199, 20)
        Me.lblMsg.TabIndex = 51
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMsg.Visible = False
        '
        'pbOnTopInactive
        '
        Me.pbOnTopInactive.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbOnTopInactive.Image = My.Resources.Resources.ontop
        Me.pbOnTopInactive.Location = New System.Drawing.Point(10, 2)
        Me.pbOnTopInactive.Name = "pbOnTopInactive"
        Me.pbOnTopInactive.Size = New System.Drawing.Size(16, 16)
        Me.pbOnTopInactive.TabIndex = 52
        Me.pbOnTopInactive.TabStop = False
        '
        'pbOnTopActive
        '
        Me.pbOnTopActive.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbOnTopActive.Cursor = System.Windows.Forms.Cursors.UpArrow
        Me.pbOnTopActive.Image = My.Resources.Resources.ontop_active
        Me.pbOnTopActive.Location = New System.Drawing.Point(10, 2)
        Me.pbOnTopActive.Name = "pbOnTopActive"
        Me.pbOnTopActive.Size = New System.Drawing.Size(16, 16)
        Me.pbOnTopActive.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbOnTopActive.TabIndex = 53
        Me.pbOnTopActive.TabStop = False
        '
        'pbMove
        '
        Me.pbMove.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbMove.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.pbMove.Image = My.Resources.Resources.move
        Me.pbMove.Location = New System.Drawing.Point(59, 2)
        Me.pbMove.Name = "pbMove"
        Me.pbMove.Size = New System.Drawing.Size(16, 16)
        Me.pbMove.TabIndex = 55
        Me.pbMove.TabStop = False
        '
        'pbClose
        '
        Me.pbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbClose.Image = My.Resources.Resources.close
        Me.pbClose.Location = New System.Drawing.Point(80, 2)
        Me.pbClose.Name = "pbClose"
        Me.pbClose.Size = New System.Drawing.Size(16, 16)
        Me.pbClose.TabIndex = 56
        Me.pbClose.TabStop = False
        '
        'lblMode
        '
        Me.lblMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMode.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(3, 103)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(48, 17)
        Me.lblMode.TabIndex = 57
        Me.lblMode.Text = "Mode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblTimeOn
        '
        Me.LblTimeOn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblTimeOn.AutoSize = True
        Me.LblTimeOn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblTimeOn.ForeColor = System.Drawing.Color.Yellow
        Me.LblTimeOn.Location = New System.Drawing.Point(59, 106)
        Me.LblTimeOn.Name = "LblTimeOn"
        Me.LblTimeOn.Size = New System.Drawing.Size(39, 13)
        Me.LblTimeOn.TabIndex = 58
        Me.LblTimeOn.Text = "Label3"
        '
        'lblMsgCounter
        '
        Me.lblMsgCounter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMsgCounter.AutoSize = True
        Me.lblMsgCounter.BackColor = System.Drawing.Color.Transparent
        Me.lblMsgCounter.Location = New System.Drawing.Point(184, 107)
        Me.lblMsgCounter.Name = "lblMsgCounter"
        Me.lblMsgCounter.Size = New System.Drawing.Size(0, 13)
        Me.lblMsgCounter.TabIndex = 59
        Me.lblMsgCounter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(2, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 15)
        Me.Label3.TabIndex = 60
        Me.Label3.Text = "Name"
        '
        'tbName
        '
        Me.tbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbName.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbName.Location = New System.Drawing.Point(45, 53)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(144, 23)
        Me.tbName.TabIndex = 4
        '
        'pbClear
        '
        Me.pbClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbClear.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbClear.Image = My.Resources.Resources.clear
        Me.pbClear.Location = New System.Drawing.Point(173, 7)
        Me.pbClear.Name = "pbClear"
        Me.pbClear.Size = New System.Drawing.Size(16, 16)
        Me.pbClear.TabIndex = 63
        Me.pbClear.TabStop = False
        '
        'lblSendSpot
        '
        Me.lblSendSpot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSendSpot.BackColor = System.Drawing.Color.SeaGreen
        Me.lblSendSpot.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSendSpot.Location = New System.Drawing.Point(229, 35)
        Me.lblSendSpot.Name = "lblSendSpot"
        Me.lblSendSpot.Size = New System.Drawing.Size(60, 15)
        Me.lblSendSpot.TabIndex = 65
        Me.lblSendSpot.Text = "send spot"
        Me.lblSendSpot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSendSpot.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "RST S"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(101, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "RST R"
        '
        'tbRSTSent
        '
        Me.tbRSTSent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbRSTSent.Location = New System.Drawing.Point(45, 30)
        Me.tbRSTSent.Name = "tbRSTSent"
        Me.tbRSTSent.Size = New System.Drawing.Size(42, 20)
        Me.tbRSTSent.TabIndex = 2
        '
        'tbRSTRec
        '
        Me.tbRSTRec.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbRSTRec.Location = New System.Drawing.Point(147, 30)
        Me.tbRSTRec.Name = "tbRSTRec"
        Me.tbRSTRec.Size = New System.Drawing.Size(42, 20)
        Me.tbRSTRec.TabIndex = 3
        '
        'TimerHighlight
        '
        Me.TimerHighlight.Interval = 2000
        '
        'pbResize
        '
        Me.pbResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbResize.BackColor = System.Drawing.Color.Transparent
        Me.pbResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pbResize.Image = CType(resources.GetObject("pbResize.Image"), System.Drawing.Image)
        Me.pbResize.Location = New System.Drawing.Point(281, 115)
        Me.pbResize.Name = "pbResize"
        Me.pbResize.Size = New System.Drawing.Size(8, 8)
        Me.pbResize.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbResize.TabIndex = 68
        Me.pbResize.TabStop = False
        '
        'pbMain
        '
        Me.pbMain.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbMain.Image = My.Resources.Resources.restore
        Me.pbMain.Location = New System.Drawing.Point(35, 2)
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(16, 16)
        Me.pbMain.TabIndex = 69
        Me.pbMain.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.pbOnTopActive)
        Me.Panel1.Controls.Add(Me.pbOnTopInactive)
        Me.Panel1.Controls.Add(Me.pbMain)
        Me.Panel1.Controls.Add(Me.pbClose)
        Me.Panel1.Controls.Add(Me.pbMove)
        Me.Panel1.Location = New System.Drawing.Point(192, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(101, 21)
        Me.Panel1.TabIndex = 70
        '
        'LblComment
        '
        Me.LblComment.AutoSize = True
        Me.LblComment.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblComment.Location = New System.Drawing.Point(2, 81)
        Me.LblComment.Name = "LblComment"
        Me.LblComment.Size = New System.Drawing.Size(61, 15)
        Me.LblComment.TabIndex = 71
        Me.LblComment.Text = "Comment"
        '
        'tbComment
        '
        Me.tbComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbComment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbComment.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbComment.Location = New System.Drawing.Point(70, 79)
        Me.tbComment.Multiline = True
        Me.tbComment.Name = "tbComment"
        Me.tbComment.Size = New System.Drawing.Size(211, 20)
        Me.tbComment.TabIndex = 5
        '
        'lblBkCallsign
        '
        Me.lblBkCallsign.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBkCallsign.AutoSize = True
        Me.lblBkCallsign.BackColor = System.Drawing.Color.Transparent
        Me.lblBkCallsign.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBkCallsign.ForeColor = System.Drawing.Color.DarkGray
        Me.lblBkCallsign.Location = New System.Drawing.Point(203, 104)
        Me.lblBkCallsign.Name = "lblBkCallsign"
        Me.lblBkCallsign.Size = New System.Drawing.Size(56, 17)
        Me.lblBkCallsign.TabIndex = 73
        Me.lblBkCallsign.Text = "Label5"
        Me.lblBkCallsign.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbSettings
        '
        Me.pbSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbSettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbSettings.Image = My.Resources.Resources.gear1
        Me.pbSettings.Location = New System.Drawing.Point(202, 33)
        Me.pbSettings.Name = "pbSettings"
        Me.pbSettings.Size = New System.Drawing.Size(16, 16)
        Me.pbSettings.TabIndex = 70
        Me.pbSettings.TabStop = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(207, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 13)
        Me.Label5.TabIndex = 75
        Me.Label5.Text = "AZ"
        '
        'tbAzimuth
        '
        Me.tbAzimuth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbAzimuth.BackColor = System.Drawing.Color.Black
        Me.tbAzimuth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbAzimuth.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbAzimuth.ForeColor = System.Drawing.Color.Yellow
        Me.tbAzimuth.Location = New System.Drawing.Point(229, 56)
        Me.tbAzimuth.Name = "tbAzimuth"
        Me.tbAzimuth.Size = New System.Drawing.Size(38, 14)
        Me.tbAzimuth.TabIndex = 76
        Me.tbAzimuth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBtnPSTGo
        '
        Me.lblBtnPSTGo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBtnPSTGo.BackColor = System.Drawing.Color.SeaGreen
        Me.lblBtnPSTGo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblBtnPSTGo.Location = New System.Drawing.Point(269, 57)
        Me.lblBtnPSTGo.Name = "lblBtnPSTGo"
        Me.lblBtnPSTGo.Size = New System.Drawing.Size(19, 14)
        Me.lblBtnPSTGo.TabIndex = 77
        Me.lblBtnPSTGo.Text = "go"
        '
        'lblQRZcom
        '
        Me.lblQRZcom.AutoSize = True
        Me.lblQRZcom.BackColor = System.Drawing.Color.DimGray
        Me.lblQRZcom.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQRZcom.Location = New System.Drawing.Point(4, 17)
        Me.lblQRZcom.Name = "lblQRZcom"
        Me.lblQRZcom.Size = New System.Drawing.Size(33, 9)
        Me.lblQRZcom.TabIndex = 78
        Me.lblQRZcom.Text = "qrz.com"
        Me.lblQRZcom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbLocator
        '
        Me.tbLocator.Location = New System.Drawing.Point(128, 84)
        Me.tbLocator.Name = "tbLocator"
        Me.tbLocator.Size = New System.Drawing.Size(100, 20)
        Me.tbLocator.TabIndex = 82
        Me.tbLocator.Visible = False
        '
        'lblPrevQSO
        '
        Me.lblPrevQSO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPrevQSO.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblPrevQSO.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.lblPrevQSO.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrevQSO.ForeColor = System.Drawing.Color.DarkGray
        Me.lblPrevQSO.Location = New System.Drawing.Point(45, 4)
        Me.lblPrevQSO.Name = "lblPrevQSO"
        Me.lblPrevQSO.Size = New System.Drawing.Size(101, 23)
        Me.lblPrevQSO.TabIndex = 83
        Me.lblPrevQSO.Visible = False
        '
        'mini
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(293, 127)
        Me.Controls.Add(Me.lblPrevQSO)
        Me.Controls.Add(Me.tbLocator)
        Me.Controls.Add(Me.lblQRZcom)
        Me.Controls.Add(Me.lblBtnPSTGo)
        Me.Controls.Add(Me.tbAzimuth)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.pbSettings)
        Me.Controls.Add(Me.tbComment)
        Me.Controls.Add(Me.LblComment)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pbResize)
        Me.Controls.Add(Me.tbRSTSent)
        Me.Controls.Add(Me.tbRSTRec)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblSendSpot)
        Me.Controls.Add(Me.pbClear)
        Me.Controls.Add(Me.tbName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblMsgCounter)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.LblTimeOn)
        Me.Controls.Add(Me.lblMode)
        Me.Controls.Add(Me.pbSave)
        Me.Controls.Add(Me.lblMiniFreq)
        Me.Controls.Add(Me.tbCall)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblBkCallsign)
        Me.ForeColor = System.Drawing.Color.Gainsboro
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(293, 106)
        Me.Name = "mini"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "mini"
        CType(Me.pbSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbOnTopInactive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbOnTopActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMove, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbClear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbResize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.pbSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents tbCall As TextBox
    Friend WithEvents lblMiniFreq As Label
    Friend WithEvents pbSave As PictureBox
    Friend WithEvents lblMsg As Label
    Friend WithEvents pbOnTopInactive As PictureBox
    Friend WithEvents pbOnTopActive As PictureBox
    Friend WithEvents pbMove As PictureBox
    Friend WithEvents pbClose As PictureBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lblMode As Label
    Friend WithEvents LblTimeOn As Label
    Friend WithEvents lblMsgCounter As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents tbName As TextBox
    Friend WithEvents pbClear As PictureBox
    Friend WithEvents lblSendSpot As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents tbRSTSent As TextBox
    Friend WithEvents tbRSTRec As TextBox
    Friend WithEvents TimerHighlight As Timer
    Friend WithEvents pbResize As PictureBox
    Friend WithEvents pbMain As PictureBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LblComment As Label
    Friend WithEvents tbComment As TextBox
    Friend WithEvents lblBkCallsign As Label
    Friend WithEvents pbSettings As PictureBox
    Friend WithEvents Label5 As Label
    Friend WithEvents tbAzimuth As TextBox
    Friend WithEvents lblBtnPSTGo As Label
    Friend WithEvents lblQRZcom As Label
    Friend WithEvents tbLocator As TextBox
    Friend WithEvents lblPrevQSO As Label
End Class
