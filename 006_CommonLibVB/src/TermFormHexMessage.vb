' Dialog for editing a message written as hex bytes separated by spaces or line breaks. Load
' copies the initial text into the text box. OK or Ctrl+Enter validates and reformats the text,
' stores it and records OK, and FormClosing then applies the recorded result, so Escape, Cancel or
' closing the window all yield Cancel.
Partial Public Class TermFormHexMessage
    Inherits System.Windows.Forms.Form

    Private mHexMessage As String = ""

    ''' <summary>
    ''' Result applied in FormClosing; it stays Cancel unless the OK path succeeds.
    ''' </summary>
    Private DialogOK As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Public Sub New()

        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()


    End Sub

    Public Sub New(ByVal p_msg As String)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        mHexMessage = p_msg
    End Sub

    ' Output the modified hex message
    Public ReadOnly Property HexMessage As String
        Get
            Return mHexMessage
        End Get
    End Property

    ' Form is closing
    Private Sub TermFormHexMessageFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.DialogResult = DialogOK
    End Sub

    ' Keyboard events
    Private Sub TermFormHexMessageKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' ESC closes the dialog
            Case Keys.Escape
                Me.Close()

            Case Keys.Enter
                ' Only Ctrl+Enter confirms; plain Enter does nothing in this handler.
                If e.Control Then
                    ButtonOk_Click(Nothing, Nothing)
                End If

        End Select
    End Sub

    Private Sub TermFormHexMessageLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBoxHexMessage.Text = mHexMessage
    End Sub

    Private Function CheckAndChangeHexMessage() As Boolean
        Dim msg_in As String = TextBoxHexMessage.Text
        Dim sep() As String = New String() {vbCr, " ", vbLf, vbCrLf}
        ' Empty tokens are dropped, so "0a  ff" plus a line break plus "1" gives three tokens, and
        ' blank input passes as an empty message.
        Dim strarr() As String = msg_in.Split(sep, StringSplitOptions.RemoveEmptyEntries)

        Dim byte_data(strarr.Length - 1) As Byte
        Dim cnt As Integer = 0
        Dim msg As String = ""
        For Each part As String In strarr
            Dim hexbyte As Byte = 0

            Try
                ' Each token is parsed as base 16; anything Convert.ToByte rejects, such as "1G"
                ' or "100" (256, above a byte), aborts with a message and leaves the text box
                ' unchanged.
                hexbyte = Convert.ToByte(part, 16)
            Catch ex As Exception
                MsgBox("Non valid hex character: " & part, MsgBoxStyle.Critical, Me.Text)
                Return False
            End Try

            byte_data(cnt) = hexbyte
            ' Each byte is written as two uppercase digits plus a space, so "a" becomes "0A " and
            ' the stored message is normalised.
            msg = msg & hexbyte.ToString("X2") & " "
            cnt = cnt + 1
        Next

        TextBoxHexMessage.Text = msg
        Return True
    End Function

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If Not CheckAndChangeHexMessage() Then Return

        mHexMessage = TextBoxHexMessage.Text
        DialogOK = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

End Class
