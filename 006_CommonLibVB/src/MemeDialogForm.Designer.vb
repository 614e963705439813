<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MemeDialogForm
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
        Me.MemeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MemePicture = New System.Windows.Forms.PictureBox()
        Me.MemeLabel = New System.Windows.Forms.Label()
        CType(Me.MemePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MemeTimer
        '
        Me.MemeTimer.Interval = 1000
        '
        'MemePicture
        '
        Me.MemePicture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MemePicture.Location = New System.Drawing.Point(0, 0)
        Me.MemePicture.Name = "PictureBox1"
        Me.MemePicture.Size = New System.Drawing.Size(122, 122)
        Me.MemePicture.TabIndex = 0
        Me.MemePicture.TabStop = False
        '
        'MemeLabel
        '
        Me.MemeLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.MemeLabel.Font = New System.Drawing.Font("Garamond", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MemeLabel.Location = New System.Drawing.Point(0, 123)
        Me.MemeLabel.Name = "Label1"
        Me.MemeLabel.Size = New System.Drawing.Size(122, 75)
        Me.MemeLabel.TabIndex = 1
        Me.MemeLabel.Text = "Label1"
        Me.MemeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MemeDialogForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(122, 230)
        Me.Controls.Add(Me.MemeLabel)
        Me.Controls.Add(Me.MemePicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MemeDialogForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MemeDialogForm"
        Me.TopMost = True
        CType(Me.MemePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MemeTimer As System.Windows.Forms.Timer
    Friend WithEvents MemePicture As System.Windows.Forms.PictureBox
    Friend WithEvents MemeLabel As System.Windows.Forms.Label
End Class
