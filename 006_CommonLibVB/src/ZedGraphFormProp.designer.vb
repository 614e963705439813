<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZedGraphFormProp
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DeleteCurveButton = New System.Windows.Forms.Button()
        Me.CancelActionButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.YAxisMaxUpDown = New System.Windows.Forms.NumericUpDown()
        Me.YAxisMinUpDown = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CurveWidthUpDown = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.VisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.CurveColorComboBox = New CommonLibVB.ColorPicker.gColorComboBox()
        Me.CustomCurveColorButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.YAxisMaxUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YAxisMinUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.CurveWidthUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DeleteCurveButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CancelActionButton, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OkButton, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(26, 130)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(130, 87)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DeleteCurveButton
        '
        Me.DeleteCurveButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeleteCurveButton.Location = New System.Drawing.Point(0, 0)
        Me.DeleteCurveButton.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.DeleteCurveButton.Name = "btn_delete_curve"
        Me.DeleteCurveButton.Size = New System.Drawing.Size(79, 87)
        Me.DeleteCurveButton.TabIndex = 2
        Me.DeleteCurveButton.Text = "データ系列削除"
        Me.DeleteCurveButton.UseVisualStyleBackColor = True
        '
        'CancelActionButton
        '
        Me.CancelActionButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelActionButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CancelActionButton.Location = New System.Drawing.Point(169, 0)
        Me.CancelActionButton.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.CancelActionButton.Name = "Cancel_Button"
        Me.CancelActionButton.Size = New System.Drawing.Size(79, 87)
        Me.CancelActionButton.TabIndex = 27
        Me.CancelActionButton.Text = "キャンセル"
        '
        'OkButton
        '
        Me.OkButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OkButton.Location = New System.Drawing.Point(170, 0)
        Me.OkButton.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(79, 87)
        Me.OkButton.TabIndex = 8
        Me.OkButton.Text = "OK"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.Label1.Location = New System.Drawing.Point(16, 21)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(9, 171)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Ｙ軸"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox1.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.0!)
        Me.GroupBox1.Location = New System.Drawing.Point(26, 26)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Size = New System.Drawing.Size(130, 172)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "左側軸設定"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.YAxisMaxUpDown, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.YAxisMinUpDown, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 173)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Padding = New System.Windows.Forms.Padding(16, 5, 16, 5)
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(130, 39)
        Me.TableLayoutPanel2.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(9, 171)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "色"
        '
        'YAxisMaxUpDown
        '
        Me.YAxisMaxUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YAxisMaxUpDown.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.YAxisMaxUpDown.Location = New System.Drawing.Point(19, 86)
        Me.YAxisMaxUpDown.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.YAxisMaxUpDown.Name = "num_yaxis_max"
        Me.YAxisMaxUpDown.Size = New System.Drawing.Size(174, 85)
        Me.YAxisMaxUpDown.TabIndex = 2
        Me.YAxisMaxUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'YAxisMinUpDown
        '
        Me.YAxisMinUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YAxisMinUpDown.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.YAxisMinUpDown.Location = New System.Drawing.Point(19, 27)
        Me.YAxisMinUpDown.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.YAxisMinUpDown.Name = "num_yaxis_min"
        Me.YAxisMinUpDown.Size = New System.Drawing.Size(174, 85)
        Me.YAxisMinUpDown.TabIndex = 1
        Me.YAxisMinUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel3)
        Me.GroupBox2.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.0!)
        Me.GroupBox2.Location = New System.Drawing.Point(26, 160)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBox2.Size = New System.Drawing.Size(130, 175)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "曲線設定"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label5, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Label3, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.CurveWidthUpDown, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label4, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.VisibleCheckBox, 1, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.CurveColorComboBox, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.CustomCurveColorButton, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 173)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Padding = New System.Windows.Forms.Padding(16, 5, 16, 5)
        Me.TableLayoutPanel3.RowCount = 8
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(130, 167)
        Me.TableLayoutPanel3.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.Label5.Location = New System.Drawing.Point(16, 137)
        Me.Label5.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(9, 171)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "幅"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.Label3.Location = New System.Drawing.Point(16, 16)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(9, 171)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "色"
        '
        'CurveWidthUpDown
        '
        Me.CurveWidthUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CurveWidthUpDown.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.CurveWidthUpDown.Location = New System.Drawing.Point(19, 9)
        Me.CurveWidthUpDown.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CurveWidthUpDown.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.CurveWidthUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CurveWidthUpDown.Name = "num_curve_width"
        Me.CurveWidthUpDown.Size = New System.Drawing.Size(174, 85)
        Me.CurveWidthUpDown.TabIndex = 5
        Me.CurveWidthUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CurveWidthUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.Label4.Location = New System.Drawing.Point(16, 39)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(9, 171)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "表示"
        '
        'VisibleCheckBox
        '
        Me.VisibleCheckBox.AutoSize = True
        Me.VisibleCheckBox.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.VisibleCheckBox.Location = New System.Drawing.Point(19, 84)
        Me.VisibleCheckBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.VisibleCheckBox.Name = "check_visible"
        Me.VisibleCheckBox.Size = New System.Drawing.Size(54, 38)
        Me.VisibleCheckBox.TabIndex = 6
        Me.VisibleCheckBox.Text = "表示"
        Me.VisibleCheckBox.UseVisualStyleBackColor = True
        '
        'CurveColorComboBox
        '
        Me.CurveColorComboBox.CustomColor = System.Drawing.Color.White
        Me.CurveColorComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CurveColorComboBox.DropDownHeight = 176
        Me.CurveColorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CurveColorComboBox.DropDownWidth = 137
        Me.CurveColorComboBox.Font = New System.Drawing.Font("ＭＳ ゴシック", 7.0!)
        Me.CurveColorComboBox.FormattingEnabled = True
        Me.CurveColorComboBox.InitializeColor = False
        Me.CurveColorComboBox.IntegralHeight = False
        Me.CurveColorComboBox.ItemHeight = 33
        Me.CurveColorComboBox.Location = New System.Drawing.Point(19, 27)
        Me.CurveColorComboBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CurveColorComboBox.MaxDropDownItems = 22
        Me.CurveColorComboBox.Name = "combo_curve_color"
        Me.CurveColorComboBox.Size = New System.Drawing.Size(174, 85)
        Me.CurveColorComboBox.TabIndex = 3
        '
        'CustomCurveColorButton
        '
        Me.CustomCurveColorButton.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.0!)
        Me.CustomCurveColorButton.Location = New System.Drawing.Point(19, 86)
        Me.CustomCurveColorButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CustomCurveColorButton.Name = "btn_custom_curve_color"
        Me.CustomCurveColorButton.Size = New System.Drawing.Size(174, 85)
        Me.CustomCurveColorButton.TabIndex = 4
        Me.CustomCurveColorButton.Text = "その他色..."
        Me.CustomCurveColorButton.UseVisualStyleBackColor = True
        '
        'ZedGraphFormProp
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(16.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelActionButton
        Me.ClientSize = New System.Drawing.Size(177, 178)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ZedGraphFormProp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "プロパティ"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.YAxisMaxUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YAxisMinUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.CurveWidthUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelActionButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents YAxisMinUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents YAxisMaxUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CustomCurveColorButton As System.Windows.Forms.Button
    Friend WithEvents CurveColorComboBox As CommonLibVB.ColorPicker.gColorComboBox
    Friend WithEvents DeleteCurveButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CurveWidthUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents VisibleCheckBox As System.Windows.Forms.CheckBox

End Class
