<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZedGraphViewer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZedGraphViewer))
        Me.GraphControl = New CommonLibVB.ZedGraphParams()
        Me.SuspendLayout()
        '
        'GraphControl
        '
        Me.GraphControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphControl.Location = New System.Drawing.Point(0, 0)
        Me.GraphControl.Name = "_my_graph"
        Me.GraphControl.Size = New System.Drawing.Size(127, 331)
        Me.GraphControl.TabIndex = 0
        '
        'ZedGraphViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(127, 331)
        Me.Controls.Add(Me.GraphControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(332, 333)
        Me.Name = "ZedGraphViewer"
        Me.Text = "ZedGraphViewer"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GraphControl As CommonLibVB.ZedGraphParams
End Class
