<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TermForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TermForm))
        Me.SendCharButton = New System.Windows.Forms.Button()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.TemplateButton = New System.Windows.Forms.ToolStripButton()
        Me.TxMsgCharComboBox = New System.Windows.Forms.ComboBox()
        Me.StatusBarStrip = New System.Windows.Forms.StatusStrip()
        Me.SerialPortNameButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.BaudRateButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.SpringStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ComStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TxMsgHexComboBox = New System.Windows.Forms.ComboBox()
        Me.SendHexButton = New System.Windows.Forms.Button()
        Me.MessageTextBox = New System.Windows.Forms.RichTextBox()
        Me.MessageImages = New System.Windows.Forms.ImageList(Me.components)
        Me.EmptyImages = New System.Windows.Forms.ImageList(Me.components)
        Me.MainToolStrip.SuspendLayout()
        Me.StatusBarStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'SendCharButton
        '
        Me.SendCharButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SendCharButton.Location = New System.Drawing.Point(131, 132)
        Me.SendCharButton.Name = "ButtonSendCHAR"
        Me.SendCharButton.Size = New System.Drawing.Size(19, 125)
        Me.SendCharButton.TabIndex = 3
        Me.SendCharButton.TabStop = False
        Me.SendCharButton.Text = ">"
        Me.SendCharButton.UseVisualStyleBackColor = True
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TemplateButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MainToolStrip.Size = New System.Drawing.Size(133, 38)
        Me.MainToolStrip.TabIndex = 4
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'TemplateButton
        '
        Me.TemplateButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TemplateButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.TemplateButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TemplateButton.Name = "ToolStripButton1"
        Me.TemplateButton.Size = New System.Drawing.Size(33, 119)
        Me.TemplateButton.Text = "ToolStripButton1"
        '
        'TxMsgCharComboBox
        '
        Me.TxMsgCharComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxMsgCharComboBox.Font = New System.Drawing.Font("Times New Roman", 48.0!)
        Me.TxMsgCharComboBox.FormattingEnabled = True
        Me.TxMsgCharComboBox.Location = New System.Drawing.Point(26, 134)
        Me.TxMsgCharComboBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.TxMsgCharComboBox.Name = "ComboBoxTxMsgCHAR"
        Me.TxMsgCharComboBox.Size = New System.Drawing.Size(135, 67)
        Me.TxMsgCharComboBox.TabIndex = 2
        '
        'StatusBarStrip
        '
        Me.StatusBarStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SerialPortNameButton, Me.BaudRateButton, Me.SpringStatusLabel, Me.ComStatusLabel})
        Me.StatusBarStrip.Location = New System.Drawing.Point(0, 136)
        Me.StatusBarStrip.Name = "StatusStrip1"
        Me.StatusBarStrip.Size = New System.Drawing.Size(133, 119)
        Me.StatusBarStrip.TabIndex = 5
        Me.StatusBarStrip.Text = "StatusStrip1"
        '
        'SerialPortNameButton
        '
        Me.SerialPortNameButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SerialPortNameButton.Image = CType(resources.GetObject("button_serial_port_name.Image"), System.Drawing.Image)
        Me.SerialPortNameButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SerialPortNameButton.Name = "button_serial_port_name"
        Me.SerialPortNameButton.Size = New System.Drawing.Size(137, 22)
        Me.SerialPortNameButton.Text = "button_serial_port_name"
        '
        'BaudRateButton
        '
        Me.BaudRateButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BaudRateButton.Image = CType(resources.GetObject("button_serial_baud_rate.Image"), System.Drawing.Image)
        Me.BaudRateButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BaudRateButton.Name = "button_serial_baud_rate"
        Me.BaudRateButton.Size = New System.Drawing.Size(138, 22)
        Me.BaudRateButton.Text = "button_serial_baud_rate"
        '
        'SpringStatusLabel
        '
        Me.SpringStatusLabel.Name = "ToolStripStatusLabel2"
        Me.SpringStatusLabel.Size = New System.Drawing.Size(139, 115)
        Me.SpringStatusLabel.Spring = True
        '
        'ComStatusLabel
        '
        Me.ComStatusLabel.AutoSize = False
        Me.ComStatusLabel.DoubleClickEnabled = True
        Me.ComStatusLabel.Name = "LabelCom"
        Me.ComStatusLabel.Size = New System.Drawing.Size(39, 115)
        Me.ComStatusLabel.Text = "LabelCom"
        '
        'PollTimer
        '
        Me.PollTimer.Enabled = True
        Me.PollTimer.Interval = 10
        '
        'TxMsgHexComboBox
        '
        Me.TxMsgHexComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxMsgHexComboBox.Font = New System.Drawing.Font("Times New Roman", 48.0!)
        Me.TxMsgHexComboBox.FormattingEnabled = True
        Me.TxMsgHexComboBox.Location = New System.Drawing.Point(26, 140)
        Me.TxMsgHexComboBox.Name = "ComboBoxTxMsgHEX"
        Me.TxMsgHexComboBox.Size = New System.Drawing.Size(135, 67)
        Me.TxMsgHexComboBox.TabIndex = 0
        '
        'SendHexButton
        '
        Me.SendHexButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SendHexButton.Location = New System.Drawing.Point(131, 141)
        Me.SendHexButton.Name = "ButtonSendHEX"
        Me.SendHexButton.Size = New System.Drawing.Size(19, 125)
        Me.SendHexButton.TabIndex = 1
        Me.SendHexButton.TabStop = False
        Me.SendHexButton.Text = ">"
        Me.SendHexButton.UseVisualStyleBackColor = True
        '
        'MessageTextBox
        '
        Me.MessageTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MessageTextBox.BackColor = System.Drawing.Color.White
        Me.MessageTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MessageTextBox.Font = New System.Drawing.Font("Times New Roman", 9.75!)
        Me.MessageTextBox.Location = New System.Drawing.Point(26, 125)
        Me.MessageTextBox.Name = "TextBoxMsg"
        Me.MessageTextBox.ReadOnly = True
        Me.MessageTextBox.Size = New System.Drawing.Size(142, 143)
        Me.MessageTextBox.TabIndex = 8
        Me.MessageTextBox.TabStop = False
        Me.MessageTextBox.Text = resources.GetString("TextBoxMsg.Text")
        Me.MessageTextBox.WordWrap = False
        '
        'MessageImages
        '
        Me.MessageImages.ImageStream = CType(resources.GetObject("ImageListWithMsg.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.MessageImages.TransparentColor = System.Drawing.Color.Transparent
        Me.MessageImages.Images.SetKeyName(0, "trans.bmp")
        Me.MessageImages.Images.SetKeyName(1, "0.bmp")
        Me.MessageImages.Images.SetKeyName(2, "1.bmp")
        Me.MessageImages.Images.SetKeyName(3, "2.bmp")
        Me.MessageImages.Images.SetKeyName(4, "3.bmp")
        Me.MessageImages.Images.SetKeyName(5, "4.bmp")
        Me.MessageImages.Images.SetKeyName(6, "5.bmp")
        Me.MessageImages.Images.SetKeyName(7, "6.bmp")
        Me.MessageImages.Images.SetKeyName(8, "7.bmp")
        Me.MessageImages.Images.SetKeyName(9, "8.bmp")
        '
        'EmptyImages
        '
        Me.EmptyImages.ImageStream = CType(resources.GetObject("ImageListNoMsg.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.EmptyImages.TransparentColor = System.Drawing.Color.Transparent
        Me.EmptyImages.Images.SetKeyName(0, "trans.bmp")
        Me.EmptyImages.Images.SetKeyName(1, "0.bmp")
        Me.EmptyImages.Images.SetKeyName(2, "1.bmp")
        Me.EmptyImages.Images.SetKeyName(3, "2.bmp")
        Me.EmptyImages.Images.SetKeyName(4, "3.bmp")
        Me.EmptyImages.Images.SetKeyName(5, "4.bmp")
        Me.EmptyImages.Images.SetKeyName(6, "5.bmp")
        Me.EmptyImages.Images.SetKeyName(7, "6.bmp")
        Me.EmptyImages.Images.SetKeyName(8, "7.bmp")
        Me.EmptyImages.Images.SetKeyName(9, "8.bmp")
        '
        'TermForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(133, 144)
        Me.Controls.Add(Me.MessageTextBox)
        Me.Controls.Add(Me.TxMsgHexComboBox)
        Me.Controls.Add(Me.SendHexButton)
        Me.Controls.Add(Me.StatusBarStrip)
        Me.Controls.Add(Me.TxMsgCharComboBox)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.SendCharButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "TermForm"
        Me.Text = "TermForm"
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.StatusBarStrip.ResumeLayout(False)
        Me.StatusBarStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SendCharButton As System.Windows.Forms.Button
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents TxMsgCharComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TemplateButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusBarStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents SerialPortNameButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents SpringStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ComStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PollTimer As System.Windows.Forms.Timer
    Friend WithEvents TxMsgHexComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SendHexButton As System.Windows.Forms.Button
    Friend WithEvents MessageTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents MessageImages As System.Windows.Forms.ImageList
    Friend WithEvents EmptyImages As System.Windows.Forms.ImageList
    Friend WithEvents BaudRateButton As System.Windows.Forms.ToolStripDropDownButton

End Class
