''' <summary>
''' A user control that pairs a text box with a browse button so the caller can pick one file,
''' either from a dialog or by dropping a single file on the box, and learn the choice through
''' FileSelected. The box shows DefaultText as a placeholder: it is set at Load, cleared on focus
''' and put back on blur when the box is empty. TextChanged shows the placeholder in italic gray and
''' real text in regular black. TextFileName and IsDefaultText compare the trimmed text with the
''' placeholder, so callers get "" instead of the hint. TextBackColor, DefaultText and
''' ButtonInfoVisible are read only at Load, so set them before the control loads; FileType is read
''' on each browse or drop.
''' </summary>
Public Class TextBrowseFile

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Private _TextBackColor As System.Drawing.Color = Drawing.Color.Moccasin
  Private _DefaultText As String = "Select an input file"
  Private _FileType As Dialog.DialogExt.TipoFile
  Private _ButtonInfoVisible As Boolean = False

  ''' <summary>
  ''' _ColorActive is used while the placeholder shows and _ColorNoActive for real text.
  ''' </summary>
  Private _ColorActive As System.Drawing.Color = Drawing.Color.DimGray
  Private _ColorNoActive As System.Drawing.Color = Drawing.Color.Black


  Public Property TextBackColor As System.Drawing.Color
    Get
      Return _TextBackColor
    End Get
    Set(value As System.Drawing.Color)
      _TextBackColor = value
    End Set
  End Property

  Public Property DefaultText As String
    Get
      Return _DefaultText
    End Get
    Set(value As String)
      _DefaultText = value
    End Set
  End Property

  Public Property FileType As Dialog.DialogExt.TipoFile
    Get
      Return _FileType
    End Get
    Set(value As Dialog.DialogExt.TipoFile)
      _FileType = value
    End Set
  End Property

  Public Property ButtonInfoVisible As Boolean
    Get
      Return _ButtonInfoVisible
    End Get
    Set(value As Boolean)
      _ButtonInfoVisible = value
    End Set
  End Property

  ''' <summary>
  ''' The getter trims the text and maps the placeholder to "", so " Select an input file " reads as
  ''' empty. The setter moves the caret to the end and scrolls so the tail of a long path stays
  ''' visible.
  ''' </summary>
  Public Property TextFileName As String
    Get
      If FileNameTextBox.Text.Trim = _DefaultText Then
        Return ""
      Else
        Return FileNameTextBox.Text.Trim
      End If
    End Get
    Set(value As String)
      FileNameTextBox.Text = value
      FileNameTextBox.SelectionLength = 0
      FileNameTextBox.SelectionStart = FileNameTextBox.TextLength
      FileNameTextBox.ScrollToCaret()
    End Set
  End Property

  Public Function IsDefaultText() As Boolean
    If FileNameTextBox.Text.Trim = _DefaultText Then
      Return True
    Else
      Return False
    End If
  End Function


  ''' <summary>
  ''' Clearing the placeholder raises TextChanged, which switches the box back to the regular style
  ''' before typing starts.
  ''' </summary>
  Private Sub txt_filename_GotFocus(sender As Object, e As EventArgs) Handles FileNameTextBox.GotFocus
    If FileNameTextBox.Text.Trim = _DefaultText Then
      FileNameTextBox.Text = ""
    End If
  End Sub

  Private Sub txt_filename_LostFocus(sender As Object, e As EventArgs) Handles FileNameTextBox.LostFocus
    ' Whitespace-only text counts as empty and is replaced by the placeholder.
    If FileNameTextBox.Text.Trim = "" Then
      FileNameTextBox.Text = _DefaultText
    End If
  End Sub

  Private Sub txt_filename_TextChanged(sender As Object, e As EventArgs) Handles FileNameTextBox.TextChanged
    If FileNameTextBox.Text.Trim = _DefaultText Then
      FileNameTextBox.ForeColor = _ColorActive
      ' The new font copies the current font and changes only its style.
      FileNameTextBox.Font = New System.Drawing.Font(FileNameTextBox.Font, Drawing.FontStyle.Italic)
    Else
      FileNameTextBox.ForeColor = _ColorNoActive
      FileNameTextBox.Font = New System.Drawing.Font(FileNameTextBox.Font, Drawing.FontStyle.Regular)
    End If
  End Sub

  Private Sub btn_browse_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click
    ' The dialog is built with the current _FileType. A chosen path is accepted only if the file
    ' exists; otherwise a resource message is shown and the text stays as it was.
    Dim ofd As New Dialog.DialogExt(_FileType, "")

    If ofd.OpenFile = DialogResult.OK Then
      If IO.File.Exists(ofd.GetFileName) Then
        Me.TextFileName = ofd.GetFileName
        RaiseEvent FileSelected(Me, Me.TextFileName)
      Else
        MsgBox(My.Resources.Messaggi.MSG_0121, MsgBoxStyle.Exclamation, "")
      End If
    End If
  End Sub

  Private Sub btn_info_Click(sender As Object, e As EventArgs) Handles InfoButton.Click
    RaiseEvent ButtonInfoClick(Me)
  End Sub

  Private Sub TextBrowseFile_Load(sender As Object, e As EventArgs) Handles Me.Load
    FileNameTextBox.BackColor = _TextBackColor
    FileNameTextBox.Text = _DefaultText
    ' The style is applied directly because WinForms raises TextChanged only when Text actually
    ' changes value.
    txt_filename_TextChanged(Nothing, New EventArgs)
    InfoButton.Visible = _ButtonInfoVisible
  End Sub


  ' Raise Events
  Public Event FileSelected(ByVal sender As Object, ByVal FileName As String)
  Public Event ButtonInfoClick(ByVal sender As Object)


  'drag drop
  Private Sub txt_filename_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileNameTextBox.DragDrop
    ' A drop is accepted only for exactly one file whose name ends, ignoring case, with one of the
    ' strings returned for _FileType. For example, if the list holds ".csv", then "C:\a\DATA.CSV"
    ' matches. Unlike browsing, this path does not check that the file exists.
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then

      Dim strArr() As String = e.Data.GetData(DataFormats.FileDrop)
      If strArr.Length = 1 Then
        Dim filename As String = strArr(0)

        'verifica file supportato
        Dim formatSupported As Collections.Generic.List(Of String) = Dialog.DialogExt.GetTipoFileSupported(_FileType)

        For Each format As String In formatSupported
          If filename.ToUpper.EndsWith(format.ToUpper) Then
            Me.TextFileName = filename
            RaiseEvent FileSelected(Me, Me.TextFileName)
          End If
        Next
      End If
    End If

  End Sub

  Private Sub txt_filename_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileNameTextBox.DragEnter

    ' The copy cursor is shown for any single-file drag, matching DragDrop's one-file rule; the
    ' extension is checked only at drop.
    Dim res As Boolean = e.Data.GetDataPresent(DataFormats.FileDrop)
    If res = True Then
      Dim ff() As String = e.Data.GetData(DataFormats.FileDrop)
      If ff.Length = 1 Then
        e.Effect = DragDropEffects.Copy
      Else
        e.Effect = DragDropEffects.None
      End If
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub txt_filename_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileNameTextBox.DragLeave
  End Sub

  Private Sub txt_filename_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileNameTextBox.DragOver
  End Sub

End Class
