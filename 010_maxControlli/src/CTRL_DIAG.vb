' Holds diagnostic control definitions read as rows of named text fields and turns them into typed
' values and read requests. Each tag_CONTROLLO_DIAG wraps one row: its getters parse the base
' class text cells, and TakeConverter must run before anything that uses Converter.
' tag_CONTROLLO_DIAG_List keeps the rows, splits them by mode (0 errors, 1 actions, 2 reset
' button), saves them to text, and builds max_Message lists for error, current-status, log book,
' version and lifetime reads. The SysVar modules map between display texts and byte ids through
' parallel arrays.
Imports CommonLibVB

Public Class tag_CONTROLLO_DIAG
    Inherits tag_CONTROLLO_BASE

    ''' <summary>
    ''' An empty array, handed to the base class in the constructor, so no index sequence is pushed
    ''' for this control.
    ''' </summary>
    Private ReadOnly PUSH_INDEX(-1) As Integer   'vettore che contiene la sequenza dell'indice (da mettere in PUSH prima di Leggi o Scrivi)
    Public Converter As tag_Converter
    Private m_use_internal_converter As Boolean
    Public ReadOnly Property UseInternalConverter() As Boolean
        Get
            Return m_use_internal_converter
        End Get
    End Property
    ''' <summary>
    ''' Binds the shared converter whose name matches this row's CONVERTITORE cell. On no match only
    ''' the flag is cleared and Converter keeps whatever it held before.
    ''' </summary>
    Public Sub TakeConverter(ByRef cvList As tag_ConverterList) 'SerchIndex della stringConverter e assegnaggione al converter puntato True O....
        Dim indx As Integer = cvList.SearchIndex(ConverterNomeID)

        Select Case indx
            Case -1
                m_use_internal_converter = False
                Exit Sub
            Case Else
                Converter = cvList.Items(indx)
        End Select

        m_use_internal_converter = True
    End Sub

    ''' <summary>
    ''' Column names in ControlField order, so each enum value is also the index of its cell in the
    ''' base text array.
    ''' </summary>
    Dim ctrl_names() As String
#Region ".: PROPRIETA' :."
    Public Enum ControlField
        ID = 0
        NOME = 1
        OFFSET = 2
        TIPO = 3
        SEGNO = 4
        OPERATORE = 5
        MODO = 6
        CONVERTER = 7
        AZIONE = 8
        LEN = 9
        DEFAULT_VALUE = 10
        VECTOR_MAP = 11
        CURRENT_STATUS_OFFSET = 12
        LOG_BOOK_OFFSET = 13
    End Enum
