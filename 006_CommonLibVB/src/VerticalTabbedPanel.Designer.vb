<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VerticalTabbedPanel
    Inherits TabbedPanel

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VerticalTabbedPanel))
        Me.ButtonsImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.BaseButtonsPanel = New System.Windows.Forms.Panel()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.ButtonDown = New System.Windows.Forms.Button()
        Me.ButtonUp = New System.Windows.Forms.Button()
        Me.MainPanel.SuspendLayout()
        Me.BaseButtonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonsImageList
        '
        Me.ButtonsImageList.ImageStream = CType(resources.GetObject("buttonsImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ButtonsImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ButtonsImageList.Images.SetKeyName(0, "scroll_right.png")
        Me.ButtonsImageList.Images.SetKeyName(1, "scroll_up.png")
        Me.ButtonsImageList.Images.SetKeyName(2, "scroll_left.png")
        Me.ButtonsImageList.Images.SetKeyName(3, "scroll_down.png")
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.Color.Silver
        Me.MainPanel.Controls.Add(Me.BaseButtonsPanel)
        Me.MainPanel.Controls.Add(Me.ButtonDown)
        Me.MainPanel.Controls.Add(Me.ButtonUp)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(59, 60)
        Me.MainPanel.TabIndex = 0
        '
        'BaseButtonsPanel
        '
        Me.BaseButtonsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BaseButtonsPanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.BaseButtonsPanel.Controls.Add(Me.ButtonsPanel)
        Me.BaseButtonsPanel.Location = New System.Drawing.Point(0, 10)
        Me.BaseButtonsPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.BaseButtonsPanel.Name = "BaseButtonsPanel"
        Me.BaseButtonsPanel.Size = New System.Drawing.Size(61, 62)
        Me.BaseButtonsPanel.TabIndex = 0
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.BackColor = System.Drawing.Color.Transparent
        Me.ButtonsPanel.Location = New System.Drawing.Point(38, 63)
        Me.ButtonsPanel.Name = "ButtonsPanel"
        Me.ButtonsPanel.Size = New System.Drawing.Size(55, 56)
        Me.ButtonsPanel.TabIndex = 0
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonDown.BackColor = System.Drawing.Color.Silver
        Me.ButtonDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDown.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.ButtonDown.FlatAppearance.BorderSize = 0
        Me.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonDown.ImageKey = "scroll_down.png"
        Me.ButtonDown.ImageList = Me.ButtonsImageList
        Me.ButtonDown.Location = New System.Drawing.Point(0, 65)
        Me.ButtonDown.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Padding = New System.Windows.Forms.Padding(0, 0, 3, 1)
        Me.ButtonDown.Size = New System.Drawing.Size(59, 10)
        Me.ButtonDown.TabIndex = 2
        Me.ButtonDown.TabStop = False
        Me.ButtonDown.UseVisualStyleBackColor = False
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonUp.BackColor = System.Drawing.Color.Silver
        Me.ButtonUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonUp.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.ButtonUp.FlatAppearance.BorderSize = 0
        Me.ButtonUp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonUp.ImageKey = "scroll_up.png"
        Me.ButtonUp.ImageList = Me.ButtonsImageList
        Me.ButtonUp.Location = New System.Drawing.Point(0, 0)
        Me.ButtonUp.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.ButtonUp.Size = New System.Drawing.Size(59, 10)
        Me.ButtonUp.TabIndex = 0
        Me.ButtonUp.TabStop = False
        Me.ButtonUp.UseVisualStyleBackColor = False
        '
        'VerticalTabbedPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.MainPanel)
        Me.Name = "VerticalTabbedPanel"
        Me.Size = New System.Drawing.Size(59, 60)
        Me.MainPanel.ResumeLayout(False)
        Me.BaseButtonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents BaseButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonsImageList As System.Windows.Forms.ImageList
#Region "Scroll buttons"
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
#End Region

End Class
