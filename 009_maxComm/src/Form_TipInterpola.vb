Public Class Form_TipInterpola
    Private help_text As String = ""
    Public Sub New(ByVal help_text As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.help_text = help_text
    End Sub

    Private Sub Form_TipInterpola_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (e.KeyCode = Keys.D3) Then
            Me.Close()
        End If
    End Sub

    Private Sub Form_TipInterpola_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This replaces the designer placeholder text; the constructor only stores it.
        LABEL_help_interpola.Text = help_text
    End Sub
End Class