#End Region
    Public Sub New()
        ' Fourteen slots, one per ControlField value from ID (0) to LOG_BOOK_OFFSET (13).
        Dim temp(13) As String
        temp(0) = "ID"
        temp(1) = "NOME"
        temp(ControlField.OFFSET) = "OFFSET"
        temp(ControlField.TIPO) = "TIPO"
        temp(ControlField.SEGNO) = "SEGNO"
        temp(ControlField.OPERATORE) = "OPERATORE"
        temp(ControlField.MODO) = "MODO"
        ' The CONVERTER field is stored under the column name CONVERTITORE.
        temp(ControlField.CONVERTER) = "CONVERTITORE"
        temp(ControlField.AZIONE) = "AZIONE"
        temp(ControlField.LEN) = "LEN"
        temp(ControlField.DEFAULT_VALUE) = "DEFAULT_VALUE"
        temp(ControlField.VECTOR_MAP) = "VECTOR_MAP"
        temp(ControlField.CURRENT_STATUS_OFFSET) = "CURRENT_STATUS_OFFSET"
        temp(ControlField.LOG_BOOK_OFFSET) = "LOG_BOOK_OFFSET"
        ctrl_names = temp

        ' Sizes the value array to the column count before the base class receives the names and
        ' clears every cell.
        value = New String(ctrl_names.Length - 1) {}
        MyBase.CTRL_NAME = ctrl_names
        MyBase.PUSH_INDEX = PUSH_INDEX
        MyBase.clear_all()
    End Sub
    Public ReadOnly Property ConverterNomeID() As String
        Get
            Return MyBase.text(ControlField.CONVERTER)
        End Get
    End Property
    Public ReadOnly Property NomeID() As String
        Get
            Return MyBase.text(ControlField.NOME).Trim
        End Get
    End Property
    ''' <summary>
    ''' Returns -1 when the cell cannot be converted to a number, for example when it holds
    ''' NO_OFFSET; check HasOffset to tell a missing offset apart from a real one.
    ''' </summary>
    Public ReadOnly Property Offset() As Short
        Get
            Dim ofs As Integer
            Try
                ofs = CType(MyBase.text(ControlField.OFFSET), Int32)
            Catch ex As Exception
                ofs = -1
            End Try

            Return ofs
        End Get
    End Property
    ''' <summary>
    ''' An offset counts as present unless the trimmed cell is empty or the literal NO_OFFSET.
    ''' </summary>
    Public ReadOnly Property HasOffset() As Boolean
        Get
            Return MyBase.text(ControlField.OFFSET).Trim <> "" AndAlso MyBase.text(ControlField.OFFSET).Trim <> "NO_OFFSET"
        End Get
    End Property
    ''' <summary>
    ''' Same parsing as Offset, with -1 for a non-numeric cell; BuildDiagMessages reads it only when
    ''' HasCurrentStatusOffset is true.
    ''' </summary>
    Public ReadOnly Property CurrentStatusOffset() As Short
        Get
            Dim cso As Integer
            Try
                cso = CType(MyBase.text(ControlField.CURRENT_STATUS_OFFSET), Int32)
            Catch ex As Exception
                cso = -1
            End Try

            Return cso
        End Get
    End Property
    Public ReadOnly Property HasCurrentStatusOffset() As Boolean
        Get
            Return MyBase.text(ControlField.CURRENT_STATUS_OFFSET).Trim <> "" AndAlso MyBase.text(ControlField.CURRENT_STATUS_OFFSET).Trim <> "NO_OFFSET"
        End Get
    End Property
    ''' <summary>
    ''' Same parsing as Offset; it becomes the base of every log book read built for this row.
    ''' </summary>
    Public ReadOnly Property LogBookOffset() As Short
        Get
            Dim lbo As Integer
            Try
                lbo = CType(MyBase.text(ControlField.LOG_BOOK_OFFSET), Int32)
            Catch ex As Exception
                lbo = -1
            End Try

            Return lbo
        End Get
    End Property
    Public ReadOnly Property HasLogBookOffset() As Boolean
        Get
            Return MyBase.text(ControlField.LOG_BOOK_OFFSET).Trim <> "" AndAlso MyBase.text(ControlField.LOG_BOOK_OFFSET).Trim <> "NO_OFFSET"
        End Get
    End Property
    ''' <summary>
    ''' Val returns 0 for an empty or non-numeric cell, so such rows are handled as errors (mode 0)
    ''' by the list filters.
    ''' </summary>
    Public ReadOnly Property ModoId() As Integer
        Get
            Return Val(MyBase.text(ControlField.MODO).Trim)
        End Get
    End Property
    Public ReadOnly Property ModoText() As String
        Get
            ' Converts the mode cell to a byte and maps it through SysVarDiag, so mode 2 shows as
            ' "5"; a cell that is not a byte, or an id not in the table, throws.
            Return SysVarDiag.FindText(CByte(MyBase.text(ControlField.MODO).Trim))
        End Get
    End Property
    Public ReadOnly Property TipoLength() As Byte
        Get
            Return CType(MyBase.text(ControlField.TIPO).Trim, Byte)
        End Get
    End Property
    Public ReadOnly Property Signed() As Boolean
        Get
            ' CType accepts "True"/"False" or a numeric string, where "0" gives False and any
            ' other number gives True.
            Return CType(MyBase.text(ControlField.SEGNO).Trim, Boolean)
        End Get
    End Property
    Public ReadOnly Property NomeAzione() As String
        Get
            Return MyBase.text(ControlField.AZIONE).Trim
        End Get
    End Property
    ''' <summary>
    ''' Holds either a single count or a rows-by-columns size such as "3x4".
    ''' </summary>
    Public ReadOnly Property Len() As String
        Get
            Return MyBase.text(ControlField.LEN).Trim
        End Get
    End Property
    ''' <summary>
    ''' Uses the part before X as the row count: "3x4" gives 3, "5" gives 5, and an empty cell gives
    ''' 0.
    ''' </summary>
    Public ReadOnly Property NumRighe() As Integer
        Get
            Dim ret As Integer
            Dim lenText As String = Len.ToUpper
            If lenText.Contains("X") Then
                ret = Val(lenText.Split("X"c)(0))
            Else
                ret = Val(lenText)
            End If
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' Uses the part after X as the column count, so "3x4" gives 4; without an X the value is a
    ''' single column.
    ''' </summary>
    Public ReadOnly Property NumColonne() As Integer
        Get
            Dim ret As Integer
            Dim lenText As String = Len.ToUpper
            If lenText.Contains("X") Then
                ret = Val(lenText.Split("X"c)(1))
            Else
                ret = 1
            End If
            Return ret
        End Get
    End Property
    Public ReadOnly Property DefaultValue() As String
        Get
            Return MyBase.text(ControlField.DEFAULT_VALUE).Trim
        End Get
    End Property
    ''' <summary>
    ''' Builds NumRighe * NumColonne cells from the "+"-separated DEFAULT_VALUE text, filling
    ''' missing entries with 0. With Len "2x2" and "1+2" the cells are 1, 2, 0, 0 before conversion.
    ''' </summary>
    Public Function DefualtValue_ToStringArray() As String()
        Dim ret(NumRighe * NumColonne - 1) As String
        ' RemoveEmptyEntries means "1++2" yields two values, not three.
        Dim vectorText() As String = DefaultValue.Split(New Char() {"+"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim vectorLen As Integer = vectorText.Length
        Try
            Dim indx As Integer = 0
            For riga As Integer = 0 To NumRighe - 1
                For col As Integer = 0 To NumColonne - 1
                    Dim val As Double = 0
                    If indx < vectorLen Then
                        val = Utils.String2Double(vectorText(indx))
                    Else
                        val = 0
                    End If
                    ' The Double is stored through implicit conversion into the String array.
                    ret(indx) = val
                    indx += 1
                Next col
            Next
            ' A second pass runs each cell through the converter when it is in Verbali mode and
            ' sets every cell to 0 in any other mode.
            For x As Integer = 0 To NumRighe * NumColonne - 1

                If Converter.CurrentMode = tag_Converter.Mode.Verbali Then
                    ret(x) = Converter.Compute(ret(x))
                Else
                    ret(x) = 0
                End If

            Next
            Return ret
        Catch ex As Exception
            MsgBox(NomeID + " => Default.", vbCritical + vbOKOnly, "Errore")
            Return Nothing
        End Try
    End Function
    Public ReadOnly Property VectorMap() As String
        Get
            Return MyBase.text(ControlField.VECTOR_MAP).Trim
        End Get
    End Property
    ''' <summary>
    ''' Parses VECTOR_MAP exactly as the default values are parsed, without the converter pass: one
    ''' "+"-separated number per cell, with 0 where entries run out.
    ''' </summary>
    Public Function VectorMap_ToStringArray() As String()
        Dim ret(NumRighe * NumColonne - 1) As String
        Dim vectorText() As String = VectorMap.Split(New Char() {"+"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim vectorLen As Integer = vectorText.Length
        Try

            Dim indx As Integer = 0
            For riga As Integer = 0 To NumRighe - 1
                For col As Integer = 0 To NumColonne - 1
                    Dim val As Double = 0
                    If indx < vectorLen Then
                        val = Utils.String2Double(vectorText(indx))
                    Else
                        val = 0
                    End If
                    ret(indx) = val
                    indx += 1
                Next col
            Next
            Return ret
        Catch ex As Exception
            MsgBox(NomeID + " => VectorMap.", vbCritical + vbOKOnly, "Errore")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Maps an error bit code to its VECTOR_MAP entry: code 0 uses cell 0, and a power of two 2^k
    ''' uses cell k+1. For code 8, Log2 is 3, so cell 4 is read and its text is converted to the
    ''' Integer result.
    ''' </summary>
    Public Function VectorMap_GetPos(ByVal codice_errore As Integer) As Integer
        Dim ret As Integer = 0
        If codice_errore > 0 Then
            ret = Math.Log(codice_errore, 2) + 1
        End If
        Return VectorMap_ToStringArray()(ret)
    End Function

    ''' <summary>
    ''' Reverse of VectorMap_GetPos. It finds the first cell whose value equals pos_errore and
    ''' returns 0 for cell 0, 2^(k-1) for cell k (cell 4 gives 8), and -1 when no cell matches.
    ''' </summary>
    Public Function VectorMap_GetError(ByVal pos_errore As Integer) As Integer
        Dim vectorMapStr_Array() As String = Me.VectorMap_ToStringArray
        Dim maxIndx As Integer = vectorMapStr_Array.Length - 1
        Dim indxFound As Integer = -1
        For x As Integer = 0 To maxIndx
            If CType(vectorMapStr_Array(x), Double) = pos_errore Then
                indxFound = x
                Exit For
            End If
        Next
        If indxFound = -1 Then
            Return -1
        ElseIf indxFound = 0 Then
            Return 0
        Else
            Dim ret As Double = 2 ^ (indxFound - 1)
            Return CInt(ret)
        End If
    End Function
    ''' <summary>
    ''' Returns an empty string unless a converter is bound and in Verbali mode; otherwise it
    ''' returns the verbal text id at pos.
    ''' </summary>
    Public Function ExtComboCurrentVerbalId(ByVal pos As Integer) As String
        If Converter Is Nothing Then
            Return ""
        ElseIf Not Converter.CurrentMode = tag_Converter.Mode.Verbali Then
            Return ""
        Else
            Return Converter.VerbalTextIds(pos)
        End If
    End Function
    Public Function Operatore() As Byte
        Return CType(MyBase.text(ControlField.OPERATORE).Trim, Byte)
    End Function
