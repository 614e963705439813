<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogBoxMemory
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonLayout = New System.Windows.Forms.TableLayoutPanel
        Me.YesToAllButton = New System.Windows.Forms.Button
        Me.YesButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.NoButton = New System.Windows.Forms.Button
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.ButtonLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonLayout
        '
        Me.ButtonLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayout.ColumnCount = 4
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 102.0!))
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 102.0!))
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 102.0!))
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 102.0!))
        Me.ButtonLayout.Controls.Add(Me.YesToAllButton, 1, 1)
        Me.ButtonLayout.Controls.Add(Me.YesButton, 0, 1)
        Me.ButtonLayout.Controls.Add(Me.CancelButton, 8, 1)
        Me.ButtonLayout.Controls.Add(Me.NoButton, 7, 1)
        Me.ButtonLayout.Location = New System.Drawing.Point(98, 203)
        Me.ButtonLayout.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonLayout.Name = "TableLayoutPanel1"
        Me.ButtonLayout.RowCount = 0
        Me.ButtonLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.ButtonLayout.Size = New System.Drawing.Size(308, 171)
        Me.ButtonLayout.TabIndex = 1
        '
        'YesToAllButton
        '
        Me.YesToAllButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YesToAllButton.Location = New System.Drawing.Point(51, 8)
        Me.YesToAllButton.Name = "YesToAll_Button"
        Me.YesToAllButton.Size = New System.Drawing.Size(96, 85)
        Me.YesToAllButton.TabIndex = 8
        Me.YesToAllButton.Text = "YesToAll"
        '
        'YesButton
        '
        Me.YesButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YesButton.Location = New System.Drawing.Point(8, 8)
        Me.YesButton.Name = "Yes_Button"
        Me.YesButton.Size = New System.Drawing.Size(96, 85)
        Me.YesButton.TabIndex = 1
        Me.YesButton.Text = "Yes"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.No
        Me.CancelButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CancelButton.Location = New System.Drawing.Point(309, 8)
        Me.CancelButton.Name = "Cancel_Button"
        Me.CancelButton.Size = New System.Drawing.Size(212, 85)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.Text = "Cancel"
        '
        'NoButton
        '
        Me.NoButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoButton.Location = New System.Drawing.Point(271, 8)
        Me.NoButton.Name = "No_Button"
        Me.NoButton.Size = New System.Drawing.Size(96, 85)
        Me.NoButton.TabIndex = 7
        Me.NoButton.Text = "No"
        '
        'MessageLabel
        '
        Me.MessageLabel.AutoSize = False
        Me.MessageLabel.Location = New System.Drawing.Point(1, 1)
        Me.MessageLabel.Name = "lbl_msg"
        Me.MessageLabel.Size = New System.Drawing.Size(87, 49)
        Me.MessageLabel.TabIndex = 0
        Me.MessageLabel.Text = "lbl_msg"
        '
        'DialogBoxMemory
        '
        Me.AcceptButton = Me.YesButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(407, 375)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.ButtonLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Name = "DialogBoxMemory"
        Me.ShowInTaskbar = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DialogBoxMemory"
        Me.ButtonLayout.ResumeLayout(True)
        Me.ResumeLayout(True)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents YesButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents NoButton As System.Windows.Forms.Button
    Friend WithEvents YesToAllButton As System.Windows.Forms.Button
    Friend WithEvents MessageLabel As System.Windows.Forms.Label

End Class
