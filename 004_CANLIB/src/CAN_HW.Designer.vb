<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CAN_HW
    Inherits System.Windows.Forms.Form

    'Form x erbt von System.Windows.Forms.Form.
    'Das Überschreiben wird verwendet, um eine Liste der Komponenten zu bereinigen.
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
    'Das Bearbeiten mit dem Windows Form-Designer ist möglich.  Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbbChannel = New System.Windows.Forms.ComboBox
        Me.cbbHwType = New System.Windows.Forms.ComboBox
        Me.cbbInterrupt = New System.Windows.Forms.ComboBox
        Me.label5 = New System.Windows.Forms.Label
        Me.cbbIO = New System.Windows.Forms.ComboBox
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.cbbBaudrates = New System.Windows.Forms.ComboBox
        Me.label2 = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.btnInit = New System.Windows.Forms.Button
        Me.btnRelease = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cbbChannel
        '
        Me.cbbChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbChannel.Enabled = False
        Me.cbbChannel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbbChannel.Items.AddRange(New Object() {"(USB1) 51h", "(USB2) 52h", "(USB3) 53h", "(USB4) 54h", "(USB5) 55h", "(USB6) 56h", "(USB7) 57h", "(USB8) 58h", "(USB9) 59h", "(USB10) 5Ah", "(USB11) 5Ch", "(USB12) 5Dh", "(USB13) 5Eh", "(USB14) 5Fh", "(USB15) 60h", "(USB16) 61h", "(USB17) 62h", "(USB18) 63h", "(USB19) 64h", "(USB20) 65h", "(USB21) 66h", "(USB22) 67h", "(USB23) 68h", "(USB24) 69h", "(USB25) 6Ah", "(USB26) 6Bh", "(USB27) 6Ch", "(USB28) 6Dh"})
        Me.cbbChannel.Location = New System.Drawing.Point(14, 120)
        Me.cbbChannel.Name = "cbbChannel"
        Me.cbbChannel.Size = New System.Drawing.Size(160, 21)
        Me.cbbChannel.TabIndex = 30
        '
        'cbbHwType
        '
        Me.cbbHwType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbHwType.Enabled = False
        Me.cbbHwType.Items.AddRange(New Object() {"ISA-82C200", "ISA-SJA1000", "PCI", "USB", "PC/104", "PC/104-P", "LPT(1)"})
        Me.cbbHwType.Location = New System.Drawing.Point(29, 58)
        Me.cbbHwType.Name = "cbbHwType"
        Me.cbbHwType.Size = New System.Drawing.Size(110, 21)
        Me.cbbHwType.TabIndex = 31
        '
        'cbbInterrupt
        '
        Me.cbbInterrupt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbInterrupt.Enabled = False
        Me.cbbInterrupt.Items.AddRange(New Object() {"Nothing (0)", "3 (3)", "4 (4)", "5 (5)", "7 (7)", "9 (&H9)", "10 (&HA)", "11 (&HB)", "12 (&HC)"})
        Me.cbbInterrupt.Location = New System.Drawing.Point(391, 58)
        Me.cbbInterrupt.Name = "cbbInterrupt"
        Me.cbbInterrupt.Size = New System.Drawing.Size(90, 21)
        Me.cbbInterrupt.TabIndex = 58
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(290, 33)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(80, 23)
        Me.label5.TabIndex = 34
        Me.label5.Text = "IO-Address"
        '
        'cbbIO
        '
        Me.cbbIO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbIO.Enabled = False
        Me.cbbIO.Items.AddRange(New Object() {"100 (0x00000100)", "120 (0x00000120)", "140 (0x00000140)", "200 (0x00000200)", "220 (0x00000220)", "240 (0x00000240)", "260 (0x00000260)", "280 (0x00000280)", "2A0 (0x000002A0)", "2C0 (0x000002C0)", "2E0 (0x000002E0)", "300 (0x00000300)", "320 (0x00000320)", "340 (0x00000340)", "360 (0x00000360)", "378 (0x00000378)", "400 (0x00000400)", "480 (0x00000480)", "6552 (0x000019A8)", "278 (0x00000278)", "2E8 (0x000002E8)", "2F8 (0x000002F8)", "380 (0x00000380)", "3E0 (0x000003E0)"})
        Me.cbbIO.Location = New System.Drawing.Point(291, 58)
        Me.cbbIO.Name = "cbbIO"
        Me.cbbIO.Size = New System.Drawing.Size(90, 21)
        Me.cbbIO.TabIndex = 35
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(390, 33)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(90, 23)
        Me.label4.TabIndex = 36
        Me.label4.Text = "Interrupt"
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(490, 33)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(60, 23)
        Me.label3.TabIndex = 37
        Me.label3.Text = "Channel"
        '
        'cbbBaudrates
        '
        Me.cbbBaudrates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbBaudrates.Enabled = False
        Me.cbbBaudrates.Items.AddRange(New Object() {"5 kbit/s (5K)", "10 kbit/s (10K)", "20 kbit/s (20K)", "20 kbit/s (20K)", "50 kbit/s (50K)", "100 kbit/s (100K)", "125 kbit/s (125K)", "125 kbit/s (500K)", "250 kbit/s (250K)", "250 kbit/s (1M)", "500 kbit/s (500K)", "800 kbit/s (800K)", "1 Mbit/s (1M)", "100 kbit/s (500K)"})
        Me.cbbBaudrates.Location = New System.Drawing.Point(151, 58)
        Me.cbbBaudrates.Name = "cbbBaudrates"
        Me.cbbBaudrates.Size = New System.Drawing.Size(130, 21)
        Me.cbbBaudrates.TabIndex = 39
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(150, 33)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(100, 23)
        Me.label2.TabIndex = 40
        Me.label2.Text = "Baud-Rate"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(11, 33)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(100, 23)
        Me.label1.TabIndex = 120
        Me.label1.Text = "Hardware Type"
        '
        'btnInit
        '
        Me.btnInit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInit.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnInit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnInit.Location = New System.Drawing.Point(300, 120)
        Me.btnInit.Name = "btnInit"
        Me.btnInit.Size = New System.Drawing.Size(85, 21)
        Me.btnInit.TabIndex = 41
        Me.btnInit.Text = "Initialize"
        '
        'btnRelease
        '
        Me.btnRelease.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRelease.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRelease.Enabled = False
        Me.btnRelease.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelease.Location = New System.Drawing.Point(395, 120)
        Me.btnRelease.Name = "btnRelease"
        Me.btnRelease.Size = New System.Drawing.Size(85, 21)
        Me.btnRelease.TabIndex = 42
        Me.btnRelease.Text = "Release"
        '
        'CAN_HW
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 160)
        Me.Controls.Add(Me.cbbBaudrates)
        Me.Controls.Add(Me.cbbChannel)
        Me.Controls.Add(Me.cbbHwType)
        Me.Controls.Add(Me.btnRelease)
        Me.Controls.Add(Me.cbbInterrupt)
        Me.Controls.Add(Me.btnInit)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.cbbIO)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "PcanView"
        Me.Text = "PcanView"
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents cbbChannel As System.Windows.Forms.ComboBox
    Private WithEvents cbbHwType As System.Windows.Forms.ComboBox
    Private WithEvents cbbInterrupt As System.Windows.Forms.ComboBox
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents cbbIO As System.Windows.Forms.ComboBox
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents cbbBaudrates As System.Windows.Forms.ComboBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents btnInit As System.Windows.Forms.Button
    Private WithEvents btnRelease As System.Windows.Forms.Button

End Class