End Class
''' <summary>
''' Ordered collection of diagnostic rows. A row's position in Items becomes ListIndex in the
''' messages built from it, so reordering Items changes how replies map back to rows.
''' </summary>
Public Class tag_CONTROLLO_DIAG_List

#Region ":: Enum :."
    ''' <summary>
    ''' Standard and CurrentStatus are built by CTRL_getMessageErrors; LogBook, LogBooksVersion and
    ''' Lifetime each have a dedicated builder below.
    ''' </summary>
    Public Enum DiagOffsetType As Integer
        Standard = 0
        CurrentStatus = 1
        Lifetime = 2
        LogBook = 3
        LogBooksVersion = 4
        EnumDiagLista = 5
        EnumDiagFrameContent = 6
    End Enum
#End Region
    Public Items As New List(Of tag_CONTROLLO_DIAG)
    '----------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        Items.Clear()
    End Sub
    Public Sub Add(ByVal v As tag_CONTROLLO_DIAG)
        Items.Add(v)
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property
    Public Sub Clear()
        Items.Clear()
    End Sub
    ''' <summary>
    ''' Orders rows by NomeID with String.Compare.
    ''' </summary>
    Public Sub Sort()
        Items.Sort(AddressOf Compare_String)
    End Sub
    ''' <summary>
    ''' Overwrites the file with one header, taken from the first row, followed by each row's text.
    ''' Failing to open the file, or an empty list (Items(0) throws), returns False, and the writer
    ''' is closed on the failure path.
    ''' </summary>
    Public Function Save(ByVal txtFileName As String) As Boolean
        Dim sw As IO.StreamWriter
        Try
            sw = New IO.StreamWriter(txtFileName, False)
        Catch ex As Exception
            Return False
        End Try
        Try
            With sw
                .Write(Items(0).get_header())
                For Each v As tag_CONTROLLO_DIAG In Items
                    sw.Write(v.get_string())
                Next
                sw.Close()
            End With
            Return True
        Catch ex As Exception
            Try
                sw.Close()
            Catch ex2 As Exception
            End Try
            Return False
        End Try
    End Function

