Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Classe per gestione aggiornamenti firmware delle centraline
''' </summary>
''' <remarks></remarks>
Public Class EcuUpdateManager
    ''' <summary>
    ''' nome della tabella archvio nella dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TABLE_ARCHIVE As String = "TABLE_ARCHIVE"
    ''' <summary>
    ''' nome della tabella dei software nella dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TABLE_SOFTWARE As String = "TABLE_SOFTWARE"
    ''' <summary>
    ''' colonne della tabella archivio
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ArchiveSectionColumns
        ''' <summary>
        ''' Order matters: Item reads archive columns by position using these values. The names are
        ''' also the dataset column names.
        ''' </summary>
        UtcDateCreation
        UtcDateModification
        Rev
        Note
    End Enum
    ''' <summary>
    ''' colonne della tabella software
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SoftwareSectionColumns
        ''' <summary>
        ''' The order sets the grid column index, the m_cols index and the position used by
        ''' ImportGridSoftwareRows and GetGroupNames. The names are the dataset column names. Binary
        ''' must stay last, because AutoSizeColumns skips the last column.
        ''' </summary>
        FileName = 0
        SoftwareName
        CalibName
        Hardware
        ResetDiagOffset
        NameCalibOffset
        NameCalibLength
        [Group]
        Rev
        ResetEEflag
        [DateTime]
        Crc32
        Binary
    End Enum


#Region " CLASSE PER LA GESTIONE DEL DATA GRID "
    ''' <summary>
    ''' Classe per semplificare l'utilizzo del data grid
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class GridHelper


        ''' <summary>
        ''' classe contenitore delle proprieta delle colonne del data grid
        ''' </summary>
        ''' <remarks></remarks>
        Public Class ColumnProp
            Public Text As String
            Public SortMode As DataGridViewColumnSortMode
            Public Alignment As DataGridViewContentAlignment
            Public IsReadOnly As Boolean = False
            Public IsVisible As Boolean = True

            ''' <summary>
            ''' costruttore classe contenitore delle proprieta delle colonne
            ''' </summary>
            ''' <param name="p_text">testo intestazione colonna</param>
            ''' <remarks></remarks>
            Public Sub New(ByVal p_text As String)
                Text = p_text
                Alignment = DataGridViewContentAlignment.MiddleLeft
                SortMode = DataGridViewColumnSortMode.Automatic
            End Sub
        End Class
        ''' <summary>
        ''' list delle colonne memorizzate
        ''' </summary>
        ''' <remarks></remarks>
        Public Class ColumnPropCollection
            Inherits List(Of ColumnProp)

            Public Sub New()
                MyBase.New()
            End Sub
        End Class

        ''' <summary>
        ''' collection delle colonne
        ''' </summary>
        ''' <remarks></remarks>
        Private m_cols As ColumnPropCollection = New ColumnPropCollection


        ''' <summary>
        ''' griglia corrente
        ''' </summary>
        ''' <remarks></remarks>
        Dim WithEvents _g As System.Windows.Forms.DataGridView

        ''' <summary>
        ''' costruttore della classe
        ''' </summary>
        ''' <param name="g">returna la griglia da gestire</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef g As System.Windows.Forms.DataGridView)
            ' imposta griglia corrente
            Me._g = g
            ' aggiunge tutte le colonne canoniche alla collection
            For Each match As String In [Enum].GetNames(GetType(SoftwareSectionColumns))
                ' The list is filled in enum order, so m_cols(SoftwareSectionColumns.X) below and
                ' m_cols(i) in AddRow and AddRows hit the right column.
                m_cols.Add(New ColumnProp(match))
            Next

            m_cols(SoftwareSectionColumns.ResetDiagOffset).Alignment = DataGridViewContentAlignment.MiddleCenter
            m_cols(SoftwareSectionColumns.NameCalibOffset).Alignment = DataGridViewContentAlignment.MiddleCenter
            m_cols(SoftwareSectionColumns.NameCalibLength).Alignment = DataGridViewContentAlignment.MiddleCenter
            m_cols(SoftwareSectionColumns.Rev).Alignment = DataGridViewContentAlignment.MiddleCenter
            m_cols(SoftwareSectionColumns.ResetEEflag).Alignment = DataGridViewContentAlignment.MiddleRight
            m_cols(SoftwareSectionColumns.Crc32).Alignment = DataGridViewContentAlignment.MiddleCenter

            ' setta l'ordinamento
            m_cols(SoftwareSectionColumns.ResetDiagOffset).SortMode = DataGridViewColumnSortMode.NotSortable
            m_cols(SoftwareSectionColumns.NameCalibOffset).SortMode = DataGridViewColumnSortMode.NotSortable
            m_cols(SoftwareSectionColumns.NameCalibLength).SortMode = DataGridViewColumnSortMode.NotSortable
            m_cols(SoftwareSectionColumns.ResetEEflag).SortMode = DataGridViewColumnSortMode.NotSortable
            m_cols(SoftwareSectionColumns.Crc32).SortMode = DataGridViewColumnSortMode.NotSortable

            m_cols(SoftwareSectionColumns.Binary).SortMode = DataGridViewColumnSortMode.NotSortable
            ' setta la proprieta' di sola lettura alle colonne
            m_cols(SoftwareSectionColumns.FileName).IsReadOnly = True
            m_cols(SoftwareSectionColumns.DateTime).IsReadOnly = True
            m_cols(SoftwareSectionColumns.Crc32).IsReadOnly = True
            m_cols(SoftwareSectionColumns.Binary).IsReadOnly = True
            ' setta la proprieta visibile
            m_cols(SoftwareSectionColumns.Binary).IsVisible = False
        End Sub

