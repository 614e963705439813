<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CAN_Logger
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
        Me.ListViewCcpMessages = New System.Windows.Forms.ListBox()
        Me.ListViewIds = New System.Windows.Forms.ListBox()
        Me.ButtonAddId = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ButtonClear = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CheckBoxPause = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TimerRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListBoxCcpMessages
        '
        Me.ListViewCcpMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewCcpMessages.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListViewCcpMessages.FormattingEnabled = True
        Me.ListViewCcpMessages.IntegralHeight = False
        Me.ListViewCcpMessages.ItemHeight = 14
        Me.ListViewCcpMessages.Location = New System.Drawing.Point(3, 28)
        Me.ListViewCcpMessages.Name = "ListBoxCcpMessages"
        Me.ListViewCcpMessages.Size = New System.Drawing.Size(309, 489)
        Me.ListViewCcpMessages.TabIndex = 7
        '
        'ListViewIds
        '
        Me.ListViewIds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewIds.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListViewIds.FormattingEnabled = True
        Me.ListViewIds.ItemHeight = 16
        Me.ListViewIds.Location = New System.Drawing.Point(3, 3)
        Me.ListViewIds.Name = "ListViewIds"
        Me.ListViewIds.Size = New System.Drawing.Size(94, 294)
        Me.ListViewIds.TabIndex = 8
        '
        'ButtonAddId
        '
        Me.ButtonAddId.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonAddId.Location = New System.Drawing.Point(3, 300)
        Me.ButtonAddId.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.ButtonAddId.Name = "ButtonAddId"
        Me.ButtonAddId.Size = New System.Drawing.Size(94, 27)
        Me.ButtonAddId.TabIndex = 9
        Me.ButtonAddId.Text = "Add Id"
        Me.ButtonAddId.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(1, 1)
        Me.Label6.Margin = New System.Windows.Forms.Padding(1)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(313, 23)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "CCP"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ButtonClear
        '
        Me.ButtonClear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonClear.Location = New System.Drawing.Point(3, 435)
        Me.ButtonClear.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.ButtonClear.Name = "ButtonClear"
        Me.ButtonClear.Size = New System.Drawing.Size(94, 27)
        Me.ButtonClear.TabIndex = 11
        Me.ButtonClear.Text = "Clear"
        Me.ButtonClear.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(316, 1)
        Me.Label7.Margin = New System.Windows.Forms.Padding(1)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(98, 23)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Excluded ids"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'CheckBoxPause
        '
        Me.CheckBoxPause.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxPause.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxPause.Location = New System.Drawing.Point(3, 465)
        Me.CheckBoxPause.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.CheckBoxPause.Name = "CheckBoxPause"
        Me.CheckBoxPause.Size = New System.Drawing.Size(94, 27)
        Me.CheckBoxPause.TabIndex = 13
        Me.CheckBoxPause.Text = "Pause"
        Me.CheckBoxPause.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxPause.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ListViewCcpMessages, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(415, 520)
        Me.TableLayoutPanel1.TabIndex = 17
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ListViewIds, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonAddId, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxPause, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonClear, 0, 3)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(315, 25)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(100, 495)
        Me.TableLayoutPanel2.TabIndex = 13
        '
        'CAN_Logger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 520)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximumSize = New System.Drawing.Size(431, 1200)
        Me.MinimumSize = New System.Drawing.Size(431, 450)
        Me.Name = "CAN_Logger"
        Me.Text = "CAN Logger"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ListViewIds As System.Windows.Forms.ListBox
    Friend WithEvents ButtonAddId As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ButtonClear As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxPause As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListViewCcpMessages As System.Windows.Forms.ListBox
    Friend WithEvents TimerRefresh As System.Windows.Forms.Timer
End Class
