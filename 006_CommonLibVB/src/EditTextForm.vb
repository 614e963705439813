''' <summary>
''' Modal text editor: the constructor loads the given text, and the caller reads EditedText after
''' closing. OK sets can_edit and closes, while Escape or any other close leaves it False;
''' FormClosing maps that flag to DialogResult OK or Cancel.
''' </summary>
Public Class EditTextForm

    ''' <summary>
    ''' Set only by OK, so every other way of closing reports Cancel.
    ''' </summary>
    Private can_edit As Boolean = False

    Private Sub button_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.can_edit = True
        Me.Close()
    End Sub

    Private Sub EditTextForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If (e.KeyCode = Keys.Escape) Then
            Me.Close()
        End If
    End Sub

    Public Sub New(ByVal txt As String)
        InitializeComponent()
        Me.EditorTextBox.Text = txt
    End Sub

    Public Function EditedText() As String
        Return Me.EditorTextBox.Text
    End Function

    Private Sub EditTextForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub EditTextForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.can_edit Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Return
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


End Class
