<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_HelpInterpola
    Inherits System.Windows.Forms.Form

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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pic_help = New System.Windows.Forms.PictureBox
        Me.btn_next = New System.Windows.Forms.Button
        Me.btn_prev = New System.Windows.Forms.Button
        CType(Me.pic_help, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pic_help
        '
        Me.pic_help.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pic_help.Location = New System.Drawing.Point(0, 0)
        Me.pic_help.Name = "pic_help"
        Me.pic_help.Size = New System.Drawing.Size(117, 21)
        Me.pic_help.TabIndex = 0
        Me.pic_help.TabStop = False
        '
        'btn_next
        '
        Me.btn_next.Location = New System.Drawing.Point(197, 198)
        Me.btn_next.Margin = New System.Windows.Forms.Padding(5, 5, 0, 0)
        Me.btn_next.Name = "btn_next"
        Me.btn_next.Size = New System.Drawing.Size(199, 12)
        Me.btn_next.TabIndex = 1
        Me.btn_next.Text = "NEXT "
        Me.btn_next.UseVisualStyleBackColor = True
        '
        'btn_prev
        '
        Me.btn_prev.Location = New System.Drawing.Point(200, 198)
        Me.btn_prev.Margin = New System.Windows.Forms.Padding(5, 5, 5, 0)
        Me.btn_prev.Name = "btn_prev"
        Me.btn_prev.Size = New System.Drawing.Size(199, 12)
        Me.btn_prev.TabIndex = 4
        Me.btn_prev.Text = "PREV"
        Me.btn_prev.UseVisualStyleBackColor = True
        '
        'Form_HelpInterpola
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(117, 201)
        Me.Controls.Add(Me.btn_prev)
        Me.Controls.Add(Me.btn_next)
        Me.Controls.Add(Me.pic_help)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_HelpInterpola"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "maX Interpolation"
        CType(Me.pic_help, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pic_help As System.Windows.Forms.PictureBox
    Friend WithEvents btn_next As System.Windows.Forms.Button
    Friend WithEvents btn_prev As System.Windows.Forms.Button
End Class