#Region ":: TYPE :."
    ''' <summary>
    ''' Counts the mode-0 rows that have a current-status offset, which equals the number of extra
    ''' CurrentStatus messages BuildDiagMessages adds.
    ''' </summary>
    Public Function CountErrorsWithCurrentStatus() As Integer
        Dim ret As Integer = 0
        For Each err As tag_CONTROLLO_DIAG In Get_Lista_Errori()
            If err.HasCurrentStatusOffset Then ret += 1
        Next
        Return ret
    End Function
#End Region
#Region ":: DIAGNOSTIC MESSAGES ::"
    ''' <summary>
    ''' Builds a single-value read for an error row at its standard or current-status offset.
    ''' Lifetime and log book types throw, and the EnumDiag values leave Offset as the new message
    ''' had it.
    ''' </summary>
    Private Function CTRL_getMessageErrors(ByVal listIndex As Integer, ByRef objDiagControl As tag_CONTROLLO_DIAG, ByVal offsetType As DiagOffsetType) As max_Message
        Dim ret As New max_Message
        With ret
            .ListIndex = listIndex
            Select Case offsetType
                Case DiagOffsetType.Standard
                    .Offset = objDiagControl.Offset
                Case DiagOffsetType.CurrentStatus
                    .Offset = objDiagControl.CurrentStatusOffset
                Case DiagOffsetType.Lifetime, DiagOffsetType.LogBook, DiagOffsetType.LogBooksVersion
                    Throw New Exception("Tipo Offset non valido per questa funzione: Devi crearti un Helper")
            End Select
            With ret
                ' Size comes from the TIPO cell, so a non-byte TIPO throws here.
                .Size = objDiagControl.TipoLength
                .Signed = objDiagControl.Signed
                .Len = 1
                .Mask = &HFFFFFFFFUI
                .Formato = ""
                .Scala = 1
                .IsDiagnosi = True
            End With
            .CurrentDiagOffsetType = offsetType
        End With
        Return ret
    End Function
    ''' <summary>
    ''' Each log book entry is six one-byte values, so entry n of a row starts at
    ''' LogBookFrames_Start.First + LogBookOffset + 6n. For LogBookOffset 10 and vectorIndex 4 that
    ''' is the start plus 34.
    ''' </summary>
    Private Function CTRL_getMessageLogBook(ByVal listIndex As Integer, ByRef objDiagControl As tag_CONTROLLO_DIAG, ByVal vectorIndex As Integer, ByVal CodiceErrore As Integer) As max_Message
        Return New max_Message With { _
        .ListIndex = listIndex, _
         .CodiceErrore = CodiceErrore, _
         .Offset = MagicNumber.LogBookFrames_Start.First + objDiagControl.LogBookOffset + vectorIndex * 6, _
         .Size = 1, _
         .Signed = False, _
         .Len = 6, _
         .Mask = &HFFFFFFFFUI, _
         .Formato = "", _
         .Scala = 1, _
         .IsDiagnosi = True, _
         .CurrentDiagOffsetType = DiagOffsetType.LogBook _
         }
    End Function
    ''' <summary>
    ''' One unsigned two-byte read at LogBookVersion_Start.First, with no owning row, so ListIndex
    ''' is left at its default.
    ''' </summary>
    Private Function CTRL_getMessageVersion() As max_Message
        Return New max_Message With { _
        .ListIndex = Nothing, _
         .Offset = MagicNumber.LogBookVersion_Start.First, _
         .Size = 2, _
         .Signed = False, _
         .Len = 1, _
         .Mask = &HFFFFFFFFUI, _
         .Formato = "", _
         .Scala = 1, _
         .IsDiagnosi = True, _
         .CurrentDiagOffsetType = DiagOffsetType.LogBooksVersion _
         }
    End Function
    ''' <summary>
    ''' One read of four unsigned four-byte values at LifeTime_Start.First, not tied to any row.
    ''' </summary>
    Private Function CTRL_getMessageLifeTime() As max_Message
        Return New max_Message With { _
        .ListIndex = Nothing, _
         .Offset = MagicNumber.LifeTime_Start.First, _
         .Size = 4, _
         .Signed = False, _
         .Len = 4, _
         .Mask = &HFFFFFFFFUI, _
         .Formato = "", _
         .Scala = 1, _
         .IsDiagnosi = True, _
         .CurrentDiagOffsetType = DiagOffsetType.Lifetime _
         }
    End Function

    ''' <summary>
    ''' For each mode-0 row in list order, adds a standard-offset message and, when the row has one,
    ''' a current-status message right after it, both carrying the row's index.
    ''' </summary>
    Public Function BuildDiagMessages() As List(Of max_Message)
        Dim ret As New List(Of max_Message)
        For i As Integer = 0 To Items.Count - 1
            If Items(i).ModoId = 0 Then
                Dim objDiag As tag_CONTROLLO_DIAG = Items(i)
                ret.Add(CTRL_getMessageErrors(i, objDiag, DiagOffsetType.Standard))
                If objDiag.HasCurrentStatusOffset Then
                    ret.Add(CTRL_getMessageErrors(i, objDiag, DiagOffsetType.CurrentStatus))
                End If
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' For each mode-0 row with a log book offset, looks up the row named in its AZIONE cell and
    ''' uses that row's vector map to place each verbal code of this row's converter. This needs
    ''' TakeConverter to have bound a converter and the AZIONE name to match an existing row.
    ''' </summary>
    Public Function BuildLogBookMessages() As List(Of max_Message)
        Dim ret As New List(Of max_Message)
        For i As Integer = 0 To Items.Count - 1
            If Items(i).ModoId = 0 Then
                Dim objDiag As tag_CONTROLLO_DIAG = Items(i)
                If objDiag.HasLogBookOffset Then
                    Dim LB_objDiag As tag_CONTROLLO_DIAG = Search(objDiag.NomeAzione)
                    For c As Integer = 0 To objDiag.Converter.VerbalX.Length - 1
                        Utils.AddStartingChar(objDiag.Converter.VerbalX(c).ToString("X"), "0"c, 8)
                        Dim err As Integer = objDiag.Converter.VerbalX(c)
                        ' The code is treated as a bit value: 8 selects vector map cell 4, whose
                        ' number becomes the entry index in the log book frame.
                        Dim vectorPos As Integer = LB_objDiag.VectorMap_GetPos(err)
                        ret.Add(CTRL_getMessageLogBook(i, objDiag, vectorPos, err))
                    Next
                End If
            End If
        Next
        ' The version read is added only when at least one log book message was built.
        If ret.Count > 0 Then ret.Add(CTRL_getMessageVersion())
        Return ret
    End Function
    ''' <summary>
    ''' Always a one-element list holding the lifetime read.
    ''' </summary>
    Public Function BuildLifeTimeMessages() As List(Of max_Message)
        Dim ret As New List(Of max_Message)
        ret.Add(CTRL_getMessageLifeTime())
        Return ret
    End Function

#End Region

#Region ":: BUILD ALL LISTA =>  errori, azioni ecc..con tipo di iniziale...operatore..valore di default iniziale... :."
    ''' <summary>
    ''' Rows whose mode cell reads 0, including empty or non-numeric mode cells, in list order.
    ''' </summary>
    Public Function Get_Lista_Errori() As List(Of tag_CONTROLLO_DIAG)
        Dim ret As New List(Of tag_CONTROLLO_DIAG)
        For Each d As tag_CONTROLLO_DIAG In Items
            If d.ModoId = 0 Then
                ret.Add(d)
            End If
        Next
        Return ret
    End Function
    Public Function Get_Lista_Azioni() As List(Of tag_CONTROLLO_DIAG)
        Dim ret As New List(Of tag_CONTROLLO_DIAG)
        For Each d As tag_CONTROLLO_DIAG In Items
            If d.ModoId = 1 Then
                ret.Add(d)
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns the first row with mode 2, or Nothing when there is none.
    ''' </summary>
    Public Function Get_Reset_Button() As tag_CONTROLLO_DIAG
        For Each d As tag_CONTROLLO_DIAG In Items
            If d.ModoId = 2 Then
                Return d
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region ":: SEARCH ELEMENT :."
    ''' <summary>
    ''' Returns the first row whose trimmed NomeID equals nome exactly (case-sensitive), or Nothing.
    ''' </summary>
    Public Function Search(ByVal nome As String) As tag_CONTROLLO_DIAG
        Dim indx As Integer = SearchIndex(nome)
        Select Case indx
            Case -1
                Return Nothing
            Case Else
                Return Items(indx)
        End Select
    End Function
    Public Function SearchIndex(ByVal nome As String) As Integer
        Dim SC As New ConverterNameMatcher(nome)
        Return Items.FindIndex(AddressOf SC.MatchesName)
    End Function

    ''' <summary>
    ''' Holds the searched name so its method can serve as the FindIndex predicate.
    ''' </summary>
    Private Class ConverterNameMatcher
        Dim cod As String = ""
        Public Sub New(ByVal c As String)
            cod = c
        End Sub
        Public Function MatchesName(ByVal o As tag_CONTROLLO_DIAG) As Boolean
            Return o.NomeID = cod
        End Function
    End Class
#End Region

#Region ":: COMPARE :."
    Private Function Compare_String(ByVal a As tag_CONTROLLO_DIAG, ByVal b As tag_CONTROLLO_DIAG) As Integer
        Return String.Compare(a.NomeID, b.NomeID)
    End Function

    Private Function Compare_Offset(ByVal a As tag_CONTROLLO_DIAG, ByVal b As tag_CONTROLLO_DIAG) As Integer
        Return String.Compare(CStr(CInt(a.Offset)), CStr(CInt(b.Offset)))
    End Function
#End Region
End Class


Public Module SysVarDiag
    ''' <summary>
    ''' Parallel tables, so the text at a position pairs with the id at the same position: id 2
    ''' displays as "5".
    ''' </summary>
    Public Text() As String = {"0", "1", "5"}
    Public Id() As Byte = {0, 1, 2}

#Region ":: CONVERTI TIPO TO TESTO :."
    ''' <summary>
    ''' A text or id not in its table makes IndexOf return -1, and the array access then throws.
    ''' </summary>
    Public Function FindId(ByVal s As String) As Byte
        Dim indx As Integer = Array.IndexOf(Text, s)
        Return Id(indx)
    End Function
    Public Function FindText(ByVal v As Byte) As String
        Dim indx As Integer = Array.IndexOf(Id, v)
        Return Text(indx)
    End Function
