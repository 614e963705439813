<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HorizontalTabbedPanel
    Inherits TabbedPanel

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HorizontalTabbedPanel))
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.SubPanel = New System.Windows.Forms.Panel()
        Me.LabelNoButton = New System.Windows.Forms.Label()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.ButtonLeft = New System.Windows.Forms.Button()
        Me.ButtonImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonRight = New System.Windows.Forms.Button()
        Me.MainPanel.SuspendLayout
        Me.SubPanel.SuspendLayout
        Me.SuspendLayout
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.Color.Silver
        Me.MainPanel.Controls.Add(Me.SubPanel)
        Me.MainPanel.Controls.Add(Me.ButtonLeft)
        Me.MainPanel.Controls.Add(Me.ButtonRight)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(47, 48)
        Me.MainPanel.TabIndex = 0
        '
        'SubPanel
        '
        Me.SubPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom),System.Windows.Forms.AnchorStyles)
        Me.SubPanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.SubPanel.Controls.Add(Me.LabelNoButton)
        Me.SubPanel.Controls.Add(Me.ButtonsPanel)
        Me.SubPanel.Location = New System.Drawing.Point(10, 0)
        Me.SubPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.SubPanel.Name = "SubPanel"
        Me.SubPanel.Size = New System.Drawing.Size(50, 51)
        Me.SubPanel.TabIndex = 1
        '
        'LabelNoButton
        '
        Me.LabelNoButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom),System.Windows.Forms.AnchorStyles)
        Me.LabelNoButton.BackColor = System.Drawing.Color.Transparent
        Me.LabelNoButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 13!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelNoButton.ForeColor = System.Drawing.Color.Gray
        Me.LabelNoButton.Location = New System.Drawing.Point(0, 0)
        Me.LabelNoButton.Name = "LabelNoButton"
        Me.LabelNoButton.Size = New System.Drawing.Size(50, 51)
        Me.LabelNoButton.TabIndex = 1
        Me.LabelNoButton.Text = "LabelNoButton"
        Me.LabelNoButton.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.BackColor = System.Drawing.Color.Transparent
        Me.ButtonsPanel.Location = New System.Drawing.Point(53, 54)
        Me.ButtonsPanel.Name = "ButtonsPanel"
        Me.ButtonsPanel.Size = New System.Drawing.Size(55, 56)
        Me.ButtonsPanel.TabIndex = 0
        '
        'ButtonLeft
        '
        Me.ButtonLeft.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ButtonLeft.BackColor = System.Drawing.Color.Silver
        Me.ButtonLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonLeft.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.ButtonLeft.FlatAppearance.BorderSize = 0
        Me.ButtonLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonLeft.ImageKey = "arrow right.png"
        Me.ButtonLeft.ImageList = Me.ButtonImages
        Me.ButtonLeft.Location = New System.Drawing.Point(0, 0)
        Me.ButtonLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonLeft.Name = "ButtonLeft"
        Me.ButtonLeft.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ButtonLeft.Size = New System.Drawing.Size(10, 48)
        Me.ButtonLeft.TabIndex = 2
        Me.ButtonLeft.TabStop = False
        Me.ButtonLeft.UseVisualStyleBackColor = False
        '
        'ButtonImages
        '
        Me.ButtonImages.ImageStream = CType(resources.GetObject("btnImages.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ButtonImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ButtonImages.Images.SetKeyName(0, "arrow left.png")
        Me.ButtonImages.Images.SetKeyName(1, "arrow right pressed.png")
        Me.ButtonImages.Images.SetKeyName(2, "arrow right.png")
        Me.ButtonImages.Images.SetKeyName(3, "Delete.bmp")
        '
        'ButtonRight
        '
        Me.ButtonRight.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ButtonRight.BackColor = System.Drawing.Color.Silver
        Me.ButtonRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonRight.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.ButtonRight.FlatAppearance.BorderSize = 0
        Me.ButtonRight.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.ButtonRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonRight.ImageKey = "arrow left.png"
        Me.ButtonRight.ImageList = Me.ButtonImages
        Me.ButtonRight.Location = New System.Drawing.Point(57, 0)
        Me.ButtonRight.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonRight.Name = "ButtonRight"
        Me.ButtonRight.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.ButtonRight.Size = New System.Drawing.Size(10, 48)
        Me.ButtonRight.TabIndex = 1
        Me.ButtonRight.TabStop = False
        Me.ButtonRight.UseVisualStyleBackColor = False
        '
        'HorizontalTabbedPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainPanel)
        Me.Name = "HorizontalTabbedPanel"
        Me.Size = New System.Drawing.Size(47, 58)
        Me.Controls.SetChildIndex(Me.MainPanel, 0)
        Me.MainPanel.ResumeLayout(False)
        Me.SubPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

End Sub
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonImages As System.Windows.Forms.ImageList
    Friend WithEvents ButtonRight As System.Windows.Forms.Button
    Friend WithEvents SubPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonLeft As System.Windows.Forms.Button
    Friend WithEvents LabelNoButton As System.Windows.Forms.Label

End Class
