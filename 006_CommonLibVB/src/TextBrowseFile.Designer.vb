<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextBrowseFile
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TextBrowseFile))
        Me.FileNameTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.InfoButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FileNameTextBox
        '
        Me.FileNameTextBox.AllowDrop = True
        Me.FileNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileNameTextBox.BackColor = System.Drawing.Color.Moccasin
        Me.FileNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FileNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FileNameTextBox.ForeColor = System.Drawing.Color.DimGray
        Me.FileNameTextBox.Location = New System.Drawing.Point(0, 0)
        Me.FileNameTextBox.Margin = New System.Windows.Forms.Padding(0)
        Me.FileNameTextBox.Name = "txt_filename"
        Me.FileNameTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.FileNameTextBox.Size = New System.Drawing.Size(66, 67)
        Me.FileNameTextBox.TabIndex = 68
        Me.FileNameTextBox.Text = "Select an input file"
        '
        'BrowseButton
        '
        Me.BrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseButton.BackColor = System.Drawing.Color.White
        Me.BrowseButton.BackgroundImage = CType(resources.GetObject("btn_browse.BackgroundImage"), System.Drawing.Image)
        Me.BrowseButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BrowseButton.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(69, Byte), Integer))
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BrowseButton.ImageKey = "opt_16.png"
        Me.BrowseButton.Location = New System.Drawing.Point(70, 0)
        Me.BrowseButton.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.BrowseButton.Name = "btn_browse"
        Me.BrowseButton.Size = New System.Drawing.Size(67, 67)
        Me.BrowseButton.TabIndex = 71
        Me.BrowseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BrowseButton.UseVisualStyleBackColor = False
        '
        'InfoButton
        '
        Me.InfoButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InfoButton.BackColor = System.Drawing.Color.White
        Me.InfoButton.BackgroundImage = CType(resources.GetObject("btn_info.BackgroundImage"), System.Drawing.Image)
        Me.InfoButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.InfoButton.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(69, Byte), Integer))
        Me.InfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.InfoButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoButton.ImageKey = "opt_16.png"
        Me.InfoButton.Location = New System.Drawing.Point(72, 0)
        Me.InfoButton.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.InfoButton.Name = "btn_info"
        Me.InfoButton.Size = New System.Drawing.Size(67, 67)
        Me.InfoButton.TabIndex = 73
        Me.InfoButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.InfoButton.UseVisualStyleBackColor = False
        '
        'TextBrowseFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.InfoButton)
        Me.Controls.Add(Me.FileNameTextBox)
        Me.Controls.Add(Me.BrowseButton)
        Me.Name = "TextBrowseFile"
        Me.Size = New System.Drawing.Size(74, 67)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents InfoButton As System.Windows.Forms.Button

End Class
