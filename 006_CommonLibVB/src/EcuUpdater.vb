' Keeps an ECU update package as a DataSet of three string-typed tables, FIRMWARE, CALIBRATION and
' BASIC, whose table and column names come from the Section enums. Open loads it from a file or a
' byte array through DataSetManager and swallows read errors. Init then creates any missing or
' empty table and, unless read-only, any missing column, so callers get a complete schema once
' Open returns True. The Search and FindUpdate methods pair a board's calibration with the newest
' calibration revision in its group and with the firmware that calibration names, and return both
' as Results. ImportDataGridRows replaces one table's rows and saves the whole DataSet to NomeFile
' with a fresh BASIC timestamp. Open must run before any member that touches dsPool, and Close
' drops the DataSet.
Imports System.IO
Imports System.Windows.Forms

Public Class EcuUpdater


#Region " DataSet "
    ''' <summary>
    ''' When True, CheckAlreadyExist skips adding missing columns to tables loaded from the file;
    ''' the constructor sets it to False.
    ''' </summary>
    Private m_bIsReadOnly As Boolean

    Private m_objLockDB As Object

    ''' <summary>
    ''' Holds the three tables. It is Nothing before the first Open and after Close, so members that
    ''' read it need an open package.
    ''' </summary>
    Private dsPool As DataSet

    Private m_sFileName As String

    ''' <summary>
    ''' Result of the last Init, reset by Close.
    ''' </summary>
    Private m_bIsOpen As Boolean

    '############################################################################### BASIC

    Public ReadOnly Property Basic_UtcDateModification() As String
        Get
            ' Read-only outside the class: only Write refreshes it, through Basic_Update_Time.
            Return Me.Item(EcuUpdater.SectionBasic.UtcDateModification)
        End Get
    End Property


    Public Property Basic_Rev() As Long
        Get
            ' Stored as text like every column, so CLng parses the string kept in row 0 of BASIC.
            Return CLng(Me.Item(EcuUpdater.SectionBasic.Rev))
        End Get
        Set(ByVal value As Long)
            Me.Item(EcuUpdater.SectionBasic.Rev) = CStr(value)
        End Set
    End Property

    Public Property Basic_Note() As String
        Get
            Return Me.Item(EcuUpdater.SectionBasic.Note)
        End Get
        Set(ByVal value As String)
            Me.Item(EcuUpdater.SectionBasic.Note) = value
        End Set
    End Property

    ''' <summary>
    ''' The format gives an 18-digit string from year down to ten-thousandths of a second, fixed
    ''' width so timestamps compare correctly as plain strings.
    ''' </summary>
    Private Sub Basic_Update_Time()
        Me.Item(EcuUpdater.SectionBasic.UtcDateModification) = Date.UtcNow.ToString("yyyyMMddHHmmssffff")
    End Sub

    ''' <summary>
    ''' Changes only the in-memory row; nothing is saved until Write runs.
    ''' </summary>
    Public Sub Basic_Update_Rev()
        Basic_Rev = Basic_Rev + 1
    End Sub

    ''' <summary>
    ''' Addresses BASIC columns by the enum's ordinal, not by name, so it relies on the columns
    ''' standing in SectionBasic order as SubSectionDW creates them. The getter returns an empty
    ''' string when the cell can't be read as text, such as a DBNull value, but a missing BASIC row
    ''' still throws because Rows(0) sits outside the Try.
    ''' </summary>
    Private Property Item(ByVal nome_param As EcuUpdater.SectionBasic) As String
        Get
            Dim s As String
            Dim row As DataRow

            row = dsPool.Tables(EcuUpdater.Section.BASIC.ToString()).Rows(0)

            Try
                s = CStr(row(CInt(nome_param)))
            Catch ex As System.Exception
                s = ""
            End Try

            Return s
        End Get
        Set(ByVal value As String)
            ' The setter has no guard and throws if BASIC has no row or the ordinal is past the
            ' last column.
            dsPool.Tables(EcuUpdater.Section.BASIC.ToString()).Rows(0)(CInt(nome_param)) = value
        End Set
    End Property

    '###############################################################################

    Private Sub Write()
        ' aggiorno la data di modifica
        Basic_Update_Time()
        ' scrittura su file
        DataSetManager.Write(dsPool, m_sFileName, False)
    End Sub

    Public Sub New()
        m_bIsReadOnly = False
        m_objLockDB = Date.UtcNow.ToString("yyyyMMddHHmmssffff")
    End Sub

    Public Property NomeFile() As String
        Get
            Return m_sFileName
        End Get
        Set(ByVal value As String)
            m_sFileName = value
        End Set
    End Property

    Private Function Exists() As Boolean
        Return File.Exists(NomeFile)
    End Function

    ''' <summary>
    ''' Loads whatever NomeFile holds. A missing or unreadable file still opens as an empty package
    ''' with default tables, so True means the schema is in place, not that a file was read.
    ''' </summary>
    Public Function Open() As Boolean
        If (OpenFile(NomeFile) = True) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Open(ByVal nome_file As String) As Boolean
        NomeFile = nome_file
        Return Open()
    End Function

    ''' <summary>
    ''' Clears NomeFile first, so a package opened from bytes has no file name for a later Write
    ''' unless NomeFile is set again.
    ''' </summary>
    Public Function Open(ByVal byte_array As Byte()) As Boolean
        NomeFile = ""
        Return OpenBytes(byte_array)
    End Function

    ''' <summary>
    ''' Each call builds a fresh DataSet and discards any previously opened content without saving.
    ''' Read errors are swallowed so that Init can rebuild from whatever was loaded, if anything.
    ''' </summary>
    Private Function OpenFile(ByVal nome_file As String) As Boolean
        ' carico il database
        dsPool = New DataSet()

        If Exists() = True Then
            Try
                DataSetManager.Read(dsPool, NomeFile)
            Catch ex As System.Exception
                ' file non valido >>> reimposto da zero
            End Try
        End If

        m_bIsOpen = Init()

        Return m_bIsOpen
    End Function

    Private Function OpenBytes(ByVal byte_array As Byte()) As Boolean
        ' carico il database
        dsPool = New DataSet()

        Try
            DataSetManager.Read(dsPool, byte_array)
        Catch ex As System.Exception
            ' file non valido >>> reimposto da zero
        End Try

        m_bIsOpen = Init()

        Return m_bIsOpen
    End Function

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return m_bIsOpen
        End Get
    End Property

    ''' <summary>
    ''' After this, members that use dsPool throw until Open is called again.
    ''' </summary>
    Public Sub Close()
        ' liberare il dataset
        dsPool = Nothing
        m_bIsOpen = False
        NomeFile = ""
    End Sub

    ''' <summary>
    ''' Member names become DataTable names through ToString.
    ''' </summary>
    Public Enum Section
        FIRMWARE
        CALIBRATION
        BASIC
    End Enum

    ''' <summary>
    ''' Names become column names in declaration order. ImportDataGridRows maps grid cell i to the
    ''' i-th name, so reordering members changes which cell lands in which column.
    ''' </summary>
    Public Enum SectionFirmware
        Nome
        Hardware
        ResetDiagOffset
        NomeCalibOffset
        NomeCalibLen
        Data
        Crc32
        Binario
    End Enum

    Public Enum SectionCalibration
        Nome
        [Group]
        Rev
        Firmware
        Hardware
        Data
        Crc32
        Binario
    End Enum

    ''' <summary>
    ''' Ordinals also index the BASIC columns in Item.
    ''' </summary>
    Public Enum SectionBasic
        UtcDateModification
        Rev
        Note
    End Enum

    ''' <summary>
    ''' Enum.GetNames lists names ordered by value, which for these enums matches declaration order.
    ''' </summary>
    Private Function GetSubSectionNames(ByVal s As EcuUpdater.Section) As String()
        Select Case s
            Case EcuUpdater.Section.FIRMWARE
                Return [Enum].GetNames(GetType(EcuUpdater.SectionFirmware))
            Case EcuUpdater.Section.CALIBRATION
                Return [Enum].GetNames(GetType(EcuUpdater.SectionCalibration))
            Case EcuUpdater.Section.BASIC
                Return [Enum].GetNames(GetType(EcuUpdater.SectionBasic))
            Case Else
                Return Nothing
        End Select
    End Function

    Public ReadOnly Property SubSectionNames(ByVal s As EcuUpdater.Section) As String()
        Get
            Return GetSubSectionNames(s)
        End Get
    End Property

    ''' <summary>
    ''' Runs after every load. A section whose table is missing or empty is created from scratch,
    ''' and BASIC also gets the single default row that Item needs. Any exception makes Open report
    ''' False.
    ''' </summary>
    Private Function Init() As Boolean
        Try

            If (CheckAlreadyExist(EcuUpdater.Section.FIRMWARE) = False) Then
                SubSectionDW(EcuUpdater.Section.FIRMWARE)
            End If

            If (CheckAlreadyExist(EcuUpdater.Section.CALIBRATION) = False) Then
                SubSectionDW(EcuUpdater.Section.CALIBRATION)
            End If

            If (CheckAlreadyExist(EcuUpdater.Section.BASIC) = False) Then
                SubSectionDW(EcuUpdater.Section.BASIC)
                ' creo una riga vuota sulla tabella Basic
                Init_BASIC()
            End If

            Return True

        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Private Sub Init_BASIC()
        Dim row As DataRow = dsPool.Tables(EcuUpdater.Section.BASIC.ToString).NewRow
        row.Item(EcuUpdater.SectionBasic.UtcDateModification) = ""
        ' Rev starts from this fixed numeric string, so Basic_Rev can parse it and
        ' Basic_Update_Rev can increment it.
        row.Item(EcuUpdater.SectionBasic.Rev) = "19790801000000000"
        row.Item(EcuUpdater.SectionBasic.Note) = ""

        dsPool.Tables(EcuUpdater.Section.BASIC.ToString).Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Returns False when the table is absent: reading a missing table by name gives Nothing, and
    ''' the Columns access then throws. An empty table is removed here so that Init recreates it
    ''' with the full column set. Otherwise, unless read-only, each expected column is checked on
    ''' row 0. A missing column, or a value CStr can't convert such as DBNull, is caught; the column
    ''' is added if absent and row 0 gets an empty string.
    ''' </summary>
    Private Function CheckAlreadyExist(ByVal section As EcuUpdater.Section) As Boolean
        Dim t As String = section.ToString()

        Try
            Dim n As Integer = dsPool.Tables(t).Columns.Count
        Catch ex As System.Exception
            Return False
        End Try

        If (dsPool.Tables(t).Rows.Count = 0) Then
            dsPool.Tables.Remove(dsPool.Tables(t))
            Return False
        End If

        If (m_bIsReadOnly = True) Then
            Return True
        End If

        '
        ' update
        '
        Dim columnNames As String() = GetSubSectionNames(section)

        For i = 0 To (columnNames.Length - 1) Step 1
            Dim nome_col As String = columnNames(i)
            Try
                Dim a As String = CStr(dsPool.Tables(t).Rows(0)(nome_col))

            Catch ex As System.Exception
                Try
                    ' Add throws when the column already exists and only its value was null; that
                    ' is ignored so row 0 is still filled below.
                    dsPool.Tables(t).Columns.Add(nome_col, GetType(String))
                Catch ex2 As System.Exception
                End Try
                ' Only row 0 is filled; other rows keep DBNull in a newly added column.
                dsPool.Tables(t).Rows(0)(nome_col) = ""
            End Try

        Next

        Return True
    End Function

    ''' <summary>
    ''' Creates the table and adds one string column per enum name, in order. The table must not
    ''' already exist, or Tables.Add throws.
    ''' </summary>
    Private Sub SubSectionDW(ByVal section As EcuUpdater.Section)
        Dim columnNames() As String
        columnNames = GetSubSectionNames(section)
        Dim t As String = section.ToString()
        Dim dm As DataTable = dsPool.Tables.Add(t)
        For i = 0 To (columnNames.Length - 1) Step 1
            dsPool.Tables(t).Columns.Add(columnNames(i), GetType(String))
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Describes what a board reports: its hardware, running firmware and calibration names, as
    ''' matched by SearchCalibration and FindUpdate.
    ''' </summary>
    Public Class BoardInfo
        Public Hardware As String
        Public Firmware As String
        Public Calibration As String
    End Class

    ''' <summary>
    ''' Pairs one firmware record and one calibration record found for a board.
    ''' </summary>
    Public Class Results
        Public Class CalibrationInfo
            Implements ICloneable

            Public Nome As String
            Public Group As String
            ''' <summary>
            ''' Starts at -1 so that the first matching row with any revision of zero or more wins
            ''' the comparison in FindUpdate.
            ''' </summary>
            Public Rev As Integer = -1
            Public Firmware As String
            Public Hardware As String
            Public Data As String
            Public Crc32 As UInt32
            Public Binario As Byte()
            ''' <summary>
            ''' Ready becomes True only when Importa finishes; DoUpload is set by FindUpdate.
            ''' </summary>
            Public Ready As Boolean = False
            Public DoUpload As Boolean = False

            Public Sub New()
                Ready = False
                DoUpload = False
            End Sub

            Public Sub New(ByVal r As DataRow)
                Ready = False
                DoUpload = False

                Importa(r)
            End Sub

            ''' <summary>
            ''' Copies one CALIBRATION row by column name. The .MTP suffix is stripped before
            ''' .DOWNLOADING, case-insensitively, so a Nome of ABC.DOWNLOADING.MTP becomes ABC,
            ''' while ABC.MTP.DOWNLOADING keeps ABC.MTP. A failed conversion throws before the Ready
            ''' = True line, leaving the fields read earlier already overwritten.
            ''' </summary>
            Public Sub Importa(ByVal r As DataRow)
                Nome = r.Item(EcuUpdater.SectionCalibration.Nome.ToString()).ToString()
                If (Nome.ToUpper().EndsWith(".MTP")) Then
                    Nome = Nome.Remove(Nome.Length - ".MTP".Length, ".MTP".Length)
                End If
                If (Nome.ToUpper().EndsWith(".DOWNLOADING")) Then
                    Nome = Nome.Remove(Nome.Length - ".DOWNLOADING".Length, ".DOWNLOADING".Length)
                End If
                Group = CStr(r.Item(EcuUpdater.SectionCalibration.Group.ToString()))
                Rev = CInt(r.Item(EcuUpdater.SectionCalibration.Rev.ToString()))
                Firmware = CStr(r.Item(EcuUpdater.SectionCalibration.Firmware.ToString()))
                Hardware = CStr(r.Item(EcuUpdater.SectionCalibration.Hardware.ToString()))
                Data = CStr(r.Item(EcuUpdater.SectionCalibration.Data.ToString()))
                Crc32 = CUInt(r.Item(EcuUpdater.SectionCalibration.Crc32.ToString()))
                Binario = Base64.DecodeToBytes(CStr(r.Item(EcuUpdater.SectionCalibration.Binario.ToString())))

                Ready = True
            End Sub

            ''' <summary>
            ''' Binario gets a new array, so the clone never shares the byte buffer; strings are
            ''' immutable and are copied by reference.
            ''' </summary>
            Public Function Clone() As Object Implements ICloneable.Clone
                Dim c As New EcuUpdater.Results.CalibrationInfo()

                c.Nome = Me.Nome
                c.Group = Me.Group
                c.Rev = Me.Rev
                c.Firmware = Me.Firmware
                c.Hardware = Me.Hardware
                c.Data = Me.Data
                c.Crc32 = Me.Crc32
                If (Me.Binario IsNot Nothing) Then
                    c.Binario = New Byte(Me.Binario.Length - 1) {}
                    Me.Binario.CopyTo(c.Binario, 0)
                End If
                c.Ready = Me.Ready
                c.DoUpload = Me.DoUpload

                Return c
            End Function

        End Class

        Public Class FirmwareInfo
            Implements ICloneable

            Public Nome As String
            Public Hardware As String
            Public ResetDiagOffset As Integer
            Public NomeCalibOffset As Integer
            Public NomeCalibLen As Integer
            Public Data As String
            Public Crc32 As UInt32
            Public Binario As Byte()
            Public Ready As Boolean = False
            Public DoUpload As Boolean = False

            Public Sub New()
                Ready = False
                DoUpload = False
            End Sub

            Public Sub New(ByVal r As DataRow)
                Ready = False
                DoUpload = False
                Importa(r)
            End Sub

            ''' <summary>
            ''' Nome and Hardware go through ToString, so DBNull reads as empty text. The numeric
            ''' columns use CInt and CUInt and throw on empty or non-numeric text.
            ''' </summary>
            Public Sub Importa(ByVal r As DataRow)
                Nome = r.Item(EcuUpdater.SectionFirmware.Nome.ToString()).ToString()
                Hardware = r.Item(EcuUpdater.SectionFirmware.Hardware.ToString()).ToString()
                ResetDiagOffset = CInt(r.Item(EcuUpdater.SectionFirmware.ResetDiagOffset.ToString()))
                NomeCalibOffset = CInt(r.Item(EcuUpdater.SectionFirmware.NomeCalibOffset.ToString()))
                NomeCalibLen = CInt(r.Item(EcuUpdater.SectionFirmware.NomeCalibLen.ToString()))
                Data = CStr(r.Item(EcuUpdater.SectionFirmware.Data.ToString()))
                Crc32 = CUInt(r.Item(EcuUpdater.SectionFirmware.Crc32.ToString()))
                Binario = Base64.DecodeToBytes(CStr(r.Item(EcuUpdater.SectionFirmware.Binario.ToString())))

                Ready = True
            End Sub

            ''' <summary>
            ''' Uses the same copy of Binario into a new array as CalibrationInfo.Clone.
            ''' </summary>
            Public Function Clone() As Object Implements ICloneable.Clone
                Dim f As New EcuUpdater.Results.FirmwareInfo

                f.Nome = Me.Nome
                f.Hardware = Me.Hardware
                f.ResetDiagOffset = Me.ResetDiagOffset
                f.NomeCalibOffset = Me.NomeCalibOffset
                f.NomeCalibLen = Me.NomeCalibLen
                f.Data = Me.Data
                f.Crc32 = Me.Crc32
                If (Me.Binario IsNot Nothing) Then
                    f.Binario = New Byte(Me.Binario.Length - 1) {}
                    Me.Binario.CopyTo(f.Binario, 0)
                End If
                f.Ready = Me.Ready
                f.DoUpload = Me.DoUpload

                Return f
            End Function

        End Class

        Public fInfo As EcuUpdater.Results.FirmwareInfo
        Public cInfo As EcuUpdater.Results.CalibrationInfo

        ''' <summary>
        ''' Starts with empty records whose Ready is False.
        ''' </summary>
        Public Sub New()
            fInfo = New EcuUpdater.Results.FirmwareInfo
            cInfo = New EcuUpdater.Results.CalibrationInfo
        End Sub

        ''' <summary>
        ''' Stores the given objects themselves, not copies, so later changes through either
        ''' reference show in both.
        ''' </summary>
        Public Sub New(ByVal f As EcuUpdater.Results.FirmwareInfo, ByVal c As EcuUpdater.Results.CalibrationInfo)
            fInfo = f
            cInfo = c
        End Sub

    End Class

    ''' <summary>
    ''' Checks the name layout only: 21 characters, positions 0-1 upper-case A-Z, 2-7 digits, 18
    ''' either n or s, and 19-20 digits; positions 8-17 may be anything. For example, AB123456
    ''' followed by any ten characters and then n01 passes. A Nothing name throws on Length.
    ''' </summary>
    Public Shared Function CheckFirmwareName(ByVal nome As String) As Boolean

        ' firmware 21 caratteri
        If (nome.Length <> 21) Then
            Return False
        End If

        For i As Integer = 0 To 1 Step 1
            Dim a As Integer = Asc(nome(i))
            If Not ((a >= Asc("A") And a <= Asc("Z"))) Then
                Return False
            End If
        Next

        For i As Integer = 2 To 7 Step 1
            Dim a As Integer = Asc(nome(i))
            If Not (a >= Asc("0") And a <= Asc("9")) Then
                Return False
            End If
        Next

        Dim t As Integer = Asc(nome(18))
        ' [ns]
        If ((t = Asc("n")) = False And (t = Asc("s")) = False) Then
            Return False
        End If

        For i As Integer = 19 To 20 Step 1
            Dim a As Integer = Asc(nome(i))
            If Not (a >= Asc("0") And a <= Asc("9")) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the live row collection, so edits change dsPool directly and are saved only by a
    ''' later Write.
    ''' </summary>
    Public Function TableRows(ByVal s As EcuUpdater.Section) As DataRowCollection
        Dim t As String = s.ToString
        GetSubSectionNames(s)
        Return dsPool.Tables(t).Rows
    End Function


    ''' <summary>
    ''' Replaces every row of the section table with the grid's rows, then saves the whole package.
    ''' Cell i feeds the i-th enum column, so the grid's column order must follow the enum. A cell
    ''' index past the row's cells is caught and stored as an empty string.
    ''' </summary>
    Public Sub ImportDataGridRows(ByRef rows As DataGridViewRowCollection, ByVal s As EcuUpdater.Section)

        Dim t As String = s.ToString
        Dim dr As DataRow
        Dim ss As String()

        ' reset table
        Try
            ' Clearing a missing table throws, and the catch creates the table instead.
            dsPool.Tables(t).Rows.Clear()
        Catch ex As Exception
            SubSectionDW(s)
        End Try

        ss = GetSubSectionNames(s)

        For Each r As DataGridViewRow In rows

            dr = dsPool.Tables(t).NewRow()

            For i = 0 To (ss.Length - 1) Step 1
                Dim e As String
                Try
                    e = CStr(r.Cells(i).Value)
                Catch ex As System.Exception
                    e = ""
                End Try
                dr(ss(i)) = e
            Next

            dsPool.Tables(t).Rows.Add(dr)

        Next

        ' Write stamps BASIC with the current UTC time and saves to NomeFile.
        Write()

    End Sub

    ''' <summary>
    ''' Returns the first row whose name and hardware both match exactly, or Nothing.
    ''' </summary>
    Public Function SearchFirmware(ByVal nome_hw As String, ByVal nome_fw As String) As DataRow
        For Each row As DataRow In dsPool.Tables(EcuUpdater.Section.FIRMWARE.ToString).Rows
            If ((row(EcuUpdater.SectionFirmware.Nome.ToString) = nome_fw) And (row(EcuUpdater.SectionFirmware.Hardware.ToString) = nome_hw)) Then
                Return row
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' f must already exist because Importa fills it in place; on False it is left untouched.
    ''' </summary>
    Public Function SearchFirmware(ByVal nome_hw As String, ByVal nome_fw As String, ByRef f As EcuUpdater.Results.FirmwareInfo) As Boolean

        Dim r As DataRow = SearchFirmware(nome_hw, nome_fw)

        If (r Is Nothing = True) Then
            Return False
        End If

        f.Importa(r)

        Return True

    End Function

    ''' <summary>
    ''' Lists firmware names for the same hardware that share the current name's first three and
    ''' last three characters and carry a higher number in positions 3-7, or an equal one as well
    ''' when add_current_fw is True. For a current name AB123456…n01, n is 23456 and s1 is AB1, so
    ''' AB124000…n01 (24000) qualifies. Returns Nothing for an invalid current name and an empty
    ''' list when nothing qualifies.
    ''' </summary>
    Public Function SearchNewFirmwares(ByVal current_hw As String, ByVal current_fw As String, Optional ByVal add_current_fw As Boolean = False) As List(Of String)
        If (CheckFirmwareName(current_fw) = False) Then
            Return Nothing
        End If

        Dim t As String = EcuUpdater.Section.FIRMWARE.ToString

        Dim n As Integer = CInt(Val(current_fw.Substring(3, 5)))
        Dim s1 As String = current_fw.Substring(0, 3)
        Dim s2 As String = current_fw.Substring(18, 3)

        Dim n3 As New List(Of String)
        For Each r As DataRow In dsPool.Tables(t).Rows
            Dim v As String = CStr(r(EcuUpdater.SectionFirmware.Nome.ToString()))
            If ((CStr(r(EcuUpdater.SectionFirmware.Hardware.ToString)) = current_hw) AndAlso (v.StartsWith(s1) And v.EndsWith(s2))) Then
                ' A name that appears in several rows is listed once.
                If (n3.IndexOf(v) = -1) Then
                    If (CheckFirmwareName(v) = True) Then
                        Dim m As Integer = CInt(Val(v.Substring(3, 5)))
                        If (add_current_fw = True) Then
                            If (m >= n) Then
                                n3.Add(v)
                            End If
                        Else
                            If (m > n) Then
                                n3.Add(v)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Sorting then reversing gives descending order. With the first three characters equal and
        ' positions 3-7 fixed-width digits, the highest number comes first.
        n3.Sort()
        n3.Reverse()
        Return n3
    End Function

    ''' <summary>
    ''' A row matches when the board's calibration name starts with the row's Nome, so board
    ''' CAL01.MTP matches a row named CAL01, and a row with an empty Nome matches any calibration.
    ''' Firmware and hardware must equal the row's values. The first match in table order is
    ''' returned.
    ''' </summary>
    Public Function SearchCalibration(ByVal b As EcuUpdater.BoardInfo) As DataRow

        For Each row As DataRow In dsPool.Tables(EcuUpdater.Section.CALIBRATION.ToString).Rows
            If (b.Calibration.StartsWith(CStr(row(EcuUpdater.SectionCalibration.Nome.ToString))) And b.Firmware = row(EcuUpdater.SectionCalibration.Firmware.ToString) And b.Hardware = row(EcuUpdater.SectionFirmware.Hardware.ToString)) Then
                Return row
            End If
        Next

        Return Nothing
    End Function

    Public Function SearchCalibration(ByVal b As EcuUpdater.BoardInfo, ByRef f As EcuUpdater.Results.CalibrationInfo) As Boolean

        Dim r As DataRow = SearchCalibration(b)

        If (r Is Nothing = True) Then
            Return False
        End If

        f.Importa(r)

        Return True

    End Function

    ''' <summary>
    ''' Column 1 is Group by its position in SectionCalibration; each name is listed once and the
    ''' list is sorted.
    ''' </summary>
    Public Function GetCalibrationGroups() As List(Of String)

        Dim m As New List(Of String)

        For Each row As DataRow In dsPool.Tables(EcuUpdater.Section.CALIBRATION.ToString).Rows
            Dim temp As String = CStr(row.Item(1))
            If (m.IndexOf(temp) = -1) Then
                m.Add(temp)
            End If
        Next

        m.Sort()

        Return m
    End Function

    ''' <summary>
    ''' Among calibration rows of the chosen group for the board's hardware, picks the one with the
    ''' highest Rev. With revisions 3, 7, 5: -1 &lt; 3 imports 3, 3 &lt; 7 imports 7, and 7 &lt; 5
    ''' fails so 7 stays; ties keep the earlier row. It then loads the firmware that calibration
    ''' names for the same hardware. u is replaced only when True is returned.
    ''' </summary>
    Public Function FindUpdate(ByVal gruppo_selezionato As String, ByVal b_info As EcuUpdater.BoardInfo, ByRef u As EcuUpdater.Results) As Boolean

        ' trovo la calibrazione
        Dim c_info As New EcuUpdater.Results.CalibrationInfo

        For Each row As DataRow In dsPool.Tables(EcuUpdater.Section.CALIBRATION.ToString).Rows

            If (gruppo_selezionato = row(EcuUpdater.SectionCalibration.Group.ToString) And b_info.Hardware = row.Item(EcuUpdater.SectionCalibration.Hardware.ToString)) Then
                If (c_info.Rev < row.Item(EcuUpdater.SectionCalibration.Rev.ToString)) Then
                    c_info.Importa(row)
                    c_info.DoUpload = True
                End If
            End If

        Next

        ' se non c'è niente ok
        If (c_info.DoUpload = False) Then
            Return False
        End If

        ' leggo il firmware
        Dim f_info As New EcuUpdater.Results.FirmwareInfo

        ' The firmware is looked up by the calibration's Firmware field, not by the firmware the
        ' board runs.
        If (SearchFirmware(b_info.Hardware, c_info.Firmware, f_info) = False) Then
            ' manca firmware >>> LOG-Error
            Return False
        End If

        ' The firmware is flagged for upload only when the calibration needs a different firmware
        ' from the one the board runs.
        If (c_info.Firmware <> b_info.Firmware) Then f_info.DoUpload = True

        f_info.Ready = True

        ' finito
        u = New EcuUpdater.Results(f_info, c_info)
        Return True

    End Function

    ''' <summary>
    ''' Starts from the board's current calibration, whose DoUpload is False, and looks in its group
    ''' and hardware for a strictly higher Rev. False therefore means either that no match was found
    ''' or that the board already has the newest revision.
    ''' </summary>
    Public Function FindUpdate(ByVal b_info As EcuUpdater.BoardInfo, ByRef u As EcuUpdater.Results) As Boolean

        ' trovo la calibrazione
        Dim c_info As New EcuUpdater.Results.CalibrationInfo

        If (SearchCalibration(b_info, c_info) = False) Then
            Return False
        End If

        For Each row As DataRow In dsPool.Tables(EcuUpdater.Section.CALIBRATION.ToString).Rows

            If (c_info.Group = row(EcuUpdater.SectionCalibration.Group.ToString) And c_info.Hardware = row.Item(EcuUpdater.SectionCalibration.Hardware.ToString)) Then
                If (c_info.Rev < row.Item(EcuUpdater.SectionCalibration.Rev.ToString)) Then
                    c_info.Importa(row)
                    c_info.DoUpload = True
                End If
            End If

        Next

        ' se non c'è niente ok
        If (c_info.DoUpload = False) Then
            Return False
        End If

        ' leggo il firmware
        Dim f_info As New EcuUpdater.Results.FirmwareInfo

        If (SearchFirmware(b_info.Hardware, c_info.Firmware, f_info) = False) Then
            ' manca firmware >>> LOG-Error
            Return False
        End If

        If (c_info.Firmware <> b_info.Firmware) Then f_info.DoUpload = True

        f_info.Ready = True

        ' finito
        u = New EcuUpdater.Results(f_info, c_info)
        Return True

    End Function

    ''' <summary>
    ''' Returns the board's current calibration and its firmware without comparing revisions; both
    ''' DoUpload flags stay False.
    ''' </summary>
    Public Function GetUpdateInfo(ByVal b_info As EcuUpdater.BoardInfo, ByRef u As EcuUpdater.Results) As Boolean

        ' trovo la calibrazione
        Dim c_info As New EcuUpdater.Results.CalibrationInfo
        Dim f_info As New EcuUpdater.Results.FirmwareInfo

        If (SearchCalibration(b_info, c_info) = False) Then
            Return False
        End If

        If (SearchFirmware(b_info.Hardware, c_info.Firmware, f_info) = False) Then
            ' manca firmware >>> LOG-Error
            Return False
        End If

        ' finito
        u = New EcuUpdater.Results(f_info, c_info)
        Return True

    End Function

End Class
