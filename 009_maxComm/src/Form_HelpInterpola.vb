''' <summary>
''' Shows a four-page help viewer whose page images come from embedded resources, with the shown
''' page kept in current_page. Load resets to page 0. The next and prev handlers move one page per
''' click, swap the background image through GetHelpPage, toggle the buttons at either end and
''' refresh the title through SetHelpTitle. Pressing the 3 key on the main keyboard row closes the
''' form.
''' </summary>
Public Class Form_HelpInterpola
    Private current_page As Integer = 0
    ''' <summary>
    ''' Page count: indexes run from 0 to max_page - 1 and must match the cases in GetHelpPage.
    ''' </summary>
    Private Const max_page As Integer = 4

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub Form_HelpInterpola_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (e.KeyCode = Keys.D3) Then
            Me.Close()
        End If
    End Sub

    Private Sub Form_HelpInterpola_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.pic_help.BackColor = Color.FromArgb(69, 69, 69)
        current_page = 0
        pic_help.BackgroundImage = GetHelpPage(current_page)
        btn_prev.Enabled = False
        SetHelpTitle()
    End Sub


    Private Sub SetHelpTitle()
        ' Shows a one-based position, so current_page 2 gives " 3 / 4".
        Me.Text = " " + CStr(current_page + 1) + " / " + CStr(max_page)
    End Sub

    Private Sub btn_next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_next.Click
        Dim old_page As Integer = current_page
        ' Exit For stops after one pass, so each click advances exactly one page; from page 2 it
        ' shows page 3 and disables next.
        For i As Integer = old_page To max_page - 1
            current_page += 1
            pic_help.BackgroundImage = GetHelpPage(current_page)
            If (current_page = max_page - 1) Then
                btn_next.Enabled = False
            Else
                btn_next.Enabled = True
            End If
            btn_prev.Enabled = True
            Exit For
        Next
        SetHelpTitle()
    End Sub

    Private Sub btn_prev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_prev.Click
        Dim old_page As Integer = current_page

        For i As Integer = old_page To 0 Step -1
            current_page -= 1
            pic_help.BackgroundImage = GetHelpPage(current_page)
            If (current_page = 0) Then
                btn_prev.Enabled = False
            Else
                btn_prev.Enabled = True
            End If
            btn_next.Enabled = True
            Exit For
        Next
        SetHelpTitle()
    End Sub

    Private Function GetHelpPage(ByVal page As Integer) As Image
        Select Case (page)
            Case 0
                GetHelpPage = My.Resources.help_interpola_pag1
            Case 1
                GetHelpPage = My.Resources.help_interpola_pag2
            Case 2
                GetHelpPage = My.Resources.help_interpola_pag3
            Case 3
                GetHelpPage = My.Resources.help_interpola_pag4
            Case Else
                ' Any index outside 0 to 3 clears the picture.
                GetHelpPage = Nothing
        End Select
    End Function
End Class
