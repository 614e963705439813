Partial Public Class MaxTabbedPanelBase
    Inherits System.Windows.Forms.UserControl

    Public WithEvents ExtPanel As System.Windows.Forms.Panel
    Public WithEvents PanelSplitter As System.Windows.Forms.SplitContainer
    Public WithEvents PanelFixed As System.Windows.Forms.Panel
    Public WithEvents PanelContent As System.Windows.Forms.Panel
    Friend WithEvents TitlePanel As System.Windows.Forms.Panel
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents TitleImage As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        ExtPanel = New System.Windows.Forms.Panel()
        PanelSplitter = New System.Windows.Forms.SplitContainer()
        PanelFixed = New System.Windows.Forms.Panel()
        PanelContent = New System.Windows.Forms.Panel()
        TitlePanel = New System.Windows.Forms.Panel()
        TitleLabel = New System.Windows.Forms.Label()
        TitleImage = New System.Windows.Forms.PictureBox()
        ExtPanel.SuspendLayout()
        PanelSplitter.Panel1.SuspendLayout()
        PanelSplitter.Panel2.SuspendLayout()
        PanelSplitter.SuspendLayout()
        TitlePanel.SuspendLayout()
        CType(TitleImage, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'ExtPanel
        '
        ExtPanel.Controls.Add(PanelSplitter)
        ExtPanel.Controls.Add(TitlePanel)
        ExtPanel.Dock = CType(Constants.bcb(6), System.Windows.Forms.DockStyle)
        ExtPanel.Location = New System.Drawing.Point(Constants.bcb(1), Constants.bcb(1))
        ExtPanel.Name = StringResolver.LookupString(39220)
        ExtPanel.Size = New System.Drawing.Size(Constants.bcb(40), Constants.bcb(41))
        ExtPanel.TabIndex = Constants.bcb(22)
        '
        'PanelSplitter
        '
        PanelSplitter.Dock = CType(Constants.bcb(6), System.Windows.Forms.DockStyle)
        PanelSplitter.FixedPanel = CType(Constants.bcb(0), System.Windows.Forms.FixedPanel)
        PanelSplitter.IsSplitterFixed = Constants.bcb(0) <> 0
        PanelSplitter.Location = New System.Drawing.Point(Constants.bcb(1), Constants.bcb(10))
        PanelSplitter.Name = StringResolver.LookupString(39203)
        PanelSplitter.Orientation = CType(Constants.bcb(1), System.Windows.Forms.Orientation)
        '
        'PanelSplitter.Panel1
        '
        PanelSplitter.Panel1.Controls.Add(PanelFixed)
        PanelSplitter.Panel1.RightToLeft = CType(Constants.bcb(1), System.Windows.Forms.RightToLeft)
        '
        'PanelSplitter.Panel2
        '
        PanelSplitter.Panel2.Controls.Add(PanelContent)
        PanelSplitter.Panel2.RightToLeft = CType(Constants.bcb(1), System.Windows.Forms.RightToLeft)
        PanelSplitter.Size = New System.Drawing.Size(Constants.bcb(40), Constants.bcb(228))
        PanelSplitter.SplitterDistance = Constants.bcb(111)
        PanelSplitter.SplitterWidth = Constants.bcb(7)
        PanelSplitter.TabIndex = Constants.bcb(146)
        '
        'PanelFixed
        '
        PanelFixed.Dock = CType(Constants.bcb(6), System.Windows.Forms.DockStyle)
        PanelFixed.Location = New System.Drawing.Point(Constants.bcb(1), Constants.bcb(1))
        PanelFixed.Margin = New System.Windows.Forms.Padding(Constants.bcb(1))
        PanelFixed.Name = StringResolver.LookupString(39645)
        PanelFixed.Size = New System.Drawing.Size(Constants.bcb(40), Constants.bcb(111))
        PanelFixed.TabIndex = Constants.bcb(229)
        '
        'PanelContent
        '
        PanelContent.Dock = CType(Constants.bcb(6), System.Windows.Forms.DockStyle)
        PanelContent.Location = New System.Drawing.Point(Constants.bcb(1), Constants.bcb(1))
        PanelContent.Margin = New System.Windows.Forms.Padding(Constants.bcb(1))
        PanelContent.Name = StringResolver.LookupString(39626)
        PanelContent.Size = New System.Drawing.Size(Constants.bcb(40), Constants.bcb(132))
        PanelContent.TabIndex = Constants.bcb(39)
        '
        'TitlePanel
        '
        TitlePanel.BackColor = System.Drawing.Color.Transparent
        TitlePanel.Controls.Add(TitleLabel)
        TitlePanel.Controls.Add(TitleImage)
        TitlePanel.Dock = CType(Constants.bcb(0), System.Windows.Forms.DockStyle)
        TitlePanel.Location = New System.Drawing.Point(Constants.bcb(1), Constants.bcb(1))
        TitlePanel.Margin = New System.Windows.Forms.Padding(Constants.bcb(1))
        TitlePanel.Name = StringResolver.LookupString(39621)
        TitlePanel.Size = New System.Drawing.Size(Constants.bcb(40), Constants.bcb(10))
        TitlePanel.TabIndex = Constants.bcb(29)
        '
        'TitleLabel
        '
        TitleLabel.AutoSize = Constants.bcb(0) <> 0
        TitleLabel.BackColor = System.Drawing.Color.Transparent
        TitleLabel.Font = New System.Drawing.Font(StringResolver.LookupString(32852), Constants.bcd(0), CType(Constants.bcb(0), System.Drawing.FontStyle), CType(Constants.bcb(8), System.Drawing.GraphicsUnit), CType(Constants.bcb(1), Byte))
        TitleLabel.ForeColor = System.Drawing.Color.Black
        TitleLabel.Location = New System.Drawing.Point(Constants.bcb(17), Constants.bcb(4))
        TitleLabel.Name = StringResolver.LookupString(39666)
        TitleLabel.Size = New System.Drawing.Size(Constants.bcb(156), Constants.bcb(29))
        TitleLabel.TabIndex = Constants.bcb(52)
        TitleLabel.Text = StringResolver.LookupString(39666)
        '
        'TitleImage
        '
        TitleImage.BackColor = System.Drawing.Color.Transparent
        TitleImage.Location = New System.Drawing.Point(Constants.bcb(10), Constants.bcb(7))
        TitleImage.Name = StringResolver.LookupString(39657)
        TitleImage.Size = New System.Drawing.Size(Constants.bcb(22), Constants.bcb(22))
        TitleImage.TabIndex = Constants.bcb(64)
        TitleImage.TabStop = Constants.bcb(1) <> 0
        '
        'MaxTabbedPanelBase
        '
        Controls.Add(ExtPanel)
        Name = StringResolver.LookupString(39648)
        Size = New System.Drawing.Size(Constants.bcb(40), Constants.bcb(41))
        ExtPanel.ResumeLayout(Constants.bcb(1) <> 0)
        PanelSplitter.Panel1.ResumeLayout(Constants.bcb(1) <> 0)
        PanelSplitter.Panel2.ResumeLayout(Constants.bcb(1) <> 0)
        PanelSplitter.ResumeLayout(Constants.bcb(1) <> 0)
        TitlePanel.ResumeLayout(Constants.bcb(1) <> 0)
        TitlePanel.PerformLayout()
        CType(TitleImage, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(Constants.bcb(1) <> 0)
    End Sub

End Class
