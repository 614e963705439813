' Shows a modal dialog with one radio button per supplied name and returns the text of the item
' the user confirms. The constructors build the buttons and size the form, and the two-list
' constructor also sets six caption texts. GetSelectedItem shows the dialog and returns the stored
' selection once it closes. OK or Enter opens a confirmation message box, and only an OK answer
' there sets the close flag before closing. Cancel, Escape and the window's close box leave the
' flag false, so the closing handler blanks the selection to an empty string.
Imports CommonLib

Public Class FormSelection

    ''' <summary>
    ''' Set to True only after the confirmation box returns OK, and read in _FormClosing;
    ''' GetSelectedItem resets it before each showing so an earlier confirmation does not carry
    ''' over.
    ''' </summary>
    Private p_close_flag As Boolean = False
    Private selected_item As String = ""
    Private selected_item_caption As String = ""
    Private button_ok_text As String = ""

    ''' <summary>
    ''' Indexes into p_texts in the two-list constructor, in order: form title, group title,
    ''' selection caption, confirmation line, OK button text, Cancel button text.
    ''' </summary>
    Private Enum Slot
        Slot0
        Slot1
        Slot2
        Slot3
        Slot4
        Slot5
    End Enum
    Public Sub SetFormTitle(s As String)
        Me.Text = s
    End Sub

    Public Sub SetGroupTitle(s As String)
        Me.ItemsGroup.Text = s
    End Sub

    ''' <summary>
    ''' Becomes the text before the colon in the confirmation message built by DialogButtonOk_Click.
    ''' </summary>
    Public Sub SetSelectedItemDescText(s As String)
        selected_item_caption = s
    End Sub
    ''' <summary>
    ''' Becomes the second line of the confirmation message, not the OK button's own text, which
    ''' SetButtonOkText sets.
    ''' </summary>
    Public Sub SetSelectedItemConfirmText(s As String)
        button_ok_text = s
    End Sub
    Public Sub SetButtonOkText(s As String)
        Me.OkButton.Text = s
    End Sub
    Public Sub SetButtonCancelText(s As String)
        Me.CancelButton.Text = s
    End Sub

    ''' <summary>
    ''' InitializeComponent runs here, so it must come before any designer control is touched. Rows
    ''' are 33 px apart from y=38; for three names they sit at 38, 71 and 104, giving a height of
    ''' 104+79=183. Width is 190 plus the widest button, so an 80 px button gives 270, with floors
    ''' of 118 high and 120 wide. An empty list adds no buttons and leaves the selection empty.
    ''' </summary>
    Private Sub CreateRadioButtons(p_names As List(Of String))
        'create objects
        Me.InitializeComponent()

        Dim form_width As Integer = 0
        Dim form_height As Integer = 0
        Dim SHIFT As Integer = 33
        Dim group_width As Integer = 0
        Dim row_y As Integer
        For index As Integer = 0 To p_names.Count() - 1

            Dim row_name As String = p_names(index)

            Dim row_button = New RadioButton
            row_y = 38 + SHIFT * index
            row_button.Visible = True
            row_button.Enabled = True
            row_button.AutoSize = True
            row_button.Name = "rdb" & index
            row_button.Text = row_name
            row_button.Location = New Point(16, row_y)
            ' The handler is attached before Checked is set, so checking the first button raises
            ' CheckedChanged and records its text as the default selection without a click.
            AddHandler row_button.CheckedChanged, AddressOf _CheckedChanged
            If index = 0 Then
                row_button.Checked = True
            End If

            Me.ItemsGroup.Controls.Add(row_button)

            'width
            If row_button.Width > group_width Then
                group_width = row_button.Width
            End If

            ' Reassigned on every row, so the last row decides the height.
            Me.Height = row_y + 79
        Next
        If Me.Height < 118 Then
            Me.Height = 118
        End If
        form_height = Me.Height

        Me.Width = 119 + group_width + 16 + 18 + 15 + 22
        If Me.Width < 120 Then
            Me.Width = 120
        End If
        form_width = Me.Width

        Me.MinimumSize = New Size(form_width, form_height)
    End Sub

    Sub New(ByVal p_names As List(Of String))
        Me.CreateRadioButtons(p_names)
    End Sub

    ''' <summary>
    ''' p_texts needs at least six entries; the buttons already exist when a short or missing list
    ''' fails, and that failure is rethrown as ArgumentException.
    ''' </summary>
    Sub New(ByVal p_names As List(Of String), p_texts As List(Of String))
        Me.CreateRadioButtons(p_names)

        Try
            Me.Text = p_texts(Slot.Slot0)
            Me.ItemsGroup.Text = p_texts(Slot.Slot1)
            selected_item_caption = p_texts(Slot.Slot2)
            button_ok_text = p_texts(Slot.Slot3)
            Me.OkButton.Text = p_texts(Slot.Slot4)
            Me.CancelButton.Text = p_texts(Slot.Slot5)
        Catch ex As Exception
            Throw New ArgumentException("Failed to set text to dialog buttons", ex)
        End Try

    End Sub

    Private Sub _CheckedChanged(ByVal sender As System.Object, e As EventArgs)
        ' The cast relies on only the generated radio buttons being wired to this handler.
        Dim radio_button As RadioButton = sender
        Me.selected_item = radio_button.Text
    End Sub

    Public Function GetSelectedItem() As String
        Me.p_close_flag = False
        ' ShowDialog blocks until the form closes, so the value returned is the one left after
        ' _FormClosing ran.
        Me.ShowDialog()
        Return Me.selected_item
    End Function

    Private Sub _FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Every way of closing passes through here, including the confirmed OK path, which is told
        ' apart only by the flag.
        If Me.p_close_flag = False Then
            'user closed 
            Me.selected_item = ""
        End If
    End Sub

    Private Sub event_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        'проверяем код нажатой клавиши
        Select Case e.KeyChar
            Case ChrW(Keys.Return) 'Enter
                ' Enter goes through the same confirmation as clicking OK.
                Call DialogButtonOk_Click()
            Case ChrW(Keys.Escape) 'Escape
                Me.Close()
        End Select
    End Sub

    Private Sub DialogButtonOk_Click(ByVal sender As System.Object, e As EventArgs) Handles OkButton.Click
        Call DialogButtonOk_Click()
    End Sub

    Private Sub DialogButtonCancel_Click(ByVal sender As System.Object, e As EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub DialogButtonOk_Click()
        Dim dialog_result As MsgBoxResult
        ' Example: caption "Item", selection "B" and confirm text "Continue?" give "Item", the
        ' colon constant, a tab and "B", then "Continue?" on the next line.
        Dim msg As String = selected_item_caption & CONSTANTS.STRING_COLON & vbTab & Me.selected_item & vbCrLf _
                                        & button_ok_text
        dialog_result = MsgBox(msg, vbExclamation + vbOKCancel, Me.Text)
        ' Any answer other than OK leaves the dialog open with the current selection.
        Select Case dialog_result
            Case MsgBoxResult.Ok
                Me.p_close_flag = True
                Me.Close()
        End Select

    End Sub 'DialogButtonOk_Click

End Class