#Region " SOFTWARE "



        ''' <summary>
        ''' gestione evento click header colonna
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles _g.ColumnHeaderMouseClick
            ' ordina la tabella per la colonna selezionata
            SortByColumn(e.ColumnIndex, False)
        End Sub


        ''' <summary>
        ''' colora i gruppi e le hardware in righe intervallate da un bianco azzurro 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetColorsByGroupAndHardware(ByVal is_hardware As Boolean)
            ' leva colorazione
            If (is_hardware) Then
                Dim bg As Color
                Dim text As String = ""
                Dim toggle As Integer = 0
                For Each row As DataGridViewRow In _g.Rows

                    ' Nothing values concatenate as empty text. The key always contains "_", so it
                    ' never equals the initial "", and the first row always opens a LightYellow
                    ' band.
                    Dim test_text As String = row.Cells(SoftwareSectionColumns.Hardware).Value & "_" & row.Cells(SoftwareSectionColumns.Group).Value
                    If ((Not text.Equals(test_text))) Then
                        text = test_text
                        If (toggle = 0) Then
                            toggle = 1
                            bg = Color.LightYellow
                        Else
                            toggle = 0
                            bg = Color.Azure
                        End If
                    End If
                    ' bg keeps the previous color while the key repeats. Rows must be sorted by
                    ' Hardware and Group for each pair to form one band.
                    row.Cells(SoftwareSectionColumns.Hardware).Style.BackColor = bg
                    row.Cells(SoftwareSectionColumns.Group).Style.BackColor = bg
                    row.Cells(SoftwareSectionColumns.Rev).Style.BackColor = bg
                Next
            Else

                For Each row As DataGridViewRow In _g.Rows
                    row.Cells(SoftwareSectionColumns.Hardware).Style.BackColor = Color.White
                    row.Cells(SoftwareSectionColumns.Group).Style.BackColor = Color.White
                    row.Cells(SoftwareSectionColumns.Rev).Style.BackColor = Color.White
                Next

            End If

        End Sub


        ''' <summary>
        ''' imposta le proprieta di una colonna del data grid
        ''' </summary>
        ''' <param name="Cp">proprieta colonna</param>
        ''' <returns>restituisce la colonna impostata</returns>
        ''' <remarks></remarks>
        Private Function GeneraColonna(ByRef Cp As ColumnProp) As DataGridViewTextBoxColumn
            Dim DataCol As New DataGridViewTextBoxColumn
            With DataCol
                .HeaderText = Cp.Text
                ' The column name equals the enum name, the same name used for the dataset column.
                .Name = Cp.Text
                .SortMode = Cp.SortMode
                .DefaultCellStyle.Alignment = Cp.Alignment
                If (Cp.IsReadOnly) Then
                    ' Read-only columns are shown in gray.
                    .DefaultCellStyle.BackColor = Color.LightGray
                    .ReadOnly = True
                End If
                If (Not Cp.IsVisible) Then
                    .Visible = False
                End If
            End With
            Return DataCol
        End Function

        ''' <summary>
        ''' inizializza le colonne del data grid nel modo corretto
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitColumns()
            ' prima pulisce i dati e le colonne
            ClearRows()
            _g.Columns.Clear()
            ' aggiunge le cloonne accoppiate alle proprieta
            For Each props In m_cols
                _g.Columns.Add(GeneraColonna(props))
            Next
            ' ne setta automaticamente la dimensione
            AutoSizeColumns()
        End Sub
        ''' <summary>
        ''' aggiusta le dimensioni delle colonne
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AutoSizeColumns()
            ' Stops at ColumnCount - 2, so the last column, Binary, is never measured. It holds
            ' the whole file as Base64 text and is hidden.
            For i As Integer = 0 To _g.ColumnCount - 2
                _g.AutoResizeColumn(i, DataGridViewAutoSizeColumnMode.AllCells)
            Next i
        End Sub
        ''' <summary>
        ''' svuota tutte le righe nel data grid
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearRows()
            _g.Rows.Clear()
        End Sub
        ''' <summary>
        ''' aggiunge una row al grid
        ''' </summary>
        ''' <param name="nome_file">file da aggiungere</param>
        ''' <remarks></remarks>
        Public Sub AddRow(ByVal nome_file As String)
            ' Reading and parsing all happen before the row is built, so an exception here leaves
            ' the grid unchanged.
            Dim file_buf As Byte() = IO.File.ReadAllBytes(nome_file)
            ' The CRC covers the file bytes exactly as read, and Binary keeps those same bytes.
            ' ExportSelectedRow therefore writes back an identical file with the same CRC.
            Dim crc32 As UInt32 = (New CommonLib.Checksum.CRC_32).Compute(file_buf, file_buf.Length)
            Dim file_format_intel As CommonLib.FileFormatIntelHex = New CommonLib.FileFormatIntelHex(file_buf)

            Dim firmware_name As String = LC02.Utils.SearchFirmwareName(file_format_intel)

            Dim val As String() = [Enum].GetNames(GetType(SoftwareSectionColumns))
            ' crea un  nuova riga ed imposta delle colonne
            Dim nr As New DataGridViewRow
            ' One cell is created per grid column, so InitColumns must have run. Cell i must be
            ' the column of enum value i.
            nr.CreateCells(_g)
            For i As Integer = 0 To val.Length - 1

                ' Every cell starts as "", so columns that are not set below hold empty text
                ' instead of Nothing.
                nr.Cells(i).Value = ""
                If m_cols(i).IsReadOnly Then
                    ' lo facciamo tassativamente perche' la proprieta' non
                    ' si propaga automaticamente alle row
                    nr.Cells(i).ReadOnly = True
                End If
            Next
            ' Only the name is kept, not the directory.
            nr.Cells(SoftwareSectionColumns.FileName).Value = IO.Path.GetFileName(nome_file)
            nr.Cells(SoftwareSectionColumns.SoftwareName).Value = firmware_name
            nr.Cells(SoftwareSectionColumns.ResetDiagOffset).Value = 0

            nr.Cells(SoftwareSectionColumns.NameCalibOffset).Value = 0
            nr.Cells(SoftwareSectionColumns.NameCalibLength).Value = 32
            nr.Cells(SoftwareSectionColumns.Group).Value = ""

            nr.Cells(SoftwareSectionColumns.Rev).Value = 0

            nr.Cells(SoftwareSectionColumns.ResetEEflag).Value = 0

            ' This is the import time in UTC, not the timestamp of the file.
            nr.Cells(SoftwareSectionColumns.DateTime).Value = Date.UtcNow.ToString(CommonLib.UtcDateTimeFormat)
            nr.Cells(SoftwareSectionColumns.Crc32).Value = crc32
            nr.Cells(SoftwareSectionColumns.Binary).Value = Base64.EncodeFromBytes(file_buf)
            ' aggiunge la riga
            _g.Rows.Add(nr)
            ' aggiusta le dimensioni
            AutoSizeColumns()
        End Sub
        ''' <summary>
        ''' aggiunge delle row (software) al data grid
        ''' </summary>
        ''' <param name="rows"></param>
        ''' <remarks></remarks>
        Public Sub AddRows(ByRef rows As DataRowCollection)
            Dim val As String() = [Enum].GetNames(GetType(SoftwareSectionColumns))
            ' crea un  nuova riga ed imposta delle colonne
            For Each Row As System.Data.DataRow In rows
                Dim nr As New DataGridViewRow
                nr.CreateCells(_g)
                For i As Integer = 0 To val.Length - 1
                    ' Here dataset values are fetched by column name, so the order of dataset
                    ' columns does not matter. DBNull values reach the cell unchanged.
                    nr.Cells(i).Value = Row.Item(val(i))
                    If m_cols(i).IsReadOnly Then
                        ' lo facciamo tassativamente perche' la proprieta' non
                        ' si propaga automaticamente alle row
                        nr.Cells(i).ReadOnly = True
                    End If
                Next
                ' aggiunge la riga
                _g.Rows.Add(nr)
                ' aggiusta le dimensioni
                AutoSizeColumns()
            Next
            ' ordina la tabella per gruppo
            SortByColumn(SoftwareSectionColumns.Group, True)
        End Sub
        ''' <summary>
        ''' esporta su file il binario della riga selezionata
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ExportSelectedRow()
            Dim row_index As Integer = -1
            Dim SRC As DataGridViewSelectedRowCollection = _g.SelectedRows
            ' esamina righe selezionate e prende il primo tilolo
            With SRC
                ' With full-row selection the first selected row is used. Otherwise the row of the
                ' first selected cell is used. Only one row is ever exported.
                If .Count > 0 Then
                    row_index = .Item(0).Index
                Else
                    Dim SCC As DataGridViewSelectedCellCollection = _g.SelectedCells
                    If SCC.Count > 0 Then
                        row_index = SCC.Item(0).RowIndex
                    End If
                End If
            End With
            ' nessuna riga su cui operare
            If row_index < 0 Then Return

            With _g.Rows(row_index)

                Dim firmware As Object = .Cells(SoftwareSectionColumns.Binary).Value
                Dim file_name As Object = .Cells(SoftwareSectionColumns.FileName).Value

                Dim dlg As Dialog.DialogExt = New Dialog.DialogExt(Dialog.DialogExt.TipoFile.ALL, "Save File", file_name)

                If (dlg.SaveFile() = Windows.Forms.DialogResult.OK) Then
                    ' The Base64 of Binary decodes to the bytes read by AddRow or loaded from the
                    ' archive.
                    Dim binary As Byte() = Base64.DecodeToBytes(firmware)
                    IO.File.WriteAllBytes(dlg.GetFileName, binary)
                End If

            End With
        End Sub
