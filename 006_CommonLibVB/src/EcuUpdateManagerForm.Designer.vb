<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EcuUpdateManagerForm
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
        Me.Grid = New System.Windows.Forms.DataGridView
        Me.ExportButton = New System.Windows.Forms.Button
        Me.AddButton = New System.Windows.Forms.Button
        Me.NewButton = New System.Windows.Forms.Button
        Me.OpenButton = New System.Windows.Forms.Button
        Me.SaveButton = New System.Windows.Forms.Button
        Me.SaveAsButton = New System.Windows.Forms.Button
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Location = New System.Drawing.Point(26, 96)
        Me.Grid.MultiSelect = False
        Me.Grid.Name = "grid"
        Me.Grid.Size = New System.Drawing.Size(40, 97)
        Me.Grid.TabIndex = 1
        '
        'ExportButton
        '
        Me.ExportButton.Location = New System.Drawing.Point(98, 99)
        Me.ExportButton.Name = "button_export"
        Me.ExportButton.Size = New System.Drawing.Size(77, 33)
        Me.ExportButton.TabIndex = 5
        Me.ExportButton.Text = "Esporta"
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(26, 99)
        Me.AddButton.Name = "button_add"
        Me.AddButton.Size = New System.Drawing.Size(77, 33)
        Me.AddButton.TabIndex = 4
        Me.AddButton.Text = "Aggiungi"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'NewButton
        '
        Me.NewButton.Location = New System.Drawing.Point(26, 26)
        Me.NewButton.Name = "button_new"
        Me.NewButton.Size = New System.Drawing.Size(77, 33)
        Me.NewButton.TabIndex = 14
        Me.NewButton.Text = "Nuova"
        Me.NewButton.UseVisualStyleBackColor = True
        '
        'OpenButton
        '
        Me.OpenButton.Location = New System.Drawing.Point(98, 26)
        Me.OpenButton.Name = "button_open"
        Me.OpenButton.Size = New System.Drawing.Size(77, 33)
        Me.OpenButton.TabIndex = 2
        Me.OpenButton.Text = "Apri"
        Me.OpenButton.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(100, 26)
        Me.SaveButton.Name = "button_save"
        Me.SaveButton.Size = New System.Drawing.Size(77, 33)
        Me.SaveButton.TabIndex = 3
        Me.SaveButton.Text = "Salva"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'SaveAsButton
        '
        Me.SaveAsButton.Location = New System.Drawing.Point(44, 26)
        Me.SaveAsButton.Name = "button_saveas"
        Me.SaveAsButton.Size = New System.Drawing.Size(77, 33)
        Me.SaveAsButton.TabIndex = 27
        Me.SaveAsButton.Text = "Salva con nome"
        Me.SaveAsButton.UseVisualStyleBackColor = True
        '
        'OpenDialog
        '
        Me.OpenDialog.FileName = "OpenFileDialog1"
        '
        'EcuUpdateManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(101, 102)
        Me.Controls.Add(Me.SaveAsButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.OpenButton)
        Me.Controls.Add(Me.NewButton)
        Me.Controls.Add(Me.ExportButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.Grid)
        Me.Name = "EcuUpdateManagerForm"
        Me.Text = "Aggiornamento Software Dispositivo"
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents NewButton As System.Windows.Forms.Button
    Friend WithEvents OpenButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents SaveAsButton As System.Windows.Forms.Button
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
End Class
