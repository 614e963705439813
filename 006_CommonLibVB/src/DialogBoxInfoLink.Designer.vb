<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogBoxInfoLink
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogBoxInfoLink))
        Me.OkButton = New System.Windows.Forms.Button
        Me.PictInfo = New System.Windows.Forms.PictureBox
        Me.LabelLink = New System.Windows.Forms.LinkLabel
        CType(Me.PictInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OkButton.Location = New System.Drawing.Point(163, 159)
        Me.OkButton.Margin = New System.Windows.Forms.Padding(1)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(96, 85)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        '
        'PictInfo
        '
        Me.PictInfo.BackgroundImage = CType(resources.GetObject("PictInfo.BackgroundImage"), System.Drawing.Image)
        Me.PictInfo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictInfo.Location = New System.Drawing.Point(4, 4)
        Me.PictInfo.Margin = New System.Windows.Forms.Padding(1)
        Me.PictInfo.Name = "PictInfo"
        Me.PictInfo.Size = New System.Drawing.Size(63, 306)
        Me.PictInfo.TabIndex = 7
        Me.PictInfo.TabStop = True
        '
        'LabelLink
        '
        Me.LabelLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelLink.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabelLink.Location = New System.Drawing.Point(17, 4)
        Me.LabelLink.Margin = New System.Windows.Forms.Padding(8, 1, 1, 8)
        Me.LabelLink.Name = "LabelLink"
        Me.LabelLink.Size = New System.Drawing.Size(307, 306)
        Me.LabelLink.TabIndex = 8
        Me.LabelLink.TabStop = False
        Me.LabelLink.Text = "Label1"
        Me.LabelLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DialogBoxInfoLink
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(126, 298)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.LabelLink)
        Me.Controls.Add(Me.PictInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Name = "DialogBoxInfoLink"
        Me.ShowInTaskbar = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DialogBoxInfoLink"
        CType(Me.PictInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(True)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents PictInfo As System.Windows.Forms.PictureBox
    Friend WithEvents LabelLink As System.Windows.Forms.LinkLabel

End Class
