' Lets the user pick a folder or file path from a recently-used list stored one path per line in a
' text file. Load fills the combo from that file, Browse opens a folder or file picker depending
' on FolderMode and puts the choice into the combo text, and OK or Enter moves the trimmed entry
' to the top, keeps up to 16 others, rewrites the file and closes. FormClosing turns the
' normal-exit flag into OK or Cancel. Callers read CurrentSelection after an OK result.
Partial Public Class RecentlyUsedForm
  Inherits System.Windows.Forms.Form

  Private _file_name As String = ""
  Private _folder_mode As Boolean = True
  Private _current_selection As String = ""
  Private _title As String = ""
  ''' <summary>
  ''' Set only by a successful OK, so every other way of closing ends as Cancel.
  ''' </summary>
  Private _normal_exit As Boolean = False

  Public Property FolderMode() As Boolean
    Get
      Return Me._folder_mode
    End Get
    Set(ByVal value As Boolean)
      Me._folder_mode = value
    End Set
  End Property

  Public ReadOnly Property CurrentSelection() As String
    Get
      Return Me._current_selection
    End Get
  End Property

  Public Property Title() As String
    Get
      Return Me._title
    End Get
    Set(ByVal value As String)
      Me._title = value
      ' The caption changes at once; Load applies _title again, which covers a title given to the
      ' constructor.
      Me.Text = Me._title
    End Set
  End Property

  Public Sub New(ByVal p_file_name As String, ByVal p_folder_mode As Boolean, Optional ByVal p_title As String = "")
    InitializeComponent()
    Me._file_name = p_file_name
    Me._folder_mode = p_folder_mode
    Me._title = p_title
  End Sub

  Private Sub RecentlyUsedForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    If Me._normal_exit Then
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Else
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End If
  End Sub

  Private Sub RecentlyUsedForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    Select Case e.KeyCode
      Case Keys.Enter
        ' With empty or blank text the OK handler does nothing, so the form stays open.
        Call Me.ButtonOk_Click(Nothing, New System.EventArgs)
      Case Keys.Escape
        Me.Close()
    End Select
  End Sub

  Private Sub RecentlyUsedForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Dim lines As String() = Nothing
    Try
      ' A missing or unreadable file is ignored and leaves the list empty.
      lines = System.IO.File.ReadAllLines(Me._file_name)
    Catch ex As Exception
    End Try

    If lines IsNot Nothing Then
      Me.ComboNames.Items.AddRange(lines)
    End If
    If Me.ComboNames.Items.Count > 0 Then
      Me.ComboNames.SelectedIndex = 0
    End If
    Me.Text = Me._title
  End Sub

  Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
    Dim path_name As String = Me.ComboNames.Text
    If Me._folder_mode Then
      If Not System.IO.Directory.Exists(path_name) Then
        ' When the combo text is not an existing folder, the picker starts at the desktop.
        path_name = My.Computer.FileSystem.SpecialDirectories.Desktop
      End If
      Dim dlg As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
      dlg.ShowNewFolderButton = False
      dlg.SelectedPath = path_name
      If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        path_name = dlg.SelectedPath
      Else
        ' Cancelling either picker leaves the combo text unchanged.
        Return
      End If
    Else
      If Not System.IO.File.Exists(path_name) Then
        path_name = ""
      End If
      Dim dlg As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
      dlg.FileName = path_name
      If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
        Return
      Else
        path_name = dlg.FileName
      End If
    End If
    Me.ComboNames.Text = path_name
    Me.ComboNames.Focus()
  End Sub

  Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
    If Me.ComboNames.Text.Trim <> "" Then
      Me._current_selection = Me.ComboNames.Text.Trim
      Dim new_items As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
      new_items.Add(Me._current_selection)
      Dim cnt As Integer = 0
      For Each item As Object In Me.ComboNames.Items
        ' Copies of the new selection are skipped, so with items A, B, C and B chosen, the file
        ' becomes B, A, C.
        If Me._current_selection <> item Then
          If cnt < 16 Then
            new_items.Add(CStr(item))
            cnt += 1
          End If
        End If
      Next
      Try
        ' A failed write is ignored, and the dialog still closes with OK.
        System.IO.File.WriteAllLines(Me._file_name, new_items.ToArray)
      Catch ex As Exception
      End Try
      Me._normal_exit = True
      Me.Close()
    End If
  End Sub

End Class
