Imports CommonLibVB

''' <summary>
''' A calibration parameter or table of the TABLE section. A table names its header vectors and the
''' variables on its axes in TABELLA_* fields; TakeTableExtInfo resolves them in the list. With power
''' limits (a licence setting) MIN_LIMITATO and MAX_LIMITATO, where set, bound the values instead of
''' MIN and MAX. MIN, MAX and the limits hold one value or "+"-separated values, one per cell.
''' </summary>
Public Class tag_CONTROLLO_MAX
    Inherits tag_CONTROLLO_BASE

    Public Enum FieldsControlloMax
        ID = 0
        NOME
        OFFSET
        TIPO
        SEGNO
        OPERATORE
        MODO
        LEN
        UNITA
        FORMATO
        INCREMENTO
        MIN
        MAX
        MIN_LIMITATO
        MAX_LIMITATO
        DEFAULT_VALUE
        CONVERTITORE
        TABELLA_HEADER_RIGHE
        TABELLA_HEADER_COLONNE
        TABELLA_VAR_RIGA
        TABELLA_VAR_COLONNA
    End Enum

    Private ReadOnly m_power_limits As Boolean
    Public Converter As tag_Converter
    Public Table_RowsHeader As tag_CONTROLLO_MAX
    Public Table_ColsHeader As tag_CONTROLLO_MAX
    Public Table_RowVar As tag_CONTROLLO_MAX
    Public Table_ColVar As tag_CONTROLLO_MAX

    Public Sub New(ByVal has_power_limits As Boolean)
        m_power_limits = has_power_limits
        CTRL_NAME = [Enum].GetNames(GetType(FieldsControlloMax))
        value = New String(CTRL_NAME.Length - 1) {}
        PUSH_INDEX = New Integer() {}
        clear_all()
    End Sub

    Public Sub TakeConverter(ByRef cvList As tag_ConverterList)
        Dim indx As Integer = cvList.SearchIndex(text(FieldsControlloMax.CONVERTITORE))
        If indx >= 0 Then Converter = cvList.Items(indx)
    End Sub

    Public Sub TakeTableExtInfo(ByRef list As tag_CONTROLLO_MAX_List)
        Table_RowsHeader = list.Search(text(FieldsControlloMax.TABELLA_HEADER_RIGHE).Trim)
        Table_ColsHeader = list.Search(text(FieldsControlloMax.TABELLA_HEADER_COLONNE).Trim)
        Table_RowVar = list.Search(text(FieldsControlloMax.TABELLA_VAR_RIGA).Trim)
        Table_ColVar = list.Search(text(FieldsControlloMax.TABELLA_VAR_COLONNA).Trim)
    End Sub

    Public ReadOnly Property NomeID() As String
        Get
            Return text(FieldsControlloMax.NOME).Trim
        End Get
    End Property
    Public ReadOnly Property Unit() As String
        Get
            Return text(FieldsControlloMax.UNITA).Trim
        End Get
    End Property
    Public ReadOnly Property Formato() As String
        Get
            Return text(FieldsControlloMax.FORMATO).Trim
        End Get
    End Property
    Public ReadOnly Property Incremento() As String
        Get
            Return text(FieldsControlloMax.INCREMENTO).Trim
        End Get
    End Property

    Public Function TableMax() As Double()
        Return Limits(FieldsControlloMax.MAX, FieldsControlloMax.MAX_LIMITATO)
    End Function
    Public Function TableMin() As Double()
        Return Limits(FieldsControlloMax.MIN, FieldsControlloMax.MIN_LIMITATO)
    End Function

    Private Function Limits(ByVal field As FieldsControlloMax, ByVal limited As FieldsControlloMax) As Double()
        Dim s As String = text(field)
        If m_power_limits AndAlso text(limited).Trim <> "" Then s = text(limited)
        Return s.Split(New Char() {"+"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) Utils.String2Double(v.Trim)).ToArray()
    End Function

    ''' <summary>
    ''' The highest of the values, or 0 when there are none.
    ''' </summary>
    Public Shared Function FindMax(ByVal values() As Double) As Decimal
        If values.Length = 0 Then Return 0
        Return CDec(values.Max())
    End Function
    Public Shared Function FindMin(ByVal values() As Double) As Decimal
        If values.Length = 0 Then Return 0
        Return CDec(values.Min())
    End Function
End Class

Public Class tag_CONTROLLO_MAX_List
    Public Items As New List(Of tag_CONTROLLO_MAX)

    Public Sub Add(ByVal v As tag_CONTROLLO_MAX)
        Items.Add(v)
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property
    Public Sub Sort()
        Items.Sort(Function(a, b) String.Compare(a.NomeID, b.NomeID))
    End Sub
    ''' <summary>
    ''' The first entry with that name, or Nothing.
    ''' </summary>
    Public Function Search(ByVal nome As String) As tag_CONTROLLO_MAX
        Return Items.Find(Function(c) c.NomeID = nome)
    End Function
End Class
