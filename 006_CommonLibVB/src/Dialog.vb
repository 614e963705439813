' Shows Windows Forms open and save file dialogs and returns the chosen path, taking filters and
' titles from CultureString. Each module function builds a one-shot dialog for a fixed file kind.
' DialogExt instead builds its filter list from a bit mask of TipoFile flags. It keeps the last
' dialog it showed in a field, so OpenFile or SaveFile must run before GetFileName or GetTipoFile,
' which read that dialog's name and filter index. The dialog's filter order follows the enum's
' value order, and GetTipoFile relies on that same order to map the selected filter back to a
' flag.
Imports System.Windows.Forms

Public Module Dialog
    Public Function OpenHexFile(Optional ByVal title As String = "Select hex file") As String
        Dim fd As New OpenFileDialog
        With fd
            .Title = title
            .FileName = ""
            .Filter = CultureString.HexFile
            .FilterIndex = 1
            .RestoreDirectory = True
            If (.ShowDialog = 0) Then Return ""
            Return .FileName
        End With
    End Function

    Public Function OpenTxtFile(Optional ByVal title As String = "Select text file") As String
        Dim fd As New OpenFileDialog
        With fd
            .Title = title
            .FileName = ""
            .Filter = CultureString.TxtFiles
            .FilterIndex = 1
            .RestoreDirectory = True
            If (.ShowDialog = 0) Then Return ""
            Return .FileName
        End With
    End Function

    ''' <summary>
    ''' Both wrappers reuse OpenTxtFile with a localized title, so they show the text-file filter.
    ''' </summary>
    Public Function OpenTxtST10FlasherDump() As String
        Return OpenTxtFile(CultureString.DialogOpenST10FlasherDumpTitle)
    End Function

    Public Function OpenTxtEEpromDescriptor() As String
        Return OpenTxtFile(CultureString.DialogOpenEEpromDescriptorTitle)
    End Function

    Public Function SaveHexFile() As String
        Dim fd As New SaveFileDialog
        With fd
            .Title = CultureString.DialogSaveTitle
            .Filter = CultureString.HexFile
            .FilterIndex = 1
            .RestoreDirectory = True
            If (.ShowDialog = 0) Then Return ""
            Return .FileName
        End With
    End Function

    Public Function SaveBinFile() As String
        Dim fd As New SaveFileDialog
        With fd
            .Title = CultureString.DialogSaveTitle
            .Filter = CultureString.BinFile
            .FilterIndex = 1
            .RestoreDirectory = True
            If (.ShowDialog = 0) Then Return ""
            Return .FileName
        End With
    End Function

    Public Function SaveTxtFile(Optional ByVal title As String = "Select text file") As String
        Dim fd As New SaveFileDialog
        With fd
            .Title = title
            .Filter = CultureString.TxtFiles
            .FilterIndex = 1
            .RestoreDirectory = True
            If (.ShowDialog = 0) Then Return ""
            Return .FileName
        End With
    End Function

#Region " class DialogExt "
    '----------------------------------------------------------------------------------------
    'class DialogExt
    '----------------------------------------------------------------------------------------
    Public Class DialogExt
        ''' <summary>
        ''' Holds the dialog created by the latest OpenFile or SaveFile call. It stays Nothing until
        ''' one of them runs, which GetFileName and GetTipoFile check for.
        ''' </summary>
        Private file_dialog As FileDialog
        ''' <summary>
        ''' Every member except ALL and ERRORE is a single bit, so kinds can be combined with Or.
        ''' ERRORE has all eighteen bits set and is what GetTipoFile returns when no kind is found.
        ''' ALL is zero and matches no bit, so with it the dialog shows only the all-files entry.
        ''' </summary>
        Public Enum TipoFile As Integer
            ALL = 0
            TXT = 1
            BIN = 2
            HEX = 4
            S19 = 8
            A2L = 16
            LOG = 32
            ZIP = 64
            XML = 128
            UCF = 256
            UCF2 = 512
            DA2 = 1024
            DAT = 2048
            WORKSPACE = 4096
            CALIBRATION = 8192
            ECU_UPDATE_ARCHIVE = 16384
            D2XX_BIN_DATA = 32768
            Asap2_a2l_file = 65536
            Asap2_zip_file = 131072
            ERRORE = 262143
        End Enum
        Private _tipo_file As TipoFile = TipoFile.ALL
        Private titolo As String = ""
        Private default_file As String = ""
        ''' <summary>
        ''' Indexed by flag position minus one: entry k belongs to the enum value at position k + 1
        ''' in GetValues order, so TXT maps to index 0 and Asap2_zip_file to index 17. A new flag
        ''' needs its filter inserted at the matching place.
        ''' </summary>
        Private filters() As String = {CultureString.TxtFiles, CultureString.BinFile, CultureString.HexFile, CultureString.Intel32Files, _
                                CultureString.A2LFilter, CultureString.LogFilter, CultureString.ZipFile, CultureString.XmlFiles, _
                                CultureString.UcfFiles, CultureString.UcfFiles2, CultureString.Da2Files, _
                                CultureString.DatFilter, WorkSpaceDB.WorkSpaceVersion.getFilter, CalibrationDB.CalibrationVersion.getFilter, _
                                CultureString.EcuUpdateArchiveFiles, CultureString.D2xxBinFiles, CultureString.Asap2A2lFiles, CultureString.Asap2ZipFiles}

        Public Sub New()
            _tipo_file = DialogExt.TipoFile.ALL
            titolo = ""
            default_file = ""
        End Sub

        Public Sub New(ByVal p_tipo_file As TipoFile)
            _tipo_file = p_tipo_file
            titolo = ""
            default_file = ""
        End Sub

        Public Sub New(ByVal p_tipo_file As TipoFile, ByVal p_titolo As String)
            _tipo_file = p_tipo_file
            titolo = p_titolo
            default_file = ""
        End Sub

        Public Sub New(ByVal p_tipo_file As TipoFile, ByVal p_titolo As String, ByVal p_default_file As String)
            _tipo_file = p_tipo_file
            titolo = p_titolo
            default_file = p_default_file
        End Sub

        Private Function GetFilter() As String
            Dim s As String = CultureString.filterall
            Dim arr As Array = [Enum].GetValues(GetType(DialogExt.TipoFile))
            ' GetValues returns members sorted by value, with ALL first and ERRORE last, and the
            ' bound Length - 2 drops ERRORE. ALL at position 0 never passes the And test, so
            ' filters(i - 1) is never read with -1.
            For i As Integer = 0 To arr.Length() - 2
                If (_tipo_file And arr(i)) Then
                    ' Example: TXT Or HEX (5) gives the all-files filter, then the text filter,
                    ' then the hex filter.
                    s += "|" & filters(i - 1)
                End If
            Next
            Return s
        End Function

        Private Function GetFilterIndex() As Integer
            Dim i As Integer = 0
            Dim arr As Array = [Enum].GetValues(GetType(DialogExt.TipoFile))
            For n As Integer = 0 To arr.Length() - 2
                If ((_tipo_file And arr(n)) <> 0) Then
                    i += 1
                End If
            Next
            ' FilterIndex is 1-based and entry 1 is the all-files filter. With exactly one flag
            ' set, 2 preselects that flag's own filter; with none or several, the all-files entry
            ' stays selected.
            If (i = 1) Then
                Return 2
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Returns the dialog's result, and the chosen path is read afterwards through GetFileName.
        ''' An empty title falls back to the localized open title.
        ''' </summary>
        Public Function OpenFile() As DialogResult
            file_dialog = New OpenFileDialog
            With file_dialog
                .Title = titolo
                If (file_dialog.Title = "") Then
                    .Title = CultureString.DialogOpenTitle
                End If
                .Filter = GetFilter()
                .FilterIndex = GetFilterIndex()
                .RestoreDirectory = True
                ' A default file name of zero or one character is ignored.
                If (default_file.Length > 1) Then
                    .FileName = default_file
                End If
            End With
            Return file_dialog.ShowDialog
        End Function

        ''' <summary>
        ''' Same setup as OpenFile, but with a save dialog and the save title as fallback. It
        ''' replaces any dialog kept from an earlier call.
        ''' </summary>
        Public Function SaveFile() As DialogResult
            file_dialog = New SaveFileDialog
            With file_dialog
                .Title = titolo
                If (file_dialog.Title = "") Then
                    .Title = CultureString.DialogSaveTitle
                End If
                .Filter = GetFilter()
                .FilterIndex = GetFilterIndex()
                .RestoreDirectory = True
                If (default_file.Length > 1) Then
                    .FileName = default_file
                End If
            End With
            Return file_dialog.ShowDialog
        End Function

        ''' <summary>
        ''' Returns an empty string until a dialog has been shown.
        ''' </summary>
        Public Function GetFileName() As String
            If (Not (file_dialog Is Nothing)) Then
                Return file_dialog.FileName
            End If
            Return ""
        End Function

        Public Function GetTipoFile() As TipoFile
            If (Not (file_dialog Is Nothing)) Then
                Dim filter_index As Integer = file_dialog.FilterIndex
                ' Index 1 is the all-files entry, so the kind is inferred from the file name's
                ' ending instead of from the selected filter.
                If (filter_index = 1) Then
                    Dim names() As String = [Enum].GetNames(GetType(DialogExt.TipoFile))
                    Dim arr As Array = [Enum].GetValues(GetType(DialogExt.TipoFile))
                    For i As Integer = 0 To arr.Length() - 2
                        ' GetNames and GetValues share the same value order, so names(i) is the
                        ' name of arr(i). The upper-cased file name must end with FileSystem.Dot
                        ' followed by that name, and the first allowed flag in enum order wins.
                        ' Example: mask TXT Or HEX and file "data.hex" returns HEX.
                        If ((_tipo_file And arr(i)) AndAlso (file_dialog.FileName.ToUpper.EndsWith(FileSystem.Dot & names(i)))) Then
                            Return arr(i)
                        End If
                    Next
                Else
                    ' For index k above 1, the result is the (k - 1)th set flag, counted in enum
                    ' order just as GetFilter added the filters. Example: mask TXT Or HEX with
                    ' index 3 returns HEX.
                    Dim n As Integer = 0
                    Dim arr As Array = [Enum].GetValues(GetType(DialogExt.TipoFile))
                    For i As Integer = 0 To arr.Length() - 2
                        If (_tipo_file And arr(i)) Then
                            n += 1
                            If (n = file_dialog.FilterIndex - 1) Then
                                Return arr(i)
                            End If
                        End If
                    Next
                End If
            End If
            ' Reached when no dialog has been shown or when no allowed kind matches.
            Return TipoFile.ERRORE
        End Function

        ''' <summary>
        ''' Returns member names rather than values, so callers get strings such as "TXT" and "HEX".
        ''' </summary>
        Public Shared Function GetTipoFileSupported(ByVal tipo_file As DialogExt.TipoFile) As List(Of String)
            Dim names() As String = [Enum].GetNames(GetType(DialogExt.TipoFile))
            Dim arr As Array = [Enum].GetValues(GetType(DialogExt.TipoFile))
            Dim res As New List(Of String)
            Select Case tipo_file
                Case DialogExt.TipoFile.ALL
                    ' For ALL, every name except ERRORE is returned, including "ALL" itself.
                    For i As Integer = 0 To arr.Length() - 2
                        res.Add(names(i))
                    Next
                    Exit Select
                Case Else
                    ' Other masks give the names of the set flags in value order. Passing ERRORE
                    ' lists all eighteen flag names, and "ALL" never appears because its zero
                    ' value fails the And test.
                    For i As Integer = 0 To arr.Length() - 2
                        If (tipo_file And arr(i)) Then
                            res.Add(names(i))
                        End If
                    Next
                    Exit Select
            End Select
            Return res
        End Function

    End Class
#End Region

End Module
