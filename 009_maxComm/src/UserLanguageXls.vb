' Keeps a multilingual text table as an encrypted, compressed Excel-XML workbook and serves the
' texts for the language picked in a toolbar drop-down. Open decrypts the workbook to a working
' file and imports it. It then checks the saved language against the language sheet, maps header
' names to column positions, builds the language list and menu, and finally calls the default-text
' delegate so the caller reloads its texts. Lookups find a row by its first-column key, ignoring
' case, and a column by header name. If the current language has no text, they try the fallback
' language. Import and population methods add rows and cells and set m_Modified. UpdateDat then
' exports, re-encrypts and reopens the workbook.
Imports CommonLibVB
Imports max_Controlli
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Yogesh.ExcelXml

Public Class UserLanguageXls

    ''' <summary>
    ''' Marker that CleanDBString turns into STRINGA_SEPARATRICE, so a single cell can hold a
    ''' multi-part text.
    ''' </summary>
    Private Const ETICHETTA_SOSTITUZIONE As String = "*X*"

    ''' <summary>
    ''' Called after Open, after an import and after a language change, so the owner can refresh
    ''' every displayed text.
    ''' </summary>
    Private m_delegate_default_text As DelegateDefaultText
    ''' <summary>
    ''' Plain working copy of the workbook: it is decrypted from the encrypted file on Open, and
    ''' deleted again by Close.
    ''' </summary>
    Private m_lang_xls_file As String
    ''' <summary>
    ''' Persistent encrypted and compressed copy; UserLanguageFileSave and an import replace it.
    ''' </summary>
    Private m_lang_xls_enc_file As String
    Private m_DB As OleDbConnection
    ''' <summary>
    ''' Set only after a successful import of the working file and cleared by User_Language_Close;
    ''' lookups and population methods return early while it is False.
    ''' </summary>
    Private m_enabled As Boolean = False
    ''' <summary>
    ''' Tag of the language currently shown; it is also the suffix used to pick that language's
    ''' column when reading texts.
    ''' </summary>
    Private m_dev_language_tag As String = ""

    'other components
    Private m_imagelist As ImageList
    Private m_toolbutton As ToolStripDropDownButton
    ''' <summary>
    ''' Set by every row insert or cell write, and cleared after a successful save or import.
    ''' </summary>
    Private m_Modified As Boolean = False
    Private m_software_msgbox_title As String = SOFTWARE_MSGBOX_TITLE
    Private m_user_settings As UserSettings

    Private m_developer_flag As Boolean = False

    Private wb As ExcelXmlWorkbook
    Private m_lang_default_exp_file As String = Common.DOC_TOOL & LANGUAGE_XLS_EXPORT_FILE

    Private m_num_lang As Integer = 0
    Private m_lang_list(-1) As LanguageDescriptor

    ''' <summary>
    ''' Second language tried when the saved language is not listed, and a second lookup column when
    ''' the current language has no text.
    ''' </summary>
    Private m_fallback_language As String = ASAP2_INDEX

    ''' <summary>
    ''' Tags allowed in the menu; an empty list shows every language.
    ''' </summary>
    Private m_subset_language As New List(Of String)

    ''' <summary>
    ''' Header suffixes written on import, in the same order as the consecutive source columns that
    ''' supply their values; the array has fourteen entries.
    ''' </summary>
    Private col_index() As String = {LANGUAGE_XLS_DEFAULT, ASAP2_INDEX, DESCRIZIONI_SEZIONI.SENSORI, DESCRIZIONI_SEZIONI.ADDITIONALS, DESCRIZIONI_SEZIONI.DEVICE_CONTROL, DESCRIZIONI_SEZIONI.INSTRUMENT_CLUSTER, DESCRIZIONI_SEZIONI.SECURITY_ACCESS, DESCRIZIONI_SEZIONI.TPMS, _
                                 SUFFISSO_X64 & DESCRIZIONI_SEZIONI.SENSORI, SUFFISSO_X64 & DESCRIZIONI_SEZIONI.ADDITIONALS, SUFFISSO_X64 & DESCRIZIONI_SEZIONI.DEVICE_CONTROL, SUFFISSO_X64 & DESCRIZIONI_SEZIONI.INSTRUMENT_CLUSTER, SUFFISSO_X64 & DESCRIZIONI_SEZIONI.SECURITY_ACCESS, SUFFISSO_X64 & DESCRIZIONI_SEZIONI.TPMS}

    ''' <summary>
    ''' Header names of row 0 of the table sheet, where list index equals column position; the same
    ''' positions are used on every sheet, so the sheets must share that layout.
    ''' </summary>
    Private col_index_list As New List(Of String)

    Private sheet_it As Worksheet
    Private sheet_language As Worksheet
    Private sheet_tabelle As Worksheet
    Private sheet_combo As Worksheet

    ''' <summary>
    ''' The subset string is split on PV_SEPARATOR, with empty pieces dropped and each tag trimmed;
    ''' a blank string leaves the subset empty, so no language is hidden.
    ''' </summary>
    Public Sub New(ByRef imagelist As ImageList, ByRef toolbutton As ToolStripDropDownButton, ByVal config_path As String, ByVal default_text As DelegateDefaultText, ByRef user_settings As UserSettings, ByVal lang_subset As String, Optional ByVal developer_flag As Boolean = False)

        m_imagelist = imagelist
        m_toolbutton = toolbutton
        m_lang_xls_file = config_path & LANGUAGES_FILE_NO_PATH
        m_lang_xls_enc_file = config_path & LANGUAGES_FILE_ENCRYPTED

        m_delegate_default_text = default_text
        m_user_settings = user_settings
        m_developer_flag = developer_flag

        Dim separators() As String = {PV_SEPARATOR}
        Dim _subs() As String = lang_subset.Split(separators, StringSplitOptions.RemoveEmptyEntries)

        For i As Integer = 0 To _subs.Length - 1
            Me.m_subset_language.Add(_subs(i).Trim)
        Next

    End Sub

    Public ReadOnly Property DeveloperLanguageTag() As String
        Get
            Return DEVELOPER_LANGUAGE_TAG
        End Get
    End Property

    Public ReadOnly Property CurrentLanguageTag() As String
        Get
            Return m_dev_language_tag
        End Get
    End Property

    Public ReadOnly Property Modified() As Boolean
        Get
            Return m_Modified
        End Get
    End Property

    ''' <summary>
    ''' Disables lookups first, then removes the plain working file; a failed delete is ignored.
    ''' </summary>
    Public Sub Close()
        User_Language_Close()
        UserLanguageFileDelete()
    End Sub

    ''' <summary>
    ''' Pass True only when the working file is already current (as after a save); otherwise it is
    ''' deleted and rebuilt from the encrypted file. Each step depends on the one before it: the
    ''' language check needs sheet_it, the menu needs the language list, and the delegate needs
    ''' lookups enabled.
    ''' </summary>
    Public Function Open(Optional ByVal bypass_create_db_temp_file As Boolean = False) As Boolean
        If Not bypass_create_db_temp_file Then
            If Not UserLanguageFileDelete_No_Message() Then
                Return False
            End If
        End If

        If Not User_Language_Open() Then
            Return False
        End If

        If Not User_Language_Read_Lang_List() Then
            Return False
        End If

        UserLanguageFileOpen_SetColumns()

        UserLanguageFileOpen_SetLanguages()

        UserLanguageFileOpen_SetToolButtonMenu()

        m_delegate_default_text()

        Return True
    End Function


    Private Sub UserLanguageFileDelete()
        Try
            IO.File.Delete(m_lang_xls_file)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns False if a stale working file cannot be removed, if the encrypted file is absent, or
    ''' if decryption produced no file.
    ''' </summary>
    Private Function UserLanguageFileDelete_No_Message()

        If IO.File.Exists(m_lang_xls_file) Then
            Try
                IO.File.Delete(m_lang_xls_file)
            Catch ex As Exception
                Return False
            End Try
        End If

        If Not IO.File.Exists(m_lang_xls_enc_file) Then
            Return False
        End If

        CryptEngine.Decrypt_Decompress_File_To_File(m_lang_xls_enc_file, m_lang_xls_file)

        If Not IO.File.Exists(m_lang_xls_file) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Asks for confirmation only when show_msgbox is True. Any save result other than 1 to 4,
    ''' including the success value -1, shows no message.
    ''' </summary>
    Public Sub UpdateDat(ByRef f As Form, ByVal show_msgbox As Boolean)

        If show_msgbox Then
            If MsgBox("" & LANGUAGE_DAT_WRITE_MSG_1 & STRINGA_SEPARATRICE & LANGUAGE_DAT_WRITE_MSG_2 & LANGUAGE_DAT_WRITE_MSG_3 & LANGUAGE_DAT_WRITE_MSG_4 & LANGUAGE_DAT_WRITE_MSG_5 & STRINGA_SEPARATRICE & LANGUAGE_DAT_WRITE_MSG_6 & LANGUAGE_DAT_WRITE_MSG_7 & LANGUAGE_DAT_WRITE_MSG_8, MsgBoxStyle.OkCancel, Common.PROGRAM_NAME) <> MsgBoxResult.Ok Then
                Exit Sub
            End If
        End If

        f.Cursor = Cursors.WaitCursor

        Dim result As Integer = UserLanguageFileSave()
        f.Cursor = Cursors.Arrow

        Dim msg_check As String = ""

        Select Case result
            Case 1
                msg_check = LANGUAGE_XLS_SAVE_ERR_1
            Case 2
                msg_check = LANGUAGE_XLS_SAVE_ERR_2
            Case 3
                msg_check = LANGUAGE_XLS_SAVE_ERR_3
            Case 4
                msg_check = LANGUAGE_XLS_SAVE_ERR_4
        End Select

        If msg_check = "" Then Exit Sub

        MsgBox(msg_check, MsgBoxStyle.Critical, Common.PROGRAM_NAME)

    End Sub


    ''' <summary>
    ''' Result codes: 1 export failed, 2 old encrypted file not deletable, 3 encryption failed, 4
    ''' reopen failed, -1 success. Reopening with bypass True keeps the file just exported instead
    ''' of replacing it with a fresh decryption.
    ''' </summary>
    Private Function UserLanguageFileSave() As Integer

        Me.wb.Export(m_lang_xls_file)

        If Not IO.File.Exists(m_lang_xls_file) Then
            Return 1
        End If

        ' Disables lookups while the files are being replaced.
        User_Language_Close()

        If IO.File.Exists(m_lang_xls_enc_file) Then
            Try
                IO.File.Delete(m_lang_xls_enc_file)
            Catch ex As Exception
                Return 2
            End Try
        End If

        Try
            CryptEngine.Compress_Encrypt_File_To_File(m_lang_xls_file, m_lang_xls_enc_file)
        Catch ex As Exception
            Return 3
        End Try

        ' Reopening rebuilds the columns, the language list and the menu from the file just
        ' written.
        If Not Open(True) Then
            Return 4
        End If

        m_Modified = False
        Return -1

    End Function

    ''' <summary>
    ''' On success the exported file is opened with the shell's default program for its type.
    ''' </summary>
    Public Sub ExportLanguageFile(ByRef f As Form)

        If MsgBox(LANGUAGE_COPY_EXPORT, MsgBoxStyle.OkCancel, Common.PROGRAM_NAME) = MsgBoxResult.Ok Then

            Dim saveDialog As New SaveFileDialog
            With saveDialog
                ' The last path used for export or import is remembered and offered again next
                ' time.
                .FileName = m_lang_default_exp_file

                .Filter = DOC_FOLDER

                .FilterIndex = 0
            End With

            If saveDialog.ShowDialog() <> DialogResult.OK Then Exit Sub

            m_lang_default_exp_file = saveDialog.FileName
            f.Cursor = Cursors.WaitCursor

            If Not UserLanguageFileExportDefaultFile(m_lang_default_exp_file) Then
                MsgBox(LANGUAGE_XLS_DEFAULT_NOT_EXPORTED, MsgBoxStyle.Critical, Common.PROGRAM_NAME)
            Else
                System.Diagnostics.Process.Start(m_lang_default_exp_file)
            End If

            f.Cursor = Cursors.Arrow

        End If

    End Sub

    ''' <summary>
    ''' The workbook is serialised to memory first, so an export failure leaves the target file
    ''' untouched; a failure at either stage returns False.
    ''' </summary>
    Private Function UserLanguageFileExportDefaultFile(ByVal m_lang_default_file As String) As Boolean

        Dim ms As New IO.MemoryStream
        Try
            Me.wb.Export(ms)
        Catch ex As Exception
            Return False
        End Try

        Try
            Dim fs As IO.FileStream = IO.File.Create(m_lang_default_file)
            fs.Write(ms.ToArray, 0, CInt(ms.Length))
            fs.Close()
            fs.Dispose()
        Catch ex As Exception
            Return False
        End Try

        ms.Close()
        ms.Dispose()

        If Not IO.File.Exists(m_lang_default_file) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' On success the delegate is called so the screen shows the imported texts.
    ''' </summary>
    Public Sub ImportLanguageFile(ByRef f As Form)

        Dim openDialog As New OpenFileDialog

        With openDialog

            .FileName = m_lang_default_exp_file

            .Filter = DOC_FOLDER

            .FilterIndex = 0

        End With

        If openDialog.ShowDialog() <> DialogResult.OK Then Exit Sub

        m_lang_default_exp_file = openDialog.FileName
        f.Cursor = Cursors.WaitCursor

        If Not UserLanguageFileImportDefaultFile(m_lang_default_exp_file) Then
            MsgBox(LANGUAGE_XLS_DEFAULT_NOT_IMPORTED, MsgBoxStyle.Critical, Common.PROGRAM_NAME)
        Else
            m_delegate_default_text()
        End If

        f.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Replaces the encrypted file with an encryption of the chosen file, then runs a full Open,
    ''' which decrypts it again. The previous encrypted bytes are held in memory, and if encryption
    ''' or Open fails they are written back and reopened. In that case the result is still False.
    ''' </summary>
    Private Function UserLanguageFileImportDefaultFile(ByVal m_lang_default_file As String) As Boolean

        User_Language_Close()

        Dim old_enc As Byte() = Nothing
        If IO.File.Exists(m_lang_xls_enc_file) Then
            Try
                old_enc = IO.File.ReadAllBytes(m_lang_xls_enc_file)
                IO.File.Delete(m_lang_xls_enc_file)
            Catch ex As Exception
                Return False
            End Try
        End If

        Dim ok As Boolean = False
        Try
            CryptEngine.Compress_Encrypt_File_To_File(m_lang_default_file, m_lang_xls_enc_file)
            ok = Open()
        Catch ex As Exception
            ok = False
        End Try

        If Not ok Then
            User_Language_Close()
            If old_enc IsNot Nothing Then
                Try
                    IO.File.WriteAllBytes(m_lang_xls_enc_file, old_enc)
                    Open()
                Catch ex As Exception
                End Try
            End If
            Return False
        End If

        m_Modified = False
        Return True

    End Function

    ''' <summary>
    ''' A cell holding only LANGUAGE_XLS_WARNING (after trimming, compared in upper case) counts as
    ''' empty. Otherwise each ETICHETTA_SOSTITUZIONE marker becomes STRINGA_SEPARATRICE, so "A*X*B"
    ''' yields A, the separator, then B.
    ''' </summary>
    Private Function CleanDBString(ByVal s As String) As String

        If s.Trim.ToUpper = LANGUAGE_XLS_WARNING Then Return ""

        s = s.Replace(ETICHETTA_SOSTITUZIONE, STRINGA_SEPARATRICE)

        Return s

    End Function

    ''' <summary>
    ''' Returns the key itself when lookups are disabled or the developer language is active. If the
    ''' key has no row or the column is missing, the read returns the key, which is non-empty, so
    ''' the key comes back too. An empty cell in the current language falls through to the fallback
    ''' language, and then to the key.
    ''' </summary>
    Private Function CleanDB_TextWithDefault(ByVal nome As String, ByVal col_name As String) As String

        If Not m_enabled Then Return nome

        If m_dev_language_tag = DEVELOPER_LANGUAGE_TAG Then Return nome

        Dim temp As String = UserLanguageFileReadDatabaseText(nome, col_name, DB_COL_PREFISSO_TESTO, m_dev_language_tag)

        If temp.Trim.Length > 0 Then Return CleanDBString(temp)

        If m_dev_language_tag = m_fallback_language Then Return nome

        temp = UserLanguageFileReadDatabaseText(nome, col_name, DB_COL_PREFISSO_TESTO, m_fallback_language)

        If temp.Trim.Length > 0 Then Return CleanDBString(temp)

        Return nome

    End Function

    ''' <summary>
    ''' Same order as the text lookup, but every miss yields an empty string, so a caller can tell
    ''' that no comment exists.
    ''' </summary>
    Private Function CleanDB_TextNoDefault(ByVal nome As String, ByVal col_name As String) As String

        If Not m_enabled Then Return ""

        If m_dev_language_tag = DEVELOPER_LANGUAGE_TAG Then Return ""

        Dim temp As String = UserLanguageFileReadDatabaseCommento(nome, col_name, DB_COL_PREFISSO_COMMENTO, m_dev_language_tag)

        If temp.Trim.Length > 0 Then Return CleanDBString(temp)

        If m_dev_language_tag = m_fallback_language Then Return ""

        temp = UserLanguageFileReadDatabaseCommento(nome, col_name, DB_COL_PREFISSO_COMMENTO, m_fallback_language)

        If temp.Trim.Length > 0 Then Return CleanDBString(temp)

        Return ""

    End Function

    ''' <summary>
    ''' These public getters differ only in the sheet searched; the text versions fall back to the
    ''' key, and the Commento versions fall back to an empty string.
    ''' </summary>
    Public Function GetText_TableLabel(ByVal nome As String) As String
        Return CleanDB_TextWithDefault(nome, DB_COL_TABELLE_TESTO)
    End Function

    Public Function GetText_ComboItem(ByVal nome As String) As String
        Return CleanDB_TextWithDefault(nome, DB_COL_COMBO_TESTO)
    End Function

    Public Function GetText_MainText(ByVal nome As String) As String
        Return CleanDB_TextWithDefault(nome, DB_COL_TESTO)
    End Function

    Public Function GetText_TableLabel_Commento(ByVal nome As String) As String
        Return CleanDB_TextNoDefault(nome, DB_COL_TABELLE_TESTO)
    End Function
    Public Function GetText_ComboItem_Commento(ByVal nome As String) As String
        Return CleanDB_TextNoDefault(nome, DB_COL_COMBO_TESTO)
    End Function
    Public Function GetText_MainText_Commento(ByVal nome As String) As String
        Return CleanDB_TextNoDefault(nome, DB_COL_TESTO)
    End Function
    ''' <summary>
    ''' Only converters in ASAP2_index mode are used. Each non-empty verbal text id that is not
    ''' already a key in the combo sheet gets a new row holding only the key.
    ''' </summary>
    Public Sub PopulateDbTableFromConverterList(ByRef converters As tag_ConverterList)

        If Not m_enabled Then Exit Sub

        Dim sheet_name As String = DB_COL_COMBO_TESTO

        For Each convertitore As tag_Converter In converters.Items

            Select Case convertitore.CurrentMode
                Case tag_Converter.Mode.ASAP2_index

                    For Each lingua As String In convertitore.VerbalTextIds

                        If lingua.Length = 0 OrElse UserLanguageFileFindText(lingua, sheet_name) Then Continue For

                        UserLanguageFileInsertText(lingua, sheet_name)

                    Next

            End Select

        Next

    End Sub

    ''' <summary>
    ''' A row whose first cell is Nothing throws on Trim and is skipped. Keys already present,
    ''' compared ignoring case, are not added again.
    ''' </summary>
    Public Sub PopulateDbTableFromDataRow(ByRef d As DataGridView)

        If Not m_enabled Then Exit Sub

        Dim sheet_name As String = DB_COL_TABELLE_TESTO

        For Each row As DataGridViewRow In d.Rows

            Dim nome As String = row.Cells(0).Value

            Try
                nome = nome.Trim

            Catch ex As Exception
                Continue For
            End Try

            Try
                If nome.Length > 0 AndAlso Not UserLanguageFileFindText(nome, sheet_name) Then UserLanguageFileInsertText(nome, sheet_name)
            Catch ex As Exception
                MsgBox(LANGUAGE_XLS_ERR1 & ex.Message, MsgBoxStyle.Critical, m_software_msgbox_title)
            End Try

        Next

    End Sub

    Public Sub PopulateDbTableFromBlueList(ByRef list As tag_CONTROLLO_BLUE_List)

        If Not m_enabled Then Exit Sub

        ' Once the user answers Yes to all, later duplicates are no longer asked about and are
        ' overwritten. No keeps the existing texts of this one row. Cancel stops the whole import,
        ' but rows already written stay in the workbook.
        Dim skip_all As Boolean = False
        ' ripeti starts True, so new keys and keys whose default-language text is empty are
        ' written without asking; only No clears it.
        Dim sheet_name As String = DB_COL_TABELLE_TESTO

        For Each c_blu As tag_CONTROLLO_BLUE In list.Items

            ' Column 1 of the source supplies the key.
            Dim cb As String = c_blu.text(1)

            Try
                cb = cb.Trim

                If cb.Length > 0 Then

                    Dim ripeti As Boolean = True
                    If Not UserLanguageFileFindText(cb, sheet_name) Then
                        UserLanguageFileInsertText(cb, sheet_name)

                    ElseIf Not skip_all AndAlso UserLanguageFileReadDatabaseText(cb, sheet_name, DB_COL_PREFISSO_TESTO, LANGUAGE_XLS_DEFAULT).Trim.Length > 0 Then

                        Dim riga_db As String = ""
                        riga_db &= LANGUAGE_XLS_ERR3_1 & cb & LANGUAGE_XLS_ERR3_2
                        riga_db &= LANGUAGE_DIALOG_FORM
                        riga_db &= LANGUAGE_XLS_ERR3_3 & UserLanguageFileReadDatabaseText(cb, sheet_name, DB_COL_PREFISSO_TESTO, LANGUAGE_XLS_DEFAULT) & STRINGA_SEPARATRICE
                        riga_db &= LANGUAGE_XLS_ERR3_4 & c_blu.text(DB_COL_BLUE_TESTO)

                        Dim a As New DialogBoxMemory(riga_db, LANGUAGE_XLS_ERR3_5)

                        a.ShowDialog()
                        Select Case a.DialogResult
                            Case DialogBoxMemory.Result.YesToAll
                                skip_all = True

                            Case DialogBoxMemory.Result.No
                                ripeti = False

                            Case DialogBoxMemory.Result.Cancel
                                Exit Sub
                        End Select

                    End If

                    If ripeti Then
                        ' Text and comment columns are filled separately, each from its own block
                        ' of fourteen consecutive source columns.
                        PopulateDbTable_SetLanguages_with_Default_Text(cb, sheet_name, DB_COL_PREFISSO_TESTO_SEP, c_blu, DB_COL_BLUE_TESTO)
                        PopulateDbTable_SetLanguages_with_Default_Text(cb, sheet_name, DB_COL_PREFISSO_COMMENTO_SEP, c_blu, DB_COL_BLUE_COMMENTO)
                    End If

                End If

            Catch ex As Exception
                MsgBox(LANGUAGE_XLS_ERR1 & ex.Message, MsgBoxStyle.Critical, m_software_msgbox_title)
            End Try

        Next

    End Sub

    Private Sub PopulateDbTable_SetLanguages_Row(ByVal row_index As Integer, ByVal sheet_name As String, ByVal col_name As String, ByVal c_blu As tag_CONTROLLO_BLUE, ByVal col As Integer)
        Throw New SystemException("XLS bug fix")
    End Sub

    ''' <summary>
    ''' Writes one cell per col_index entry into the key's row: header col_name &amp; col_index(y)
    ''' receives c_blu.text(col + y). With col = 3, source columns 3 to 16 are read. Headers absent
    ''' from col_index_list are skipped without notice, and so is a key with no row.
    ''' </summary>
    Private Sub PopulateDbTable_SetLanguages_with_Default_Text(ByVal nome As String, ByVal sheet_name As String, ByVal col_name As String, ByVal c_blu As tag_CONTROLLO_BLUE, ByVal col As Integer)

        For y As Integer = 0 To col_index.Length - 1
            UserLanguageFileSetDatabaseText(nome, sheet_name, col_name & col_index(y), c_blu.text(col + y))
        Next

    End Sub

    ''' <summary>
    ''' Same mapping as the overload above, for the other source type.
    ''' </summary>
    Private Sub PopulateDbTable_SetLanguages_with_Default_Text(ByVal nome As String, ByVal sheet_name As String, ByVal col_name As String, ByVal c_blu As tag_BLUE_tab, ByVal col As Integer)

        For y As Integer = 0 To col_index.Length - 1
            UserLanguageFileSetDatabaseText(nome, sheet_name, col_name & col_index(y), c_blu.text(col + y))
        Next

    End Sub

    ''' <summary>
    ''' Maps a source id to an existing key by searching the ASAP2_INDEX text column of the combo
    ''' sheet; no match gives an empty string.
    ''' </summary>
    Private Function CleanImportString(ByVal s As String) As String
        Return UserLanguageFileReadIndexText(s)
    End Function

    ''' <summary>
    ''' Reuses the existing key when the source id already maps to one starting with the prefix.
    ''' Otherwise it builds prefix &amp; id and makes it unique, inserts the row, and fills texts
    ''' from source column 3 onwards.
    ''' </summary>
    Public Function ImportConverterPannelloTextsFromBlue(ByVal c_blu As tag_BLUE_tab) As String

        Dim pv_name As String = PANNELLO_ING_PV

        If Not m_enabled Then Return ""

        Dim z As String = c_blu.text(BLUE_ID).Trim

        Dim cb As String = CleanImportString(z)

        If cb <> "" AndAlso cb.StartsWith(pv_name) Then Return cb

        Dim sheet_name As String = DB_COL_COMBO_TESTO
        Dim i As Integer = 0

        Dim cb_n As String = pv_name & z

        ' Each collision appends a further suffix to the name as it stands, so after two
        ' collisions the key is prefix & id, then separator & "01", then separator & "02".
        Do While UserLanguageFileFindText(cb_n, sheet_name)
            i += 1
            cb_n = cb_n & ETICHETTA_SEPARAZIONE_INDICE & i.ToString("00")
        Loop

        UserLanguageFileInsertText(cb_n, sheet_name)
        PopulateDbTable_SetLanguages_with_Default_Text(cb_n, sheet_name, DB_COL_PREFISSO_TESTO_SEP, c_blu, 3)
        Return cb_n

    End Function

    ''' <summary>
    ''' Unknown mode values throw, so callers must pass one of the three names.
    ''' </summary>
    Public Function ImportConverterFromBlue(ByVal c_blu As tag_CONTROLLO_BLUE, ByVal mode As String) As String

        Select Case mode

            Case BUSSOLA_COMBO_NAME
                Return ImportConverterComboTextsFromBlue(c_blu)

            Case BUSSOLA_ERRORI_NAME
                Return ImportConverterErroriTextsFromBlue(c_blu)

            Case BUSSOLA_AZIONI_NAME
                Return ImportConverterAzioniTextsFromBlue(c_blu)

            Case Else
                Throw New Exception(BUSSOLA_DEVELOPER_ERROR_NO_MODE)

        End Select

    End Function


    ''' <summary>
    ''' Like the panel import, except that ETICHETTA_SEPARAZIONE_INDICE_BLUE in the id is replaced
    ''' by ETICHETTA_SEPARAZIONE_INDICE before the key is built.
    ''' </summary>
    Public Function ImportConverterComboTextsFromBlue(ByVal c_blu As tag_CONTROLLO_BLUE) As String

        Dim pv_name As String = BUSSOLA_COMBO_PV

        If Not m_enabled Then Return ""

        Dim z As String = c_blu.text(BUSSOLA_COMBO_BLUE_COL).Trim

        Dim cb As String = CleanImportString(z)

        If cb <> "" AndAlso cb.StartsWith(pv_name) Then Return cb

        Dim sheet_name As String = DB_COL_COMBO_TESTO
        Dim i As Integer = 0

        Dim cb_n As String = pv_name & z.Replace(ETICHETTA_SEPARAZIONE_INDICE_BLUE, ETICHETTA_SEPARAZIONE_INDICE)

        Do While UserLanguageFileFindText(cb_n, sheet_name)
            i += 1
            cb_n = cb_n & ETICHETTA_SEPARAZIONE_INDICE & i.ToString("00")
        Loop

        UserLanguageFileInsertText(cb_n, sheet_name)
        PopulateDbTable_SetLanguages_with_Default_Text(cb_n, sheet_name, DB_COL_PREFISSO_TESTO_SEP, c_blu, DB_COL_BLUE_DESC_E)
        Return cb_n

    End Function

    ''' <summary>
    ''' Same flow as the combo import, with its own prefix, id column and first text column.
    ''' </summary>
    Public Function ImportConverterErroriTextsFromBlue(ByVal c_blu As tag_CONTROLLO_BLUE) As String

        Dim pv_name As String = BUSSOLA_ERRORI_PV

        If Not m_enabled Then Return ""

        Dim z As String = c_blu.text(BUSSOLA_ERRORI_BLUE_COL).Trim

        Dim cb As String = CleanImportString(z)

        If cb <> "" AndAlso cb.StartsWith(pv_name) Then Return cb

        Dim sheet_name As String = DB_COL_COMBO_TESTO
        Dim i As Integer = 0

        Dim cb_n As String = pv_name & z.Replace(ETICHETTA_SEPARAZIONE_INDICE_BLUE, ETICHETTA_SEPARAZIONE_INDICE)

        Do While UserLanguageFileFindText(cb_n, sheet_name)
            i += 1
            cb_n = cb_n & ETICHETTA_SEPARAZIONE_INDICE & i.ToString("00")
        Loop

        UserLanguageFileInsertText(cb_n, sheet_name)
        PopulateDbTable_SetLanguages_with_Default_Text(cb_n, sheet_name, DB_COL_PREFISSO_TESTO_SEP, c_blu, DB_COL_BLUE_DESC_Z)
        Return cb_n

    End Function
    ''' <summary>
    ''' Same flow as the combo import, with its own prefix, id column and first text column.
    ''' </summary>
    Public Function ImportConverterAzioniTextsFromBlue(ByVal c_blu As tag_CONTROLLO_BLUE) As String

        Dim pv_name As String = BUSSOLA_AZIONI_PV

        If Not m_enabled Then Return ""

        Dim z As String = c_blu.text(BUSSOLA_AZIONI_BLUE_COL).Trim

        Dim cb As String = CleanImportString(z)

        If cb <> "" AndAlso cb.StartsWith(pv_name) Then Return cb

        Dim sheet_name As String = DB_COL_COMBO_TESTO
        Dim i As Integer = 0

        Dim cb_n As String = pv_name & z.Replace(ETICHETTA_SEPARAZIONE_INDICE_BLUE, ETICHETTA_SEPARAZIONE_INDICE)

        Do While UserLanguageFileFindText(cb_n, sheet_name)
            i += 1
            cb_n = cb_n & ETICHETTA_SEPARAZIONE_INDICE & i.ToString("00")
        Loop

        UserLanguageFileInsertText(cb_n, sheet_name)
        PopulateDbTable_SetLanguages_with_Default_Text(cb_n, sheet_name, DB_COL_PREFISSO_TESTO_SEP, c_blu, DB_COL_BLUE_DESC_AE)
        Return cb_n

    End Function


    ''' <summary>
    ''' Returns the column-0 key of the first row whose ASAP2_INDEX text equals nome, ignoring case.
    ''' </summary>
    Private Function UserLanguageFileReadIndexText(ByVal nome As String) As String

        Dim sheet_name As String = DB_COL_COMBO_TESTO

        Dim row_index As Integer = UserLanguageFileFindRowByLanguage(nome, ASAP2_INDEX, sheet_name)

        If row_index = -1 Then Return ""

        Dim rw As Row = wb.Item(sheet_name).Item(row_index)
        If rw.Item(0).IsEmpty Then Return ""
        Return rw.Item(0).Value.ToString()
    End Function

    ''' <summary>
    ''' Rows start at 1 because row 0 holds the headers. Keys are compared ignoring case, and the
    ''' first match wins.
    ''' </summary>
    Private Function UserLanguageFileFindRowValue(ByVal valore As String, ByVal sheet_name As String) As Integer

        Dim s As Worksheet = wb.Item(sheet_name)

        For i As Integer = 1 To s.RowCount - 1

            If UserLanguageFileIsInRow(s.Item(i), valore) Then
                Return i
            End If

        Next

        s = Nothing

        Return -1

    End Function

    ''' <summary>
    ''' Returns -1 when the language has no column in col_index_list, without scanning any rows.
    ''' </summary>
    Private Function UserLanguageFileFindRowByLanguage(ByVal nome As String, ByVal language As String, ByVal sheet_name As String) As Integer

        Dim col_name As String = DB_COL_PREFISSO_TESTO_SEP & language
        Dim col_i As Integer = col_index_list.IndexOf(col_name)

        If col_i = -1 Then Return -1

        Dim s As Worksheet = wb.Item(sheet_name)

        For i As Integer = 1 To s.RowCount - 1

            If UserLanguageFileNewIsInRow(s.Item(i), nome, col_i) Then
                Return i
            End If

        Next

        s = Nothing

        Return -1

    End Function

    ''' <summary>
    ''' A missing row or column returns the key itself. An empty cell, or a value that cannot be
    ''' read, returns "".
    ''' </summary>
    Private Function UserLanguageFileReadDatabaseText(ByVal nome As String, ByVal sheet_name As String, ByVal col_prefix As String, ByVal language As String) As String

        Dim sheet As Worksheet = wb.Item(sheet_name)
        Dim row_index As Integer = UserLanguageFileFindRowValue(nome, sheet_name)

        If row_index = -1 Then Return nome

        Dim col_name As String = col_prefix & ETICHETTA_SEPARAZIONE_INDICE & language
        Dim col_i As Integer = col_index_list.IndexOf(col_name)

        If col_i = -1 Then Return nome

        If sheet.Item(col_i, row_index).IsEmpty Then
            Return ""
        Else
            Try
                Return sheet.Item(col_i, row_index).Value.ToString()
            Catch ex As Exception
                Return ""
            End Try
        End If

    End Function

    ''' <summary>
    ''' Same lookup as UserLanguageFileReadDatabaseText, but every miss returns "".
    ''' </summary>
    Private Function UserLanguageFileReadDatabaseCommento(ByVal nome As String, ByVal sheet_name As String, ByVal col_prefix As String, ByVal language As String) As String

        Dim sheet As Worksheet = wb.Item(sheet_name)
        Dim row_index As Integer = UserLanguageFileFindRowValue(nome, sheet_name)

        If row_index = -1 Then Return ""

        Dim col_name As String = col_prefix & ETICHETTA_SEPARAZIONE_INDICE & language
        Dim col_i As Integer = col_index_list.IndexOf(col_name)

        If col_i = -1 Then Return ""

        If sheet.Item(col_i, row_index).IsEmpty Then
            Return ""
        Else
            Try
                Return sheet.Item(col_i, row_index).Value.ToString()
            Catch ex As Exception
                Return ""
            End Try
        End If

    End Function

    Private Function UserLanguageFileCountText(ByVal nome As String, ByVal sheet_name As String) As Integer

        Dim count As Integer = 0
        Dim s As Worksheet = wb.Item(sheet_name)

        For i As Integer = 1 To s.RowCount - 1

            If UserLanguageFileIsInRow(s.Item(i), nome) Then count += 1

        Next

        s = Nothing

        Return count
    End Function

    ''' <summary>
    ''' True as soon as any data row has nome in column 0, ignoring case.
    ''' </summary>
    Private Function UserLanguageFileFindText(ByVal nome As String, ByVal sheet_name As String) As Boolean

        Dim s As Worksheet = wb.Item(sheet_name)

        For i As Integer = 1 To s.RowCount - 1

            If UserLanguageFileIsInRow(s.Item(i), nome) Then
                Return True
            End If

        Next

        s = Nothing

        Return False
    End Function

    ''' <summary>
    ''' Empty cells and Nothing values never match. Both sides are lower-cased before comparing, so
    ''' "Abc" matches "aBC".
    ''' </summary>
    Private Function UserLanguageFileNewIsInRow(ByVal row_index As Row, ByVal cell_value As String, ByVal cell_index As Integer) As Boolean

        If row_index.Item(cell_index).IsEmpty Then
            Return False
        Else
            If row_index.Item(cell_index).Value IsNot Nothing Then

                If row_index.Item(cell_index).Value.ToString.ToLower = cell_value.ToLower Then Return True

            End If
        End If

        Return False
    End Function

    Private Function UserLanguageFileIsInRow(ByVal row_index As Row, ByVal cell_value As String) As Boolean
        Return UserLanguageFileNewIsInRow(row_index, cell_value, 0)
    End Function

    ''' <summary>
    ''' Appends a row with the key in column 0 and an empty string in column 1. A failure while
    ''' adding is ignored, but m_Modified is still set.
    ''' </summary>
    Private Sub UserLanguageFileInsertText(ByVal nome As String, ByVal sheet_name As String)

        Try
            Dim rw As Row = wb.Item(sheet_name).AddRow

            rw.Item(0).Value = nome
            rw.Item(1).Value = ""

        Catch ex As Exception

        End Try

        m_Modified = True

    End Sub

    ''' <summary>
    ''' A header name not in col_index_list leaves the workbook and m_Modified unchanged.
    ''' </summary>
    Private Sub UserLanguageFileWriteText(ByVal row_index As Integer, ByVal sheet_name As String, ByVal col_name As String, ByVal s As String)

        Dim col_index_i As Integer = col_index_list.IndexOf(col_name)

        If col_index_i = -1 Then Exit Sub

        ' valore lingua
        wb.Item(sheet_name).Item(col_index_i, row_index).Value = s

        m_Modified = True

    End Sub

    ''' <summary>
    ''' Writes only into an existing row; an unknown key is ignored.
    ''' </summary>
    Private Sub UserLanguageFileSetDatabaseText(ByVal nome As String, ByVal sheet_name As String, ByVal col_name As String, ByVal s As String)

        Dim row_index As Integer = UserLanguageFileFindRowValue(nome, sheet_name)

        If row_index = -1 Then Exit Sub

        UserLanguageFileWriteText(row_index, sheet_name, col_name, s)

    End Sub

    ''' <summary>
    ''' A header cell whose value cannot be read is stored as LANGUAGE_XLS_EMPTY_COLUMN, so list
    ''' indices stay equal to column positions.
    ''' </summary>
    Private Sub UserLanguageFileOpen_SetColumns()

        col_index_list.Clear()

        Dim rw As Row = sheet_tabelle.Item(0)

        For i As Integer = 0 To sheet_tabelle.ColumnCount - 1

            Dim cell As Cell = rw.Item(i)

            Try
                col_index_list.Add(cell.Value.ToString().Trim())
            Catch ex As Exception
                col_index_list.Add(LANGUAGE_XLS_EMPTY_COLUMN)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' The stream is closed in Finally even when the import throws. Any error shows a message and
    ''' leaves lookups disabled.
    ''' </summary>
    Private Function User_Language_Open() As Boolean

        Try
            Dim fileStream As System.IO.FileStream = System.IO.File.OpenRead(m_lang_xls_file)
            Try
                Me.wb = ExcelXmlWorkbook.Import(fileStream)
            Finally
                fileStream.Close()
                fileStream.Dispose()
            End Try

            If wb Is Nothing Then
                m_enabled = False
                Return False
            End If

            ' Sheets are taken by name; sheet_it lists the languages and sheet_tabelle supplies
            ' the headers.
            sheet_it = wb.Item(DB_COL_IT)

            sheet_tabelle = wb.Item(DB_COL_TABELLE_TESTO)

            sheet_language = wb.Item(DB_COL_TESTO)

            sheet_combo = wb.Item(DB_COL_COMBO_TESTO)

        Catch ex As Exception
            MsgBox(LANGUAGE_XLS_ERR1 & ex.Message, MsgBoxStyle.Critical, m_software_msgbox_title)
            m_enabled = False
            Return False
        End Try

        m_enabled = True
        Return True
    End Function

    Private Sub User_Language_Close()
        If m_enabled Then
            m_enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Tries the language saved in user settings first and then the fallback. If neither is listed,
    ''' Open fails and the current tag stays empty.
    ''' </summary>
    Private Function User_Language_Read_Lang_List() As Boolean

        Me.m_dev_language_tag = ""

        Dim s As String = m_user_settings.Load_Language

        If s = "" Or User_Language_Read_Lang_List_Check_Field_Is_This_Lang(s) = False Then

            s = m_fallback_language

            If s = "" Or User_Language_Read_Lang_List_Check_Field_Is_This_Lang(s) = False Then
                Return False
            End If

        End If

        m_dev_language_tag = s

        Return True
    End Function

    ''' <summary>
    ''' The developer tag is accepted only when the developer flag was given. Other tags must equal
    ''' column 0 of a data row of the language sheet exactly, with case counting.
    ''' </summary>
    Private Function User_Language_Read_Lang_List_Check_Field_Is_This_Lang(ByVal s As String) As Boolean

        If s = DEVELOPER_LANGUAGE_TAG And m_developer_flag Then Return True

        If s.Trim.Length = 0 Then Return False

        For i As Integer = 1 To sheet_it.RowCount - 1

            If sheet_it.Item(i).Item(0).Value.ToString = s Then Return True

        Next

        Return False
    End Function

    Private Function User_Language_ReadLanguageList_Columns_Total() As Integer

        Return sheet_it.RowCount - 1
    End Function

    ''' <summary>
    ''' The developer entry, when present, comes first. Rows with no column-2 description are
    ''' skipped. The image key is column 3 plus STRINGA_SUFFISSO_HASH, and the tag is column 0. The
    ''' array grows by one element per entry.
    ''' </summary>
    Private Sub UserLanguageFileOpen_SetLanguages()

        Dim num_lang As Integer = 0

        If m_developer_flag Then

            ReDim Preserve Me.m_lang_list(num_lang)

            m_lang_list(num_lang).DescriptionText = DEVELOPER_LANGUAGE_TEXT
            m_lang_list(num_lang).ImageKey = DEVELOPER_LANGUAGE_IMAGE
            m_lang_list(num_lang).LanguageTag = DEVELOPER_LANGUAGE_TAG

            num_lang += 1

        End If

        For i As Integer = 1 To sheet_it.RowCount - 1

            Dim rw As Row = sheet_it.Item(i)

            If rw.Item(2).Value Is Nothing Then Continue For

            ReDim Preserve Me.m_lang_list(num_lang)

            m_lang_list(num_lang).DescriptionText = rw.Item(2).Value.ToString.Trim
            m_lang_list(num_lang).ImageKey = rw.Item(3).Value.ToString.Trim & STRINGA_SUFFISSO_HASH
            m_lang_list(num_lang).LanguageTag = rw.Item(0).Value.ToString.Trim

            num_lang += 1

        Next

        m_num_lang = num_lang

    End Sub

    ''' <summary>
    ''' Items are added in the same order as m_lang_list, which lets the click handler match menu
    ''' positions to list indices. Items outside a non-empty subset are hidden but stay in the menu.
    ''' </summary>
    Private Sub UserLanguageFileOpen_SetToolButtonMenu()

        Dim menu As New ToolStripDropDownMenu
        Dim selected As Integer = -1

        For i As Integer = 0 To m_num_lang - 1

            Dim item As New ToolStripMenuItem(m_lang_list(i).DescriptionText, m_imagelist.Images.Item(m_lang_list(i).ImageKey), New EventHandler(AddressOf UserLanguageFileOpen_SetToolButtonMenuItemClick))

            If m_lang_list(i).LanguageTag = m_dev_language_tag Then
                item.Checked = True
                selected = i
            Else
                item.Checked = False
            End If

            item.CheckOnClick = True
            item.ImageScaling = ToolStripItemImageScaling.None

            If m_subset_language.Count > 0 AndAlso m_subset_language.IndexOf(m_lang_list(i).LanguageTag) = -1 Then
                item.Visible = False
            End If

            menu.Items.Add(item)

        Next

        m_toolbutton.DropDown = menu

        ' The button image changes only when the current tag matches a listed language.
        If selected >= 0 Then m_toolbutton.Image = m_imagelist.Images.Item(m_lang_list(selected).ImageKey)

        m_toolbutton.Visible = True

    End Sub

    ''' <summary>
    ''' The menu item's ToString gives its text, so the language is found by its description. The
    ''' choice is saved to user settings, only the clicked position stays checked, and texts are
    ''' refreshed.
    ''' </summary>
    Private Sub UserLanguageFileOpen_SetToolButtonMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim testo As String = sender.ToString

        Dim index As Integer = UserLanguageFileFindLanguageIndex(testo)

        If index < 0 Then Exit Sub

        m_dev_language_tag = m_lang_list(index).LanguageTag
        m_user_settings.Save_Language(m_dev_language_tag)

        m_toolbutton.Image = m_imagelist.Images.Item(m_lang_list(index).ImageKey)

        Dim menu As ToolStripDropDownMenu = CType(m_toolbutton.DropDown, ToolStripDropDownMenu)

        For i As Integer = 0 To menu.Items.Count - 1
            CType(menu.Items(i), ToolStripMenuItem).Checked = (i = index)
        Next

        m_delegate_default_text()

    End Sub

    ''' <summary>
    ''' Returns the first entry whose description equals the text exactly, or -1 when none does.
    ''' </summary>
    Private Function UserLanguageFileFindLanguageIndex(ByVal testo As String) As Integer

        Dim result As Integer = -1

        For i As Integer = 0 To m_lang_list.Length - 1

            If m_lang_list(i).DescriptionText = testo Then
                Return i
            End If

        Next

        Return result
    End Function

    Public Delegate Sub DelegateDefaultText()

    ''' <summary>
    ''' One menu entry: the shown name, the image-list key and the tag that selects the text
    ''' columns.
    ''' </summary>
    Private Structure LanguageDescriptor
        Public DescriptionText As String
        Public ImageKey As String
        Public LanguageTag As String
    End Structure

    Private Enum LanguageColumn As Integer
        Descrizione = 0
        Codice = 1
        Menu = 2
        Immagine = 3
    End Enum

End Class