#End Region

End Module
Public Module SysVarType
    ''' <summary>
    ''' Both arrays start unset and must be filled in matching order before FindLen is called.
    ''' </summary>
    Public Text() As String
    Public Len() As Byte

    Public Function FindLen(ByVal type As String) As Byte
        Dim indx As Integer = Array.IndexOf(Text, type)
        Return Len(indx)
    End Function
End Module

Public Module SysVarMode
    ''' <summary>
    ''' "Parametro" pairs with id 1 and "Em_Param" with 0, the same mapping IdFromBool gives for
    ''' True and False.
    ''' </summary>
    Public Text() As String = {"Parametro", "Em_Param"}
    Public Id() As Byte = {1, 0}

#Region ":: CONVERTI TIPO TO TESTO :."
    Public Function IdFromBool(ByVal is_parametro As Boolean) As Byte
        Select Case is_parametro
            Case True
                Return 1
            Case False
                Return 0
        End Select
    End Function

    Public Function FindId(ByVal mode_text As String) As Byte
        Dim indx As Integer = Array.IndexOf(Text, mode_text)
        Return Id(indx)
    End Function

    Public Function FindText(ByVal mode_id As Byte) As String
        Dim indx As Integer = Array.IndexOf(Id, mode_id)
        Return Text(indx)
    End Function
#End Region
End Module

Public Module SysVarOper
    ''' <summary>
    ''' Unset parallel tables, to be filled in matching order before FindId or FindText is used; a
    ''' value missing from its table throws on lookup.
    ''' </summary>
    Public Text() As String
    Public Id() As Byte

#Region ":: CONVERTI TIPO TO TESTO :."
    Public Function FindId(ByVal utente_text As String) As Byte
        Dim indx As Integer = Array.IndexOf(Text, utente_text)
        Return Id(indx)
    End Function

    Public Function FindText(ByVal utente_id As Byte) As String
        Dim indx As Integer = Array.IndexOf(Id, utente_id)
        Return Text(indx)
    End Function
#End Region
End Module