#End Region


#Region " ORDINATORE GRID "


        ''' <summary>
        ''' ordinatore righe del grid
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class RowComparer
            Implements IComparer

            Private m_sortOrderModifier As Integer
            Private m_columnNumbers As Integer() ' The columns to use to compare objects.

            Sub New(ByVal order As SortOrder, ByVal columnNumbers() As Integer)
                ' Determine whether ascending or descending order.
                m_sortOrderModifier = 1
                ' Any order other than Descending, SortOrder.None included, sorts ascending.
                If order = SortOrder.Descending Then
                    m_sortOrderModifier = -1
                ElseIf order = SortOrder.Ascending Then
                    m_sortOrderModifier = 1
                End If
                ' Save the number of the column to use for comparisons.
                m_columnNumbers = columnNumbers
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Try


                    Dim row1 As DataGridViewRow = CType(x, DataGridViewRow)
                    Dim row2 As DataGridViewRow = CType(y, DataGridViewRow)
                    ' Compare the selected columns. 
                    Dim Result As Integer = 0
                    Dim Col As Integer
                    For Each Col In m_columnNumbers
                        ' If either value is Nothing, this column counts as equal and the next
                        ' column in m_columnNumbers decides.
                        If (row1.Cells(Col).Value IsNot Nothing) And (row2.Cells(Col).Value IsNot Nothing) Then
                            Dim col_type_name As String = row1.Cells(Col).ValueType.Name
                            If (col_type_name = "Int32") Then
                                ' Only the sign of the difference is used.
                                Result = row1.Cells(Col).Value - row2.Cells(Col).Value
                            Else
                                ' When the cell type is not Int32, values compare as text, so a
                                ' revision "10" sorts before "9".
                                Result = String.Compare(row1.Cells(Col).Value.ToString, row2.Cells(Col).Value.ToString())
                            End If
                        Else
                            Result = 0
                        End If

                        If Result <> 0 Then Exit For
                    Next
                    ' Return the result adjusted for ascending 
                    ' or descending sort order.
                    Return Result * m_sortOrderModifier
                Catch
                    Return 0
                End Try
            End Function
        End Class
