<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZedGraphParams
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZedGraphParams))
        Me.GraphControl = New CommonLibVB.ZedGraphControlEx()
        Me.TipLabel = New System.Windows.Forms.Label()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.StartRecorderButton = New System.Windows.Forms.ToolStripButton()
        Me.OpenDocumentButton = New System.Windows.Forms.ToolStripButton()
        Me.AutoScaleButton = New System.Windows.Forms.ToolStripButton()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SetTimeAxisButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowLegendButton = New System.Windows.Forms.ToolStripButton()
        Me.RemoveAllButton = New System.Windows.Forms.ToolStripButton()
        Me.ThirdSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowAllButton = New System.Windows.Forms.ToolStripButton()
        Me.HideAllButton = New System.Windows.Forms.ToolStripButton()
        Me.FourthSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowSymbolsButton = New System.Windows.Forms.ToolStripButton()
        Me.IconImages = New System.Windows.Forms.ImageList(Me.components)
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'GraphControl
        '
        Me.GraphControl.AllowDrop = True
        Me.GraphControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphControl.Location = New System.Drawing.Point(0, 179)
        Me.GraphControl.Name = "zedGraphControlVarious"
        Me.GraphControl.ScrollGrace = 0R
        Me.GraphControl.ScrollMaxX = 0R
        Me.GraphControl.ScrollMaxY = 0R
        Me.GraphControl.ScrollMaxY2 = 0R
        Me.GraphControl.ScrollMinX = 0R
        Me.GraphControl.ScrollMinY = 0R
        Me.GraphControl.ScrollMinY2 = 0R
        Me.GraphControl.Size = New System.Drawing.Size(180, 181)
        Me.GraphControl.TabIndex = 0
        '
        'TipLabel
        '
        Me.TipLabel.AutoSize = True
        Me.TipLabel.BackColor = System.Drawing.Color.Yellow
        Me.TipLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.TipLabel.Location = New System.Drawing.Point(182, 183)
        Me.TipLabel.Name = "LabelTip"
        Me.TipLabel.Padding = New System.Windows.Forms.Padding(3)
        Me.TipLabel.Size = New System.Drawing.Size(77, 67)
        Me.TipLabel.TabIndex = 1
        Me.TipLabel.Text = "LabelTip"
        Me.TipLabel.Visible = False
        '
        'MainToolStrip
        '
        Me.MainToolStrip.AutoSize = False
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StartRecorderButton, Me.OpenDocumentButton, Me.AutoScaleButton, Me.FirstSeparator, Me.SetTimeAxisButton, Me.SecondSeparator, Me.ShowLegendButton, Me.ShowSymbolsButton, Me.ThirdSeparator, Me.ShowAllButton, Me.HideAllButton, Me.FourthSeparator, Me.RemoveAllButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStripMain"
        Me.MainToolStrip.Padding = New System.Windows.Forms.Padding(0)
        Me.MainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MainToolStrip.Size = New System.Drawing.Size(180, 179)
        Me.MainToolStrip.TabIndex = 2
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'StartRecorderButton
        '
        Me.StartRecorderButton.AutoSize = True
        Me.StartRecorderButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.StartRecorderButton.Image = CType(resources.GetObject("ToolStripButtonStartRecorder.Image"), System.Drawing.Image)
        Me.StartRecorderButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.StartRecorderButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StartRecorderButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.StartRecorderButton.Name = "ToolStripButtonStartRecorder"
        Me.StartRecorderButton.Size = New System.Drawing.Size(108, 108)
        Me.StartRecorderButton.Text = "&Start"
        '
        'OpenDocumentButton
        '
        Me.OpenDocumentButton.AutoSize = True
        Me.OpenDocumentButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenDocumentButton.Image = CType(resources.GetObject("ToolStripButtonOpenDocument.Image"), System.Drawing.Image)
        Me.OpenDocumentButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OpenDocumentButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenDocumentButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.OpenDocumentButton.Name = "ToolStripButtonOpenDocument"
        Me.OpenDocumentButton.Size = New System.Drawing.Size(108, 108)
        Me.OpenDocumentButton.Text = "&Search"
        Me.OpenDocumentButton.Visible = False
        '
        'AutoScaleButton
        '
        Me.AutoScaleButton.AutoSize = True
        Me.AutoScaleButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AutoScaleButton.Image = CType(resources.GetObject("ToolStripButtonAutoScale.Image"), System.Drawing.Image)
        Me.AutoScaleButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AutoScaleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AutoScaleButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AutoScaleButton.Name = "ToolStripButtonAutoScale"
        Me.AutoScaleButton.Size = New System.Drawing.Size(108, 108)
        Me.AutoScaleButton.Text = "&Search"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.FirstSeparator.Name = "ToolStripSeparator1"
        Me.FirstSeparator.Size = New System.Drawing.Size(6, 179)
        '
        'SetTimeAxisButton
        '
        Me.SetTimeAxisButton.AutoSize = True
        Me.SetTimeAxisButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SetTimeAxisButton.Image = CType(resources.GetObject("ToolStripButtonSetTimeAxis.Image"), System.Drawing.Image)
        Me.SetTimeAxisButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SetTimeAxisButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SetTimeAxisButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.SetTimeAxisButton.Name = "ToolStripButtonSetTimeAxis"
        Me.SetTimeAxisButton.Size = New System.Drawing.Size(108, 108)
        Me.SetTimeAxisButton.Text = "&Time"
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(6, 179)
        '
        'ShowLegendButton
        '
        Me.ShowLegendButton.AutoSize = True
        Me.ShowLegendButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowLegendButton.Image = CType(resources.GetObject("ToolStripButtonShowLegend.Image"), System.Drawing.Image)
        Me.ShowLegendButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ShowLegendButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowLegendButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ShowLegendButton.Name = "ToolStripButtonShowLegend"
        Me.ShowLegendButton.Size = New System.Drawing.Size(108, 108)
        Me.ShowLegendButton.Text = "&Legend"
        '
        'RemoveAllButton
        '
        Me.RemoveAllButton.AutoSize = True
        Me.RemoveAllButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RemoveAllButton.Image = CType(resources.GetObject("ToolStripButtonRemoveAllItems.Image"), System.Drawing.Image)
        Me.RemoveAllButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RemoveAllButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveAllButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.RemoveAllButton.Name = "ToolStripButtonRemoveAllItems"
        Me.RemoveAllButton.Size = New System.Drawing.Size(108, 108)
        Me.RemoveAllButton.Text = "&Clear"
        '
        'ThirdSeparator
        '
        Me.ThirdSeparator.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ThirdSeparator.Name = "ToolStripSeparator3"
        Me.ThirdSeparator.Size = New System.Drawing.Size(6, 179)
        '
        'ShowAllButton
        '
        Me.ShowAllButton.AutoSize = True
        Me.ShowAllButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowAllButton.Image = CType(resources.GetObject("ToolStripButtonShowAll.Image"), System.Drawing.Image)
        Me.ShowAllButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ShowAllButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowAllButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ShowAllButton.Name = "ToolStripButtonShowAll"
        Me.ShowAllButton.Size = New System.Drawing.Size(108, 108)
        Me.ShowAllButton.Text = "&Show"
        '
        'HideAllButton
        '
        Me.HideAllButton.AutoSize = True
        Me.HideAllButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HideAllButton.Image = CType(resources.GetObject("ToolStripButtonHideAll.Image"), System.Drawing.Image)
        Me.HideAllButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.HideAllButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HideAllButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.HideAllButton.Name = "ToolStripButtonHideAll"
        Me.HideAllButton.Size = New System.Drawing.Size(108, 108)
        Me.HideAllButton.Text = "&Hide"
        '
        'FourthSeparator
        '
        Me.FourthSeparator.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.FourthSeparator.Name = "ToolStripSeparator4"
        Me.FourthSeparator.Size = New System.Drawing.Size(6, 179)
        '
        'ShowSymbolsButton
        '
        Me.ShowSymbolsButton.AutoSize = True
        Me.ShowSymbolsButton.CheckOnClick = True
        Me.ShowSymbolsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowSymbolsButton.Image = CType(resources.GetObject("ToolStripButtonShowSymbols.Image"), System.Drawing.Image)
        Me.ShowSymbolsButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ShowSymbolsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowSymbolsButton.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ShowSymbolsButton.Name = "ToolStripButtonShowSymbols"
        Me.ShowSymbolsButton.Size = New System.Drawing.Size(108, 108)
        Me.ShowSymbolsButton.Text = "Symbols"
        '
        'IconImages
        '
        Me.IconImages.ImageStream = CType(resources.GetObject("ImageListMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImages.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImages.Images.SetKeyName(0, "Recorder_on.png")
        Me.IconImages.Images.SetKeyName(1, "Recorder_off.png")
        '
        'ZedGraphParams
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TipLabel)
        Me.Controls.Add(Me.GraphControl)
        Me.Controls.Add(Me.MainToolStrip)
        Me.DoubleBuffered = True
        Me.Name = "ZedGraphParams"
        Me.Size = New System.Drawing.Size(180, 184)
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GraphControl As CommonLibVB.ZedGraphControlEx
    Friend WithEvents TipLabel As System.Windows.Forms.Label
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents StartRecorderButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowLegendButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents IconImages As System.Windows.Forms.ImageList
    Friend WithEvents RemoveAllButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AutoScaleButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SetTimeAxisButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenDocumentButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ThirdSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowSymbolsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FourthSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowAllButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents HideAllButton As System.Windows.Forms.ToolStripButton

End Class
