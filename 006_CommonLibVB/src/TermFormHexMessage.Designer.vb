<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TermFormHexMessage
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

   Friend WithEvents TextBoxHexMessage As System.Windows.Forms.TextBox
   Friend WithEvents ButtonOk As System.Windows.Forms.Button
   Friend WithEvents ButtonCancel As System.Windows.Forms.Button

   'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
   'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
   'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.TextBoxHexMessage = New System.Windows.Forms.TextBox()
      Me.ButtonOk = New System.Windows.Forms.Button()
      Me.ButtonCancel = New System.Windows.Forms.Button()
      Me.SuspendLayout()
      '
      'TextBoxHexMessage
      '
      Me.TextBoxHexMessage.Anchor = System.Windows.Forms.AnchorStyles.Top
      Me.TextBoxHexMessage.Font = New System.Drawing.Font("Courier New", 12.0!)
      Me.TextBoxHexMessage.Location = New System.Drawing.Point(26, 26)
      Me.TextBoxHexMessage.Multiline = True
      Me.TextBoxHexMessage.Name = "TextBoxHexMessage"
      Me.TextBoxHexMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
      Me.TextBoxHexMessage.Size = New System.Drawing.Size(145, 146)
      Me.TextBoxHexMessage.TabIndex = 0
      Me.TextBoxHexMessage.Text = "FF FF FE FE FD FD"
      '
      'ButtonOk
      '
      Me.ButtonOk.Anchor = System.Windows.Forms.AnchorStyles.Left
      Me.ButtonOk.Location = New System.Drawing.Point(190, 26)
      Me.ButtonOk.Name = "ButtonOk"
      Me.ButtonOk.Size = New System.Drawing.Size(158, 60)
      Me.ButtonOk.TabIndex = 1
      Me.ButtonOk.Text = "OK"
      Me.ButtonOk.UseVisualStyleBackColor = True
      '
      'ButtonCancel
      '
      Me.ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Left
      Me.ButtonCancel.Location = New System.Drawing.Point(190, 112)
      Me.ButtonCancel.Name = "ButtonCancel"
      Me.ButtonCancel.Size = New System.Drawing.Size(158, 60)
      Me.ButtonCancel.TabIndex = 2
      Me.ButtonCancel.Text = "Cancel"
      Me.ButtonCancel.UseVisualStyleBackColor = True
      '
      'TermFormHexMessage
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(374, 197)
      Me.Controls.Add(Me.ButtonCancel)
      Me.Controls.Add(Me.ButtonOk)
      Me.Controls.Add(Me.TextBoxHexMessage)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.KeyPreview = True
      Me.Name = "TermFormHexMessage"
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "Set fake message"
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub

End Class