#End Region
    End Class
#End Region

#Region " GESTIONE IMMAGINE DI AGGIORNAMENTO "

    ''' <summary>
    ''' nome file corrente
    ''' </summary>
    ''' <remarks></remarks>
    Private m_file_name As String = ""

    ''' <summary>
    ''' DataSet contenente i dati di config
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_dataset As DataSet
    ''' <summary>
    ''' generazione dei nomi delle colonne
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ArchiveUtcDateCreation() As String
        Get
            Return Me(ArchiveSectionColumns.UtcDateCreation)
        End Get
    End Property
    Public ReadOnly Property ArchiveUtcDateModification() As String
        Get
            Return Me(ArchiveSectionColumns.UtcDateModification)
        End Get
    End Property
    ''' <summary>
    ''' The value is stored as text; non-numeric text makes the getter throw InvalidCastException.
    ''' </summary>
    Public Property ArchiveRev() As Integer
        Get
            Return Me(ArchiveSectionColumns.Rev)
        End Get
        Set(ByVal value As Integer)
            Me(ArchiveSectionColumns.Rev) = value
        End Set
    End Property
    Public Property ArchiveNote() As String
        Get
            Return Me(ArchiveSectionColumns.Note)
        End Get
        Set(ByVal value As String)
            Me(ArchiveSectionColumns.Note) = value
        End Set
    End Property
    ''' <summary>
    ''' aggiorna la data di modifica archivio
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateArchiveDateModification()
        Me(ArchiveSectionColumns.UtcDateModification) = Date.UtcNow.ToString(CommonLib.UtcDateTimeFormat)
    End Sub


    ''' <summary>
    ''' incrementa di 1 la rev
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateArchiveRev()
        ' A new archive starts at "1", so the first call gives 2.
        ArchiveRev += 1
    End Sub


    ''' <summary>
    ''' The enum value is passed as a column position, not a name, so archive columns must keep the
    ''' order of ArchiveSectionColumns. Row 0 always exists once CreateDataTable has run, because an
    ''' empty archive table is dropped and rebuilt with one row.
    ''' </summary>
    Default Friend Property Item(ByVal col As ArchiveSectionColumns) As String
        Get
            Return m_dataset.Tables(TABLE_ARCHIVE).Rows.Item(0).Item(col)
        End Get
        Set(ByVal Value As String)
            m_dataset.Tables(TABLE_ARCHIVE).Rows.Item(0).Item(col) = Value
        End Set
    End Property

    ''' <summary>
    ''' carica un immagine xml per aggiornamento centralina
    ''' </summary>
    ''' <param name="file_name">file da caricare</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal file_name As String)
        ' controlla l'esistenza del file
        If IO.File.Exists(file_name) Then
            ' il file esiste fisicamente
            Dim file_buf As Byte()
            ' A missing file is not an error. A new archive is created and the name is kept, so
            ' the first Save creates the file.
            Try
                file_buf = IO.File.ReadAllBytes(file_name)
            Catch ex As Exception
                Throw New Exception("Error reading file")
            End Try
            ' carica il file 
            Try
                ' prova ad importarlo
                Import(file_buf)
            Catch ex As Exception
                Throw New Exception("Image not supported", ex)
            End Try
        Else
            ' il file non esiste fisicamente
            ' crea l'immagine
            CreateDataSet()
        End If
        ' copia il nome file
        m_file_name = file_name

    End Sub


    ''' <summary>
    ''' carica un immagine xml per aggiornamento centralina
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal b As Byte())
        ' m_file_name stays "", so ImportGridSoftwareRows throws on its Save() call for an archive
        ' built from bytes.
        Try
            ' prova ad importarlo
            Import(b)
        Catch ex As Exception
            Throw New Exception("Image not supported", ex)
        End Try
    End Sub

    ''' <summary>
    ''' crea una nuova immagine per aggiornamento centralina
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' m_file_name stays "", so ImportGridSoftwareRows cannot save for an archive created this
        ' way.
        CreateDataSet()
    End Sub

    ''' <summary>
    ''' inizializza un immagine per aggiornamento centralina
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateDataSet()
        Me.m_dataset = New System.Data.DataSet()
        ' crea la tabella
        Try
            CreateDataTable()
        Catch
            Throw New Exception("Error to creating table")
        End Try

    End Sub

    ''' <summary>
    ''' importa una immagine
    ''' </summary>
    ''' <param name="bin"></param>
    ''' <remarks></remarks>
    Private Sub Import(ByVal bin As Byte())
        ' prova ad importare l'immagine
        Me.m_dataset = New System.Data.DataSet()

        Try
            DataSetManager.Read(m_dataset, bin)
        Catch ex As Exception
            Throw New Exception("Error reading image")
        End Try

        Try
            ' Repairs a loaded image: missing tables are built and missing columns are added as
            ' String.
            CreateDataTable()
        Catch
            Throw New Exception("Error to creating table")
        End Try
    End Sub

    ''' <summary>
    ''' crea la tabella per la gestione delle dy
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateDataTable()
        ' porre attenzione alla creazione della dataset vuota (utilizzata per generare
        ' nuove righe in una tabella
        Dim val As String() = [Enum].GetNames(GetType(ArchiveSectionColumns))
        ' add_row True means an archive table with no rows is removed and rebuilt. That gives
        ' fresh dates and Rev "1", and Item always finds row 0.
        If Not CreateDataTableColumns(TABLE_ARCHIVE, val, True) Then
            ' costruisce una tabella vuota e l'aggiunge al dataset
            CreateEmptyArchiveTable()
        End If
        val = [Enum].GetNames(GetType(SoftwareSectionColumns))
        ' add_row False means a software table with no rows is not rebuilt.
        If Not CreateDataTableColumns(TABLE_SOFTWARE, val, False) Then
            ' costruisce una tabella vuota e l'aggiunge al dataset
            CreateEmptySoftwareTable()
        End If
    End Sub

    ''' <summary>
    ''' costruisce le colonne per la tabella
    ''' </summary>
    ''' <param name="table_name">nome tabella per operare</param>
    ''' <param name="column_names">array dei nomi delle colonne</param>
    ''' <returns>ritorna true se la tabella esiste ed e' valida, false se va ricostruita</returns>
    ''' <remarks></remarks>
    Private Function CreateDataTableColumns(ByVal table_name As String, ByVal column_names As String(), ByVal add_row As Boolean) As Boolean
        If (m_dataset.Tables.Contains(table_name)) Then
            Try
                ' legge il numero di colonne
                Dim val As Integer = m_dataset.Tables.Item(table_name).Columns.Count
            Catch ex As Exception
                ' tabella non leggibile, va reinizializzata
                Return False
            End Try

            If add_row Then
                If m_dataset.Tables(table_name).Rows.Count = 0 Then
                    ' non ha righe allora elimina la tabella 
                    m_dataset.Tables.Remove(m_dataset.Tables.Item(table_name))
                    ' imposta l'uscita con il ritorno di tabella da ricostruire
                    Return False
                End If
            End If

            ' con il numero di this.column aggiunge le this.column allo schema della tabella
            ' puo' darsi che la configurazione ha piu' colonne che magari sono state saltate
            ' da costruttori poco intelligenti
            For n As Integer = 0 To column_names.Length - 1
                Dim col_text As String = column_names(n)
                ' prova a leggere 
                Try
                    ' The String conversion also fails on a DBNull value. The Add then fails on
                    ' the duplicate name and is ignored, and row 0 gets "". Only row 0 gets a
                    ' default; other rows of an added column keep DBNull.
                    Dim tmp As String = m_dataset.Tables(table_name).Rows(0).Item(col_text)
                Catch ex2 As Exception
                    ' la colonna non esiste 
                    Try
                        ' prova ad aggiungerla
                        m_dataset.Tables(table_name).Columns.Add(col_text, GetType(String))
                    Catch ex3 As Exception
                        ' non riuscito ad aggiungerla, probabilmente gia' esiste
                    End Try
                    ' imposta un valore di default
                    m_dataset.Tables(table_name).Rows(0).Item(col_text) = ""
                End Try
            Next
        Else
            Return False
        End If
        ' True means the table exists and, for the archive, has a row. Missing columns have been
        ' added.
        Return True
    End Function

    Private Sub CreateEmptyArchiveTable()
        ' reinizializza la tabella con il nome
        Dim DataTable As System.Data.DataTable = m_dataset.Tables.Add(TABLE_ARCHIVE)
        ' inizializza le this.column
        For Each match As String In [Enum].GetNames(GetType(ArchiveSectionColumns))
            m_dataset.Tables.Item(TABLE_ARCHIVE).Columns.Add(match, GetType(String))

        Next
        ' Both dates come from separate UtcNow calls and can differ slightly. Rev is stored as the
        ' text "1".
        Dim DataRow As DataRow = DataTable.NewRow()

        DataRow.Item(ArchiveSectionColumns.UtcDateCreation) = Date.UtcNow.ToString(CommonLib.UtcDateTimeFormat)
        DataRow.Item(ArchiveSectionColumns.UtcDateModification) = Date.UtcNow.ToString(CommonLib.UtcDateTimeFormat)
        DataRow.Item(ArchiveSectionColumns.Rev) = "1"
        DataRow.Item(ArchiveSectionColumns.Note) = ""
        m_dataset.Tables.Item(TABLE_ARCHIVE).Rows.Add(DataRow)

    End Sub

    ''' <summary>
    ''' All columns are String and no row is added, so Rev, Crc32 and the offsets are stored as
    ''' text.
    ''' </summary>
    Private Sub CreateEmptySoftwareTable()
        ' reinizializza la tabella con il nome
        Dim DataTable As System.Data.DataTable = m_dataset.Tables.Add(TABLE_SOFTWARE)
        ' inizializza le this.column
        For Each match As String In [Enum].GetNames(GetType(SoftwareSectionColumns))
            m_dataset.Tables(TABLE_SOFTWARE).Columns.Add(match, GetType(String))
        Next
    End Sub

    ''' <summary>
    ''' effettua il salvataggio su dateset verso disco
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Save()
        ' The modification date is updated before writing, so a failed write still leaves the new
        ' date in memory.
        If m_file_name = "" Then
            Throw New Exception("File name to save is empty.")
        Else
            UpdateArchiveDateModification()
        End If
        Try
            DataSetManager.Write(m_dataset, m_file_name, False)
        Catch
            Throw New Exception("Error saving image")
        End Try
    End Sub

    ''' <summary>
    ''' effettua il salvataggio su dateset verso disco
    ''' </summary>
    ''' <param name="file_name">file name</param>
    ''' <remarks></remarks>
    Private Sub Save(ByVal file_name As String)
        ' aggiorna archvio chiamante
        m_file_name = file_name
        UpdateArchiveDateModification()
        Try
            DataSetManager.Write(m_dataset, m_file_name, False)
        Catch
            Throw New Exception("Error saving image")
        End Try
    End Sub
#End Region


#Region " GESTIONE IMMAGINE DATAGRID SOFTWARE "

    ''' <summary>
    ''' ritorna le colonne del data grid caricate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableSoftwareRows() As System.Data.DataRowCollection
        Return m_dataset.Tables.Item(TABLE_SOFTWARE).Rows
    End Function

    ''' <summary>
    ''' effettua l'import delle nuove righe del grid sulla tabella e salva la dataset su disco
    ''' </summary>
    ''' <param name="rows">collection di righe da inserire nella tabella</param>
    ''' <remarks></remarks>
    Public Sub ImportGridSoftwareRows(ByRef rows As DataGridViewRowCollection)
        Try
            ' If the table is missing, Tables.Item returns Nothing and Clear throws. The table is
            ' then rebuilt empty.
            m_dataset.Tables.Item(TABLE_SOFTWARE).Rows.Clear()
        Catch
            CreateEmptySoftwareTable()
        End Try
        Dim val As String() = [Enum].GetNames(GetType(SoftwareSectionColumns))

        For Each Row As DataGridViewRow In rows
            Dim dr As DataRow = m_dataset.Tables.Item(TABLE_SOFTWARE).NewRow
            ' estrae i valori dalla riga ed inserisce in tabella
            For i As Integer = 0 To val.Length - 1
                Dim value As String
                Try
                    ' Cells are read by position i, and each value is converted to String; a
                    ' UInt32 Crc32 becomes decimal text. A value that cannot be converted is
                    ' stored as "".
                    value = Row.Cells(i).Value
                Catch
                    value = ""
                End Try

                dr(val(i)) = value
            Next
            ' aggiunge la riga
            m_dataset.Tables.Item(TABLE_SOFTWARE).Rows.Add(dr)
        Next
        ' salva
        Save()
    End Sub

    ''' <summary>
    ''' ritorna la lista dei group caricati
    ''' </summary>
    ''' <returns>lista dei gruppi caricati</returns>
    ''' <remarks></remarks>
    Public Function GetGroupNames() As List(Of String)
        Dim group_names As New List(Of String)
        For Each match As Data.DataRow In GetTableSoftwareRows()
            ' The column is read by position, which relies on the software table keeping enum
            ' order. Duplicates are skipped and "" counts as a group.
            Dim str As String = match(SoftwareSectionColumns.Group)
            If group_names.Contains(str) Then
                Continue For
            End If
            group_names.Add(str)
        Next
        group_names.Sort()
        Return group_names
    End Function

    ''' <summary>
    ''' ricerca le righe che corrispondono al nome software ricevuto come parametro
    ''' </summary>
    ''' <param name="p_software_name">nome software</param>
    ''' <returns>una collection con gli elementi</returns>
    ''' <remarks></remarks>
    Public Function FindSoftwareByName(ByVal p_software_name As String) As SoftwareInfoCollection
        Dim result As New SoftwareInfoCollection
        For Each match As DataRow In GetTableSoftwareRows()
            If match.Item(SoftwareSectionColumns.SoftwareName) = p_software_name Then
                ' ha trovato un candidato alla ricerca
                Dim datarow As New SoftwareInfo(match)
                ' aggiunge al buffer candidati
                result.Add(datarow)

            End If
        Next
        ' ordina per rev
        result.Sort(AddressOf SoftwareInfoCollection.CompareSoftwareInfoByRev)
        Return result
    End Function

    ''' <summary>
    ''' ricerca una riga che corrisponde al gruppo e a al tipo di hardware ricevuto come parametro
    ''' </summary>
    ''' <param name="p_group">nome gruppo</param>
    ''' <param name="p_hardware">hardware accettati dal gruppo</param>
    ''' <returns>una collection con gli elementi</returns>
    ''' <remarks></remarks>
    Public Function FindSoftwareByGroupAndHardware(ByVal p_group As String, ByVal p_hardware As String) As SoftwareInfoCollection
        Dim result As New SoftwareInfoCollection
        For Each match As DataRow In GetTableSoftwareRows()
            If match.Item(SoftwareSectionColumns.Group) = p_group Then
                ' se la stringa hardware = p_hardware allora accetta il candidato
                ' ma la parte di parser verita' solo quando non ha un parametro
                ' del tipo hardware tra [], anzi potremmo dire se non ha le 
                ' parentesi
                Dim t As String = match(SoftwareSectionColumns.Hardware).ToString
                ' The exact whole-string match is tried first. A row that matches here is added
                ' once and skips the split.
                If (t = p_hardware) Then
                    ' ha trovato un candidato alla ricerca
                    Dim datarow As New SoftwareInfo(match)
                    ' aggiunge al buffer candidati
                    result.Add(datarow)
                    Continue For
                End If

                ' se contiene quadre allora la stringa deve contenrere
                '   la sequenza hw1 [hw2]

                ' splitta il testo per il punto dela []
                Dim str As String = t
                ' Only "[" separates the entries, and RemoveEmptyEntries drops empty pieces.
                ' Example: "A1 [B2" gives "A1 " and "B2", and both match once trimmed.
                Dim dot As String() = str.Split(New String() {"["}, StringSplitOptions.RemoveEmptyEntries)
                ' An empty Hardware string yields no pieces, so the row is skipped.
                If dot.Length = 0 Then
                    Continue For
                End If
                If (dot.Length = 1) Then
                    ' non riesce a splittare
                    If (match(SoftwareSectionColumns.Hardware) = p_hardware) Then
                        ' ha trovato un candidato alla ricerca
                        Dim datarow As New SoftwareInfo(match)
                        ' aggiunge al buffer candidati
                        result.Add(datarow)
                    End If
                    Continue For
                End If

                Dim value_found As Boolean = False
                ' The row is accepted if any trimmed piece equals p_hardware. The loop does not
                ' stop at the first hit.
                For Each i As String In dot
                    ' verifica il primo elemento
                    If (i.Trim = p_hardware) Then
                        value_found = True
                    End If
                Next
                ' prevede il caso di parentesi nella rx
                If Not value_found Then
                    Continue For
                End If

                ' ha trovato un candidato alla ricerca
                Dim datarow_found As New SoftwareInfo(match)
                ' aggiunge al buffer candidati
                result.Add(datarow_found)
            End If

        Next
        ' ordina per rev
        result.Sort(AddressOf SoftwareInfoCollection.CompareSoftwareInfoByRev)
        ' Sorting is ascending by Group and then Rev, and every candidate shares p_group, so after
        ' Reverse index 0 holds the highest Rev. List.Sort is unstable, so rows with equal Rev
        ' come back in no fixed order.
        result.Reverse()
        Return result
    End Function

    ''' <summary>
    ''' ricerca un elemento in dataset dati name e calibration name
    ''' </summary>
    ''' <param name="p_software_name">nome software</param>
    ''' <param name="p_calibration_name"></param>
    ''' <returns>ritorna il datarow del dataset se lo ha trovato o nulla altrimenti</returns>
    ''' <remarks></remarks>
    Public Function FindSoftwareByNameAndCalib(ByVal p_software_name As String, ByVal p_calibration_name As String) As SoftwareInfo
        Dim result As SoftwareInfo = Nothing
        For Each match As DataRow In GetTableSoftwareRows()
            If match.Item(SoftwareSectionColumns.SoftwareName) = p_software_name Then
                ' ha trovato un candidato alla ricerca
                If (match.Item(SoftwareSectionColumns.CalibName) = p_calibration_name) Then
                    Dim datarow As New SoftwareInfo(match)
                    result = datarow
                    ' Only the first match in table order is returned. Later rows with the same
                    ' software and calibration names are ignored.
                    Exit For
                End If
            End If

        Next
        Return result
    End Function
    ''' <summary>
    ''' ricerca l'ultimo aggiornamento
    ''' </summary>
    ''' <param name="p_group"></param>
    ''' <param name="p_hardware"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindLastSoftwareRev(ByVal p_group As String, ByVal p_hardware As String) As SoftwareInfo
        Dim my_list As SoftwareInfoCollection = FindSoftwareByGroupAndHardware(p_group, p_hardware)
        If my_list.Count = 0 Then
            Return Nothing
        End If
        ' Index 0 is the highest Rev, because FindSoftwareByGroupAndHardware reverses the sort.
        Return my_list(0)
    End Function

    ''' <summary>
    ''' ricerca l'ultimo aggiornamento per un software
    ''' </summary>
    ''' <param name="p_software_name">nome software</param>
    ''' <param name="p_calibration_name">nome calibrazione</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindNewVersion(ByVal p_software_name As String, ByVal p_calibration_name As String) As SoftwareInfo
        Dim my_item As SoftwareInfo = FindSoftwareByNameAndCalib(p_software_name, p_calibration_name)
        If my_item Is Nothing Then
            Return Nothing
        End If
        Dim info As SoftwareInfo = FindLastSoftwareRev(my_item.Group, my_item.Hardware)
        If info Is Nothing Then
            Return Nothing
        End If
        ' my_item matches its own Hardware exactly, so it is always in the list, and info.Rev is
        ' never lower than my_item.Rev. Equal means the unit already has the newest revision.
        If (my_item.Rev = info.Rev) Then
            Return Nothing
        End If

        Return info
    End Function
#End Region


#Region " CLASSI INFO SOFTWARE "
    ''' <summary>
    ''' contenitore informazione software and aggiornamento
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SoftwareInfo
        Implements ICloneable

        ''' <summary>
        ''' nome del file caricato (sigla)
        ''' </summary>
        ''' <remarks></remarks>
        Public FileName As String
        ''' <summary>
        ''' nome del software (associato a m0, m1 ecc..)
        ''' </summary>
        ''' <remarks></remarks>
        Public SoftwareName As String
        ''' <summary>
        ''' nome della calibrazione
        ''' </summary>
        ''' <remarks></remarks>
        Public CalibName As String
        ''' <summary>
        ''' tipo di hardware accettato
        ''' </summary>
        ''' <remarks></remarks>
        Public Hardware As String
        ''' <summary>
        ''' offset locazione testo reset diagnostico (flag pulizia ram)
        ''' </summary>
        ''' <remarks></remarks>
        Public ResetDiagOffset As Integer
        Public NameCalibOffset As Integer
        Public NameCalibLength As Integer
        ''' <summary>
        ''' nome del gruppo
        ''' </summary>
        ''' <remarks></remarks>
        Public [Group] As String
        ''' <summary>
        ''' revisione
        ''' </summary>
        ''' <remarks></remarks>
        Public Rev As Integer = -1

        ''' <summary>
        ''' flag reset ee dopo aggiornamento
        ''' </summary>
        ''' <remarks></remarks>
        Public ResetEEflag As Integer = 0
        ''' <summary>
        ''' data e tempo ultimo upload file
        ''' </summary>
        ''' <remarks></remarks>
        Public [DateTime] As String
        ''' <summary>
        ''' crc32 dichiarato
        ''' </summary>
        ''' <remarks></remarks>
        Public Crc32 As UInt32
        ''' <summary>
        ''' binary 
        ''' </summary>
        ''' <remarks></remarks>
        Public Binary As Byte()
        ''' <summary>
        ''' valido se l'riga e' stata validata corretta
        ''' </summary>
        ''' <remarks></remarks>
        Public Ready As Boolean = False
        ''' <summary>
        ''' indica se fare upload o meno
        ''' </summary>
        ''' <remarks></remarks>
        Public DoUpload As Boolean = False

        ''' <summary>
        ''' costruisce un SoftwareInfo vuoto
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            Ready = False
            DoUpload = False
        End Sub
        ''' <summary>
        ''' costruisce un SoftwareInfo da un datarow
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal r As DataRow)
            ' carica da datarow
            Ready = False
            DoUpload = False
            Me.ImportDataRow(r)
        End Sub
        ''' <summary>
        ''' importa i paramentri dalla dataset
        ''' </summary>
        ''' <param name="r">data row da importare</param>
        ''' <remarks></remarks>
        Public Sub ImportDataRow(ByVal r As DataRow)
            FileName = r.Item(SoftwareSectionColumns.FileName.ToString()).ToString
            SoftwareName = r.Item(SoftwareSectionColumns.SoftwareName.ToString()).ToString
            CalibName = r.Item(SoftwareSectionColumns.CalibName.ToString()).ToString
            Hardware = r.Item(SoftwareSectionColumns.Hardware.ToString()).ToString
            ' Each numeric field is converted from its text, and empty or non-numeric text throws
            ' InvalidCastException.
            ResetDiagOffset = r.Item(SoftwareSectionColumns.ResetDiagOffset.ToString()).ToString
            NameCalibOffset = r.Item(SoftwareSectionColumns.NameCalibOffset.ToString()).ToString
            NameCalibLength = r.Item(SoftwareSectionColumns.NameCalibLength.ToString()).ToString
            [Group] = r.Item(SoftwareSectionColumns.Group.ToString()).ToString
            Rev = r.Item(SoftwareSectionColumns.Rev.ToString()).ToString
            ResetEEflag = r.Item(SoftwareSectionColumns.ResetEEflag.ToString()).ToString
            [DateTime] = r.Item(SoftwareSectionColumns.DateTime.ToString()).ToString
            ' Expects the decimal text written by ImportGridSoftwareRows.
            Crc32 = r.Item(SoftwareSectionColumns.Crc32.ToString()).ToString
            Binary = Base64.DecodeToBytes(r.Item(SoftwareSectionColumns.Binary.ToString()))
            ' Ready is set last, so if a conversion throws it keeps its previous value.
            Ready = True
        End Sub

        ''' <summary>
        ''' cloner delle variabili
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim info2 As New SoftwareInfo
            info2.FileName = FileName
            info2.SoftwareName = SoftwareName
            info2.CalibName = CalibName
            info2.Hardware = Hardware
            info2.ResetDiagOffset = ResetDiagOffset
            info2.NameCalibOffset = NameCalibOffset
            info2.NameCalibLength = NameCalibLength
            info2.Group = [Group]
            info2.Rev = Rev
            info2.ResetEEflag = ResetEEflag
            info2.DateTime = [DateTime]
            info2.Crc32 = Crc32
            ' The bytes are copied into a new array, so changing the clone's Binary does not touch
            ' the original. A Nothing Binary stays Nothing.
            If Binary IsNot Nothing Then
                ReDim info2.Binary(Binary.Length - 1)
                Binary.CopyTo(info2.Binary, 0)
            End If
            info2.Ready = Ready
            info2.DoUpload = DoUpload
            Return info2
        End Function
    End Class

    ''' <summary>
    ''' collection di software info
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SoftwareInfoCollection
        Inherits List(Of SoftwareInfo)

        ''' <summary>
        ''' costruisce una classe collection or software info
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' comparator 
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CompareSoftwareInfoByRev(ByVal x As SoftwareInfo, ByVal y As SoftwareInfo) As Integer
            ' Group is compared first; a Nothing Group in x throws. Rev compares as a number here,
            ' so 9 comes before 10, unlike the text sort in the grid.
            Dim val As Integer = x.Group.CompareTo(y.Group)
            If (val = 0) Then
                val = x.Rev.CompareTo(y.Rev)
            End If
            Return val
        End Function
    End Class
