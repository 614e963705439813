<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckBoxPlus
    Inherits System.Windows.Forms.UserControl

    'UserControl1 은(는) 구성 요소 디자이너를 지원합니다.
    Private components As System.ComponentModel.IContainer

    '사용자 정의 컨트롤은 Dispose를 재정의하여 구성 요소 목록을 정리해야 합니다.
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

    '구성 요소 디자이너에 필요합니다.
    Friend WithEvents HintImage As System.Windows.Forms.PictureBox
    Friend WithEvents LayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Toggle As System.Windows.Forms.CheckBox

    '참고: 다음 프로시저는 구성 요소 디자이너에 필요합니다.
    '수정하려면 구성 요소 디자이너를 사용하십시오.
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.Toggle = New System.Windows.Forms.CheckBox()
        Me.HintImage = New System.Windows.Forms.PictureBox()
        Me.LayoutPanel.SuspendLayout()
        CType(Me.HintImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LayoutPanel.Controls.Add(Me.Toggle)
        Me.LayoutPanel.Controls.Add(Me.HintImage)
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "myPanel"
        Me.LayoutPanel.Size = New System.Drawing.Size(30, 22)
        Me.LayoutPanel.TabIndex = 3
        '
        'Toggle
        '
        Me.Toggle.AutoSize = True
        Me.Toggle.Font = New System.Drawing.Font("맑은 고딕", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Toggle.Location = New System.Drawing.Point(0, 0)
        Me.Toggle.Margin = New System.Windows.Forms.Padding(0)
        Me.Toggle.Name = "myCheckBox"
        Me.Toggle.Size = New System.Drawing.Size(31, 22)
        Me.Toggle.TabIndex = 3
        Me.Toggle.Text = "myCheckBox"
        Me.Toggle.UseVisualStyleBackColor = True
        '
        'HintImage
        '
        Me.HintImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HintImage.Location = New System.Drawing.Point(31, 0)
        Me.HintImage.Margin = New System.Windows.Forms.Padding(0)
        Me.HintImage.Name = "myPicture"
        Me.HintImage.Size = New System.Drawing.Size(22, 22)
        Me.HintImage.TabIndex = 1
        Me.HintImage.TabStop = False
        '
        'CheckBoxPlus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.LayoutPanel)
        Me.Name = "CheckBoxPlus"
        Me.Size = New System.Drawing.Size(32, 33)
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        CType(Me.HintImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
