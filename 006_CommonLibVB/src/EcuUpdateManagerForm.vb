' Edits an ECU update archive shown as a grid of software rows, one row per binary. Loading builds
' the grid helper and runs the New handler, so the form starts with no file and fresh columns.
' Open reads an archive through EcuUpdateManager and fills the grid. Save and Save As go through
' GetSaveFileName when needed, then SaveCurrentArchive reopens the archive at the chosen path,
' raises its revision and imports the grid rows. current_archive is the shared state: empty means
' no file, and a failed open or save resets it to empty so the next Save asks for a name.
Imports System.IO
Imports System.Windows.Forms


Public Class EcuUpdateManagerForm

    Private current_archive As String = ""
    Private ecu_archive As EcuUpdateManager
    Private grid_helper As EcuUpdateManager.GridHelper

    ''' <summary>
    ''' Revision is shown only when a path is set, e.g. path C:\x\a.bin with revision 3 gives "... -
    ''' a.bin (Rev. 3)". The default 0 is never shown because resets also clear the path.
    ''' </summary>
    Private Sub SetFormTitle(Optional archiveRev As Integer = 0)
        Me.Text = "Aggiornamento Software Dispositivo"
        If Me.current_archive <> "" Then
            Me.Text = Me.Text & " - " & Path.GetFileName(Me.current_archive) & " (Rev. " & archiveRev & ")"
        End If
    End Sub

    Private Sub EcuUpdateManagerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CryptEngine.InitEngine("CRYPT_PASSWORD_PLACEHOLDER")

        grid_helper = New EcuUpdateManager.GridHelper(Grid)
        ' The New handler is called directly to reach the empty starting state; grid_helper must
        ' be created first or InitColumns would fail on Nothing.
        Me.button_new_Click(Nothing, New EventArgs)
    End Sub

    Private Sub button_new_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewButton.Click
        Me.current_archive = ""
        Me.SetFormTitle()
        grid_helper.InitColumns()
    End Sub

    Private Sub button_open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenButton.Click
        Dim d As New Dialog.DialogExt(Dialog.DialogExt.TipoFile.ECU_UPDATE_ARCHIVE)
        Dim res = d.OpenFile()

        Select Case res
            Case DialogResult.OK
                ' The dialog can report another file type, and only an update archive is accepted;
                ' otherwise nothing changes.
                If d.GetTipoFile() = Dialog.DialogExt.TipoFile.ECU_UPDATE_ARCHIVE Then
                    Me.current_archive = d.GetFileName()
                Else
                    Exit Sub
                End If

            Case Else
                Exit Sub
        End Select

        Try
            Me.ecu_archive = New EcuUpdateManager(Me.current_archive)
            Me.SetFormTitle(Me.ecu_archive.ArchiveRev)
            grid_helper.ClearRows()
            grid_helper.AddRows(Me.ecu_archive.GetTableSoftwareRows())
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Me.current_archive = ""
            Me.SetFormTitle()
            grid_helper.InitColumns()
        End Try

        Return

    End Sub

    Private Sub button_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' With no path yet, Save acts as Save As.
        If Me.current_archive = "" Then
            Me.GetSaveFileName()
            Exit Sub
        End If

        Me.SaveCurrentArchive()
    End Sub

    Private Sub button_saveas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsButton.Click
        Me.GetSaveFileName()
    End Sub

    Private Sub SaveCurrentArchive()
        ' The form is locked with a wait cursor during the save; the Try catches every exception,
        ' so cursor and Enabled are always restored.
        Me.Enabled = False
        Dim prev_cursor As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Try
            Me.ecu_archive = New EcuUpdateManager(Me.current_archive)
            ' The revision is raised before the title is set, so the title shows the new value.
            Me.ecu_archive.UpdateArchiveRev()
            Me.SetFormTitle(Me.ecu_archive.ArchiveRev)
            Me.ecu_archive.ImportGridSoftwareRows(Me.Grid.Rows)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Me.current_archive = ""
            Me.SetFormTitle()
        End Try

        Me.Cursor = prev_cursor
        Me.Enabled = True
    End Sub

    Private Sub GetSaveFileName()
        Dim d As New Dialog.DialogExt(Dialog.DialogExt.TipoFile.ECU_UPDATE_ARCHIVE, "Salva sw dispositivo", Me.current_archive)
        Dim res = d.SaveFile()

        ' Cancelling leaves current_archive unchanged and saves nothing.
        Select Case res
            Case DialogResult.OK
                Me.current_archive = d.GetFileName()
            Case Else
                Exit Sub
        End Select

        Me.SaveCurrentArchive()

        Return
    End Sub

    Private Sub button_add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Dim d As New Dialog.DialogExt(Dialog.DialogExt.TipoFile.D2XX_BIN_DATA)
        Dim res = d.OpenFile()

        Select Case res
            Case DialogResult.OK
                ' Only D2XX binary files become grid rows.
                If d.GetTipoFile() <> Dialog.DialogExt.TipoFile.D2XX_BIN_DATA Then
                    Exit Sub
                End If
            Case Else
                Exit Sub
        End Select

        grid_helper.AddRow(d.GetFileName())

    End Sub

    Private Sub button_export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        grid_helper.ExportSelectedRow()
    End Sub

End Class
