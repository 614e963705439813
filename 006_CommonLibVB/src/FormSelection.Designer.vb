<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelection
    Inherits System.Windows.Forms.Form

    'Формы переопределяют dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelection))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ItemImages = New System.Windows.Forms.ImageList(Me.components)
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ItemsGroup = New System.Windows.Forms.GroupBox()
        Me.SecondRadio = New System.Windows.Forms.RadioButton()
        Me.FirstRadio = New System.Windows.Forms.RadioButton()
        Me.ItemsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OkButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OkButton.ImageKey = "ok.ico"
        Me.OkButton.ImageList = Me.ItemImages
        Me.OkButton.Location = New System.Drawing.Point(111, 26)
        Me.OkButton.Name = "btn_ok"
        Me.OkButton.Size = New System.Drawing.Size(15, 112)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "ОК"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'ItemImages
        '
        Me.ItemImages.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ItemImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ItemImages.Images.SetKeyName(0, "ok.ico")
        Me.ItemImages.Images.SetKeyName(1, "cancel.ico")
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CancelButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CancelButton.ImageKey = "cancel.ico"
        Me.CancelButton.ImageList = Me.ItemImages
        Me.CancelButton.Location = New System.Drawing.Point(111, 113)
        Me.CancelButton.Name = "btn_cancel"
        Me.CancelButton.Size = New System.Drawing.Size(15, 112)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Отмена"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ItemsGroup
        '
        Me.ItemsGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ItemsGroup.Controls.Add(Me.SecondRadio)
        Me.ItemsGroup.Controls.Add(Me.FirstRadio)
        Me.ItemsGroup.Location = New System.Drawing.Point(26, 26)
        Me.ItemsGroup.Name = "group_items"
        Me.ItemsGroup.Size = New System.Drawing.Size(114, 11)
        Me.ItemsGroup.TabIndex = 3
        Me.ItemsGroup.TabStop = False
        Me.ItemsGroup.Text = "group_items"
        '
        'SecondRadio
        '
        Me.SecondRadio.AutoSize = True
        Me.SecondRadio.Location = New System.Drawing.Point(16, 80)
        Me.SecondRadio.Name = "RadioButton2"
        Me.SecondRadio.Size = New System.Drawing.Size(79, 115)
        Me.SecondRadio.TabIndex = 1
        Me.SecondRadio.TabStop = True
        Me.SecondRadio.Text = "RadioButton2"
        Me.SecondRadio.UseVisualStyleBackColor = True
        Me.SecondRadio.Visible = False
        '
        'FirstRadio
        '
        Me.FirstRadio.AutoSize = True
        Me.FirstRadio.Location = New System.Drawing.Point(16, 38)
        Me.FirstRadio.Name = "RadioButton1"
        Me.FirstRadio.Size = New System.Drawing.Size(79, 115)
        Me.FirstRadio.TabIndex = 0
        Me.FirstRadio.TabStop = True
        Me.FirstRadio.Text = "RadioButton1"
        Me.FirstRadio.UseVisualStyleBackColor = True
        Me.FirstRadio.Visible = False
        '
        'FormSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(116, 117)
        Me.Controls.Add(Me.ItemsGroup)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelection"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SelectionDialog"
        Me.ItemsGroup.ResumeLayout(False)
        Me.ItemsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ItemsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SecondRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FirstRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ItemImages As System.Windows.Forms.ImageList
End Class
