Imports System.windows.Forms
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaxTabbedPanelHoriz
    Inherits MaxTabbedPanelBase

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaxTabbedPanelHoriz))
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.SubPanel = New System.Windows.Forms.Panel
        Me.LabelNoButton = New System.Windows.Forms.Label
        Me.BPanel = New System.Windows.Forms.Panel
        Me.ButtonLeft = New System.Windows.Forms.Button
        Me.ButtonImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonRight = New System.Windows.Forms.Button
        Me.ExtPanel.SuspendLayout()
        Me.PanelSplitter.Panel1.SuspendLayout()
        Me.PanelSplitter.Panel2.SuspendLayout()
        Me.PanelSplitter.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SubPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExtPanel
        '
        Me.ExtPanel.Location = New System.Drawing.Point(0, 48)
        Me.ExtPanel.Size = New System.Drawing.Size(47, 230)
        '
        'PanelSplitter
        '
        Me.PanelSplitter.Size = New System.Drawing.Size(47, 231)
        '
        'PanelFixed
        '
        Me.PanelFixed.Size = New System.Drawing.Size(47, 111)
        '
        'PanelContent
        '
        Me.PanelContent.Size = New System.Drawing.Size(47, 232)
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
        Me.MainPanel.Name = "PanelCabinet"
        Me.MainPanel.Size = New System.Drawing.Size(47, 48)
        Me.MainPanel.TabIndex = 0
        '
        'SubPanel
        '
        Me.SubPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SubPanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.SubPanel.Controls.Add(Me.LabelNoButton)
        Me.SubPanel.Controls.Add(Me.BPanel)
        Me.SubPanel.Location = New System.Drawing.Point(10, 0)
        Me.SubPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.SubPanel.Name = "PanelButtons"
        Me.SubPanel.Size = New System.Drawing.Size(50, 51)
        Me.SubPanel.TabIndex = 1
        '
        'LabelNoButton
        '
        Me.LabelNoButton.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelNoButton.BackColor = System.Drawing.Color.Transparent
        Me.LabelNoButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNoButton.ForeColor = System.Drawing.Color.Gray
        Me.LabelNoButton.Location = New System.Drawing.Point(0, 0)
        Me.LabelNoButton.Name = "LabelNoButton"
        Me.LabelNoButton.Size = New System.Drawing.Size(50, 51)
        Me.LabelNoButton.TabIndex = 1
        Me.LabelNoButton.Text = "LabelNoButton"
        Me.LabelNoButton.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BPanel
        '
        Me.BPanel.BackColor = System.Drawing.Color.Transparent
        Me.BPanel.Location = New System.Drawing.Point(53, 54)
        Me.BPanel.Name = "myPnBasa"
        Me.BPanel.Size = New System.Drawing.Size(55, 56)
        Me.BPanel.TabIndex = 0
        '
        'ButtonLeft
        '
        Me.ButtonLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonLeft.BackColor = System.Drawing.Color.Silver
        Me.ButtonLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonLeft.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.ButtonLeft.FlatAppearance.BorderSize = 0
        Me.ButtonLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonLeft.ImageKey = "ArrowLeft.bmp"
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
        Me.ButtonImages.ImageStream = CType(resources.GetObject("btnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ButtonImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ButtonImages.Images.SetKeyName(0, "ArrowDown.bmp")
        Me.ButtonImages.Images.SetKeyName(1, "ArrowUp.bmp")
        Me.ButtonImages.Images.SetKeyName(2, "ArrowLeft.bmp")
        Me.ButtonImages.Images.SetKeyName(3, "ArrowRight.bmp")
        '
        'ButtonRight
        '
        Me.ButtonRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRight.BackColor = System.Drawing.Color.Silver
        Me.ButtonRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonRight.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.ButtonRight.FlatAppearance.BorderSize = 0
        Me.ButtonRight.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.ButtonRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonRight.ImageKey = "ArrowDown.bmp"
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
        'MaxTabbedPanelHoriz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainPanel)
        Me.Name = "MaxTabbedPanelHoriz"
        Me.Size = New System.Drawing.Size(47, 58)
        Me.Controls.SetChildIndex(Me.MainPanel, 0)
        Me.Controls.SetChildIndex(Me.ExtPanel, 0)
        Me.ExtPanel.ResumeLayout(False)
        Me.PanelSplitter.Panel1.ResumeLayout(False)
        Me.PanelSplitter.Panel2.ResumeLayout(False)
        Me.PanelSplitter.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.SubPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents BPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonImages As System.Windows.Forms.ImageList
    Friend WithEvents ButtonRight As System.Windows.Forms.Button
    Friend WithEvents SubPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonLeft As System.Windows.Forms.Button
    Friend WithEvents LabelNoButton As System.Windows.Forms.Label
End Class
