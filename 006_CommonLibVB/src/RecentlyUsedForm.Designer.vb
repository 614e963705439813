<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class RecentlyUsedForm
  Inherits System.Windows.Forms.Form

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

  Private components As System.ComponentModel.IContainer

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.ComboNames = New System.Windows.Forms.ComboBox()
    Me.ButtonBrowse = New System.Windows.Forms.Button()
    Me.ButtonOk = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'ComboNames
    '
    Me.ComboNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ComboNames.Font = New System.Drawing.Font(StringLookup.bbx(32852), NumericLookup.bcd(7), System.Drawing.FontStyle.Regular, CType(NumericLookup.bcb(8), System.Drawing.GraphicsUnit), CType(0, Byte))
    Me.ComboNames.FormattingEnabled = True
    Me.ComboNames.Location = New System.Drawing.Point(NumericLookup.bcb(26), NumericLookup.bcb(26))
    Me.ComboNames.Name = StringLookup.bbx(36487)
    Me.ComboNames.Size = New System.Drawing.Size(NumericLookup.bcb(124), NumericLookup.bcb(125))
    Me.ComboNames.TabIndex = 0
    '
    'ButtonBrowse
    '
    Me.ButtonBrowse.Anchor = CType(NumericLookup.bcb(27), System.Windows.Forms.AnchorStyles)
    Me.ButtonBrowse.Font = New System.Drawing.Font(StringLookup.bbx(32852), NumericLookup.bcd(7), System.Drawing.FontStyle.Regular, CType(NumericLookup.bcb(8), System.Drawing.GraphicsUnit), CType(0, Byte))
    Me.ButtonBrowse.Location = New System.Drawing.Point(NumericLookup.bcb(126), NumericLookup.bcb(18))
    Me.ButtonBrowse.Name = StringLookup.bbx(36540)
    Me.ButtonBrowse.Size = New System.Drawing.Size(NumericLookup.bcb(39), NumericLookup.bcb(108))
    Me.ButtonBrowse.TabIndex = 1
    Me.ButtonBrowse.Text = StringLookup.bbx(36527)
    Me.ButtonBrowse.UseVisualStyleBackColor = True
    '
    'ButtonOk
    '
    Me.ButtonOk.Anchor = CType(NumericLookup.bcb(27), System.Windows.Forms.AnchorStyles)
    Me.ButtonOk.Font = New System.Drawing.Font(StringLookup.bbx(32852), NumericLookup.bcd(7), System.Drawing.FontStyle.Regular, CType(NumericLookup.bcb(8), System.Drawing.GraphicsUnit), CType(0, Byte))
    Me.ButtonOk.Location = New System.Drawing.Point(NumericLookup.bcb(103), NumericLookup.bcb(18))
    Me.ButtonOk.Name = StringLookup.bbx(36245)
    Me.ButtonOk.Size = New System.Drawing.Size(NumericLookup.bcb(39), NumericLookup.bcb(108))
    Me.ButtonOk.TabIndex = 2
    Me.ButtonOk.Text = StringLookup.bbx(36516)
    Me.ButtonOk.UseVisualStyleBackColor = True
    '
    'RecentlyUsedForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(NumericLookup.bcd(1), NumericLookup.bcd(2))
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(NumericLookup.bcb(127), NumericLookup.bcb(128))
    Me.Controls.Add(Me.ButtonOk)
    Me.Controls.Add(Me.ButtonBrowse)
    Me.Controls.Add(Me.ComboNames)
    Me.FormBorderStyle = CType(NumericLookup.bcb(14), System.Windows.Forms.FormBorderStyle)
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.MaximumSize = New System.Drawing.Size(NumericLookup.bcb(129), NumericLookup.bcb(79))
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(NumericLookup.bcb(130), NumericLookup.bcb(79))
    Me.Name = StringLookup.bbx(36440)
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = CType(NumericLookup.bcb(4), System.Windows.Forms.FormStartPosition)
    Me.Text = StringLookup.bbx(36440)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents ComboNames As System.Windows.Forms.ComboBox
  Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
  Friend WithEvents ButtonOk As System.Windows.Forms.Button

End Class
