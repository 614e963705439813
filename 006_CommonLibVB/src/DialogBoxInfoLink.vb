' Shows a titled message dialog whose text can contain one clickable link, which opens its stored
' address through the system shell. OK closes the dialog with an OK result.
Imports System.Windows.Forms

Public Class DialogBoxInfoLink

    ''' <summary>
    ''' p_link_start and p_link_len are a character range within p_msg; for example, 10 and 4 make
    ''' characters 10 to 13 clickable. A blank address adds no link.
    ''' </summary>
    Public Sub New(ByVal p_title As String, ByVal p_msg As String, ByVal p_link_start As Integer, ByVal p_link_len As Integer, ByVal p_link_addr As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = p_title
        LabelLink.Text = p_msg

        LabelLink.LinkColor = Drawing.Color.MediumBlue
        LabelLink.ActiveLinkColor = LabelLink.LinkColor

        ' A LinkLabel starts with one link covering its whole text. Clearing it leaves only the
        ' range added here clickable.
        LabelLink.Links.Clear()
        If p_link_addr.Trim <> "" Then
            LabelLink.Links.Add(p_link_start, p_link_len, p_link_addr)
        End If


    End Sub

    Public Sub New(ByVal p_title As String, ByVal p_msg As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = p_title
        LabelLink.Text = p_msg

        LabelLink.LinkColor = Drawing.Color.MediumBlue
        LabelLink.ActiveLinkColor = LabelLink.LinkColor

        LabelLink.Links.Clear()

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LabelLink.LinkClicked
        ' LinkData holds the address given to the first constructor, and Process.Start passes it
        ' to the shell.
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
    End Sub

End Class
