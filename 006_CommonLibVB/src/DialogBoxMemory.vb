''' <summary>
''' Asks a question with Yes, Yes to All, No and Cancel buttons. Each button stores its choice in
''' DialogResult and closes the form, so callers read the answer from this Result property after the
''' dialog is dismissed.
''' </summary>
Public Class DialogBoxMemory

    Public Enum Result
        Yes = 0
        YesToAll = 1
        No = 2
        Cancel = 3
    End Enum

    ''' <summary>
    ''' Cancel is the default, so closing the window without pressing a button reports Cancel.
    ''' </summary>
    Private m_result As Result = Result.Cancel
    Public Property DialogResult() As Result
        Get
            Return m_result
        End Get
        Set(ByVal value As Result)
            m_result = value
        End Set
    End Property

    Public Sub New(ByVal p_msg As String, Optional ByVal p_title As String = "Question")

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MessageLabel.Text = p_msg
        Me.Text = p_title

    End Sub

    Private Sub Yes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YesButton.Click
        DialogResult = Result.Yes
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        DialogResult = Result.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' The NoButton handler records a plain No; there is no separate No to All outcome.
    ''' </summary>
    Private Sub NoToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoButton.Click
        DialogResult = Result.No
        Me.Close()
    End Sub
    Private Sub YesToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YesToAllButton.Click
        DialogResult = Result.YesToAll
        Me.Close()
    End Sub


    Private Sub DialogBoxMemory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub
End Class
