<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaxTabbedPanelVert
    Inherits MaxTabbedPanelBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub

    Private components As System.ComponentModel.IContainer

    'Codice generato con il designer dei componenti
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaxTabbedPanelVert))
        Me.BarPanel = New System.Windows.Forms.Panel()
        Me.subPanel = New System.Windows.Forms.Panel()
        Me.bPanel = New System.Windows.Forms.Panel()
        Me.ButtonDown = New System.Windows.Forms.Button()
        Me.btnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonUp = New System.Windows.Forms.Button()
        Me.ExtPanel.SuspendLayout()
        Me.PanelSplitter.Panel1.SuspendLayout()
        Me.PanelSplitter.Panel2.SuspendLayout()
        Me.PanelSplitter.SuspendLayout()
        Me.BarPanel.SuspendLayout()
        Me.subPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExtPanel
        '
        Me.ExtPanel.Location = New System.Drawing.Point(233, 0)
        Me.ExtPanel.Size = New System.Drawing.Size(234, 235)
        '
        'PanelSplitter
        '
        Me.PanelSplitter.Size = New System.Drawing.Size(234, 236)
        '
        'PanelFixed
        '
        Me.PanelFixed.Size = New System.Drawing.Size(234, 111)
        '
        'PanelContent
        '
        Me.PanelContent.Size = New System.Drawing.Size(234, 237)
        '
        'BarPanel
        '
        Me.BarPanel.BackColor = System.Drawing.Color.Silver
        Me.BarPanel.Controls.Add(Me.subPanel)
        Me.BarPanel.Controls.Add(Me.ButtonDown)
        Me.BarPanel.Controls.Add(Me.ButtonUp)
        Me.BarPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.BarPanel.Location = New System.Drawing.Point(0, 0)
        Me.BarPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.BarPanel.Name = "bPanel"
        Me.BarPanel.Size = New System.Drawing.Size(233, 235)
        Me.BarPanel.TabIndex = 0
        '
        'subPanel
        '
        Me.subPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.subPanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.subPanel.Controls.Add(Me.bPanel)
        Me.subPanel.Location = New System.Drawing.Point(0, 10)
        Me.subPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.subPanel.Name = "subPanel"
        Me.subPanel.Size = New System.Drawing.Size(238, 239)
        Me.subPanel.TabIndex = 1
        '
        'bPanel
        '
        Me.bPanel.BackColor = System.Drawing.Color.Transparent
        Me.bPanel.Location = New System.Drawing.Point(38, 63)
        Me.bPanel.Name = "ButtonPanel"
        Me.bPanel.Size = New System.Drawing.Size(55, 56)
        Me.bPanel.TabIndex = 0
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonDown.BackColor = System.Drawing.Color.Silver
        Me.ButtonDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDown.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.ButtonDown.FlatAppearance.BorderSize = 0
        Me.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonDown.ImageKey = "DOWN"
        Me.ButtonDown.ImageList = Me.btnImages
        Me.ButtonDown.Location = New System.Drawing.Point(0, 236)
        Me.ButtonDown.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Padding = New System.Windows.Forms.Padding(0, 0, 3, 1)
        Me.ButtonDown.Size = New System.Drawing.Size(233, 10)
        Me.ButtonDown.TabIndex = 2
        Me.ButtonDown.TabStop = False
        Me.ButtonDown.UseVisualStyleBackColor = False
        '
        'btnImages
        '
        Me.btnImages.ImageStream = CType(resources.GetObject("btnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.btnImages.TransparentColor = System.Drawing.Color.Transparent
        Me.btnImages.Images.SetKeyName(0, "DOWN_OVER")
        Me.btnImages.Images.SetKeyName(1, "UP")
        Me.btnImages.Images.SetKeyName(2, "UP_OVER")
        Me.btnImages.Images.SetKeyName(3, "DOWN")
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
        Me.ButtonUp.ImageKey = "UP"
        Me.ButtonUp.ImageList = Me.btnImages
        Me.ButtonUp.Location = New System.Drawing.Point(0, 0)
        Me.ButtonUp.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.ButtonUp.Size = New System.Drawing.Size(233, 10)
        Me.ButtonUp.TabIndex = 0
        Me.ButtonUp.TabStop = False
        Me.ButtonUp.UseVisualStyleBackColor = False
        '
        'MaxTabbedPanelVert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BarPanel)
        Me.Name = "MaxTabbedPanelVert"
        Me.Size = New System.Drawing.Size(240, 235)
        Me.Controls.SetChildIndex(Me.BarPanel, 0)
        Me.Controls.SetChildIndex(Me.ExtPanel, 0)
        Me.ExtPanel.ResumeLayout(False)
        Me.PanelSplitter.Panel1.ResumeLayout(False)
        Me.PanelSplitter.Panel2.ResumeLayout(False)
        Me.PanelSplitter.ResumeLayout(False)
        Me.BarPanel.ResumeLayout(False)
        Me.subPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BarPanel As System.Windows.Forms.Panel
    Friend WithEvents bPanel As System.Windows.Forms.Panel
    Friend WithEvents btnImages As System.Windows.Forms.ImageList
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents subPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonDown As System.Windows.Forms.Button

End Class