#End Region

#Region " FUNZIONI UTILITA "
    ''' <summary>
    ''' funzioni di utilita
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Utils
        ''' <summary>
        ''' controlla l'integrita della stringa data name
        ''' </summary>
        ''' <param name="nome"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CheckSoftwareName(ByVal nome As String) As Boolean
            ' Accepts exactly 11 characters: two letters A to Z, six digits, "_" or "-", two
            ' digits. Example "AB123456_01". Nothing throws on Length.
            Dim len As Integer = nome.Length
            ' controllo su lunghezza fissa
            If len <> 11 Then
                Return False
            End If
            Dim car As Integer
            ' controllo due caratteri alfabetici
            For i As Integer = 0 To 1
                car = Asc(nome(i))
                If car < Asc("A") Or car > Asc("Z") Then
                    Return False
                End If
            Next
            ' controllo sei caratteri numerici
            For i As Integer = 2 To 7
                car = Asc(nome(i))
                If car < Asc("0") Or car > Asc("9") Then
                    Return False
                End If
            Next
            ' controllo su separatore
            car = Asc(nome(8))
            If car <> Asc("_") And car <> Asc("-") Then
                Return False
            End If
            ' controllo due caratteri numerici finali
            For i As Integer = 9 To 10
                car = Asc(nome(i))
                If car < Asc("0") Or car > Asc("9") Then
                    Return False
                End If
            Next
            Return True
        End Function


    End Class


#End Region

End Class
