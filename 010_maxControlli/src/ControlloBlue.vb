' Describes one configurable control whose settings are stored as text entries indexed by the
' ControlId enumeration, and exposes typed read-only views over some of those entries. The
' constructor sizes the inherited storage from the enumeration names, so the enum order fixes each
' setting's slot. Combo choices are held as BlueComboItem objects keyed by an integer value;
' SetComboItemVars and SetComboItemPars find one by value and replace its lists of variable and
' parameter ids. BlueCheckItems keeps the same kind of id lists for a check control, with one list
' per state.
Imports CommonLibVB.Utils
Public Class tag_CONTROLLO_BLUE
    Inherits tag_CONTROLLO_BASE
    ''' <summary>
    ''' Member order matters: each ordinal is a slot in the inherited storage and in the name list.
    ''' IdTableColVar and IdTableRowVar depend on each *_ID_VET_BREAKPS member being followed
    ''' directly by its *_ID_VAR member. Inserting a member shifts every later slot.
    ''' </summary>
    Enum ControlId
        ID_GUI
        IDENTIFICATORE
        UNITA
        TIPO
        LSB
        DEFAULT_VALUE
        FIXDEF
        MIN
        MAX
        MASCHERA
        OPERATORE
        CONVERSIONE_TIPO_CONV
        CONVERSIONE_A
        CONVERSIONE_B
        CONVERSIONE_C
        CONVERSIONE_D
        CONVERSIONE_E
        GRAFICA_CATEGORIA
        GRAFICA_INCDEC_BUTTON
        GRAFICA_INC_VALORE
        GRAFICA_SCALA
        GRAFICA_NUM_RIGHE
        GRAFICA_NUM_COLONNE
        GRAFICA_FORMATO
        GRAFICA_DEF_VAL
        GRAFICA_NUM_BYTES
        GRAFICA_ID_AZIONE
        GRAFICA_ID_VAR_FUNECU
        GRAFICA_PRIMA_COLONNA_ID_VET_BREAKPS
        GRAFICA_PRIMA_COLONNA_ID_VAR
        GRAFICA_PRIMA_RIGA_ID_VET_BREAKPS
        GRAFICA_PRIMA_RIGA_ID_VAR
        ETICHETTA_ITALIANO
        ETICHETTA_ENGLISH
        ETICHETTA_UNGARIAN
        ETICHETTA_GERMAN
        ETICHETTA_DUTCH
        ETICHETTA_FRENCH
        ETICHETTA_SPANISH
        ETICHETTA_RUSSIAN
        ETICHETTA_CHINESE
        ETICHETTA_TURKISH
        ETICHETTA_PORTUGUESE
        ETICHETTA_POLISH
        ETICHETTA_CZECH
        ETICHETTA_SERBIAN
        COMMENTO_ITALIANO
        COMMENTO_ENGLISH
        COMMENTO_UNGARIAN
        COMMENTO_GERMAN
        COMMENTO_DUTCH
        COMMENTO_FRENCH
        COMMENTO_SPANISH
        COMMENTO_RUSSIAN
        COMMENTO_CHINESE
        COMMENTO_TURKISH
        COMMENTO_PORTUGUESE
        COMMENTO_POLISH
        COMMENTO_CZECH
        COMMENTO_SERBIAN
        COMBO_TEMP_ITALIANO
        COMBO_TEMP_ENGLISH
        COMBO_TEMP_UNGARIAN
        COMBO_TEMP_GERMAN
        COMBO_TEMP_DUTCH
        COMBO_TEMP_FRENCH
        COMBO_TEMP_SPANISH
        COMBO_TEMP_RUSSIAN
        COMBO_TEMP_CHINESE
        COMBO_TEMP_TURKISH
        COMBO_TEMP_PORTUGUESE
        COMBO_TEMP_POLISH
        COMBO_TEMP_CZECH
        COMBO_TEMP_SERBIAN
        ERRORE_TEMP_ITALIANO
        ERRORE_TEMP_ENGLISH
        ERRORE_TEMP_UNGARIAN
        ERRORE_TEMP_GERMAN
        ERRORE_TEMP_DUTCH
        ERRORE_TEMP_FRENCH
        ERRORE_TEMP_SPANISH
        ERRORE_TEMP_RUSSIAN
        ERRORE_TEMP_CHINESE
        ERRORE_TEMP_TURKISH
        ERRORE_TEMP_PORTUGUESE
        ERRORE_TEMP_POLISH
        ERRORE_TEMP_CZECH
        ERRORE_TEMP_SERBIAN
        AZIONE_TEMP_ITALIANO
        AZIONE_TEMP_ENGLISH
        AZIONE_TEMP_UNGARIAN
        AZIONE_TEMP_GERMAN
        AZIONE_TEMP_DUTCH
        AZIONE_TEMP_FRENCH
        AZIONE_TEMP_SPANISH
        AZIONE_TEMP_RUSSIAN
        AZIONE_TEMP_CHINESE
        AZIONE_TEMP_TURKISH
        AZIONE_TEMP_PORTUGUESE
        AZIONE_TEMP_POLISH
        AZIONE_TEMP_CZECH
        AZIONE_TEMP_SERBIAN
    End Enum
    ''' <summary>
    ''' Assigned to the inherited PUSH_INDEX. The value 26 is the ordinal of GRAFICA_ID_AZIONE in
    ''' ControlId, so it must be updated if members before that one are added or removed.
    ''' </summary>
    Private INDEX() As Integer = {26}
    ''' <summary>
    ''' Searched linearly by Valore. If two items share a value, only the first one is ever reached
    ''' by the setters below.
    ''' </summary>
    Public myBlueComboItemList As New List(Of BlueComboItem)
    Public myBlueCheckItems As New BlueCheckItems

    ''' <summary>
    ''' Finds the first item whose Valore equals valore and replaces its variable ids with those
    ''' parsed from id_var. If no item matches, it throws, so items must already be in
    ''' myBlueComboItemList before their ids are set.
    ''' </summary>
    Public Sub SetComboItemVars(ByVal valore As Integer, ByVal id_var As String)
        For Each obj As BlueComboItem In myBlueComboItemList
            If obj.Valore = valore Then
                obj.VisibleVars(id_var)
                Exit Sub
            End If
        Next
        Throw New Exception("errore xml combo item vars")
    End Sub

    ''' <summary>
    ''' Works like SetComboItemVars but replaces the parameter ids of the matching item. It also
    ''' throws when no item has the given value.
    ''' </summary>
    Public Sub SetComboItemPars(ByVal valore As Integer, ByVal id_par As String)
        For Each obj As BlueComboItem In myBlueComboItemList
            If obj.Valore = valore Then
                obj.VisiblePars(id_par)
                Exit Sub
            End If
        Next
        Throw New Exception("errore xml combo item vars")
    End Sub

    ''' <summary>
    ''' The enum name array sets the length of value (one slot per member, 102 here) and becomes
    ''' CTRL_NAME, so the names and the storage always have the same length. Both are set before
    ''' clear_all runs.
    ''' </summary>
    Public Sub New()
        Dim dummy() As String = [Enum].GetNames(GetType(ControlId))
        ReDim value(0 To dummy.Length - 1)
        CTRL_NAME = dummy
        PUSH_INDEX = INDEX
        Me.clear_all()
        myBlueComboItemList.Clear()
    End Sub

    ''' <summary>
    ''' Each Is* property compares the trimmed GRAFICA_CATEGORIA text with one fixed string.
    ''' Surrounding spaces are ignored, and since the strings differ, at most one of these
    ''' properties is true at a time.
    ''' </summary>
    Public ReadOnly Property IsParCheck() As Boolean
        Get
            Return GraficaCategoria = "PAR_CHECK"
        End Get
    End Property

    Public ReadOnly Property IsParCombo() As Boolean
        Get
            Return GraficaCategoria = "PAR_COMBO"
        End Get
    End Property

    Public ReadOnly Property IsParTable() As Boolean
        Get
            Return GraficaCategoria = "PAR_TABLE"
        End Get
    End Property

    Public ReadOnly Property IsDiagErrore() As Boolean
        Get
            Return GraficaCategoria = "DIAG_ERRORE"
        End Get
    End Property

    Public ReadOnly Property IsDiagAzione() As Boolean
        Get
            Return GraficaCategoria = "DIAG_AZIONE"
        End Get
    End Property

    Public ReadOnly Property IsDiagReset() As Boolean
        Get
            Return GraficaCategoria = "DIAG_RESET"
        End Get
    End Property

    ''' <summary>
    ''' A blank entry yields -1, meaning not set. Otherwise Val reads the leading number, so "12x"
    ''' gives 12, and text with no leading digits gives 0, which looks the same as a real id 0.
    ''' </summary>
    Public ReadOnly Property IdDiagAzione() As Integer
        Get
            Dim tmp As String = text(ControlId.GRAFICA_ID_AZIONE).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A blank entry gives 0 here rather than the -1 that the id properties return, so callers
    ''' cannot tell a blank entry from an explicit 0.
    ''' </summary>
    Public ReadOnly Property EditNumByte() As Integer
        Get
            Dim tmp As String = text(ControlId.GRAFICA_NUM_BYTES).Trim
            Select Case tmp
                Case Is = ""
                    Return 0
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Reads the first-column breakpoint entry using the same blank-to--1 and Val rules as
    ''' IdDiagAzione.
    ''' </summary>
    Public ReadOnly Property IdTablePallino() As Integer
        Get
            Dim tmp As String = text(ControlId.GRAFICA_PRIMA_COLONNA_ID_VET_BREAKPS).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Reads the same entry as IdTablePallino, so the two properties always return equal values.
    ''' </summary>
    Public ReadOnly Property IdTableColHeader() As Integer
        Get
            Dim tmp As String = text(ControlId.GRAFICA_PRIMA_COLONNA_ID_VET_BREAKPS).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Reads the first-row breakpoint entry with the same parsing rules.
    ''' </summary>
    Public ReadOnly Property IdTableRowHeader() As Integer
        Get
            Dim tmp As String = text(ControlId.GRAFICA_PRIMA_RIGA_ID_VET_BREAKPS).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    Public ReadOnly Property IdTableColVar() As Integer
        Get
            ' Adding 1 to the enum member selects GRAFICA_PRIMA_COLONNA_ID_VAR, the next member,
            ' which is why the enum order must be kept.
            Dim tmp As String = text(ControlId.GRAFICA_PRIMA_COLONNA_ID_VET_BREAKPS + 1).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    Public ReadOnly Property IdTableRowVar() As Integer
        Get
            ' Adding 1 selects GRAFICA_PRIMA_RIGA_ID_VAR in the same way.
            Dim tmp As String = text(ControlId.GRAFICA_PRIMA_RIGA_ID_VET_BREAKPS + 1).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A blank ID_GUI gives -1. Otherwise the leading number is read, and a fractional text such as
    ''' "3.5" is rounded when converted to Integer.
    ''' </summary>
    Public ReadOnly Property IdGui() As Integer
        Get
            Dim tmp As String = text(ControlId.ID_GUI).Trim
            Select Case tmp
                Case Is = ""
                    Return -1
                Case Else
                    Return Val(tmp)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the trimmed text as is, with no conversion, so a blank entry gives an empty string.
    ''' </summary>
    Public ReadOnly Property Identificatore() As String
        Get
            Return text(ControlId.IDENTIFICATORE).Trim
        End Get
    End Property

    Public ReadOnly Property GraficaCategoria() As String
        Get
            Return text(ControlId.GRAFICA_CATEGORIA).Trim
        End Get
    End Property

End Class

''' <summary>
''' Index 0 holds ids for the unchecked state and index 1 for the checked state. New creates lists
''' only in these two slots, so the other three stay Nothing.
''' </summary>
Public Class BlueCheckItems

    Public IdVarsVisibili(0 To 4) As List(Of Integer)
    Public IdParsVisibili(0 To 4) As List(Of Integer)

    Sub New()
        IdVarsVisibili(0) = New List(Of Integer)
        IdVarsVisibili(1) = New List(Of Integer)

        IdParsVisibili(0) = New List(Of Integer)
        IdParsVisibili(1) = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' The checked flag picks slot 1, otherwise slot 0. That list is cleared, and then each split
    ''' token is converted with CInt. A non-numeric token throws and leaves the list holding only
    ''' the tokens before it.
    ''' </summary>
    Public Sub VisibleVars(ByVal checked As Boolean, ByVal id_var As String)
        Dim tmp() As String = XmlSplit(id_var)
        Dim j As Integer = 0
        If checked Then j = 1
        IdVarsVisibili(j).Clear()
        For i As Integer = 0 To tmp.Length - 1
            Dim puntavar As Integer = CInt(tmp(i))
            IdVarsVisibili(j).Add(puntavar)
        Next
    End Sub

    ''' <summary>
    ''' Works like VisibleVars but fills the parameter lists, with the same clear-then-fill order
    ''' and the same behaviour on a bad token.
    ''' </summary>
    Public Sub VisiblePars(ByVal checked As Boolean, ByVal id_par As String)
        Dim tmp() As String = XmlSplit(id_par)
        Dim j As Integer = 0
        If checked Then j = 1
        IdParsVisibili(j).Clear()
        For i As Integer = 0 To tmp.Length - 1
            Dim puntva As Integer = CInt(tmp(i))
            IdParsVisibili(j).Add(puntva)
        Next
    End Sub
End Class

''' <summary>
''' One combo entry: Valore is the key that tag_CONTROLLO_BLUE searches on, TestoId is stored as
''' given, and the two lists hold the ids set through VisibleVars and VisiblePars.
''' </summary>
Public Class BlueComboItem

    Public Valore As Integer
    Public TestoId As String
    Public IdVarsVisibili As New List(Of Integer)
    Public IdParsVisibili As New List(Of Integer)

    Public Sub New(ByVal _valore As Integer, ByVal _testoid As String)
        Valore = _valore
        TestoId = _testoid
    End Sub

    ''' <summary>
    ''' Replaces rather than appends. The list is emptied first, then filled token by token, so a
    ''' CInt failure partway through leaves only the ids converted before the bad token.
    ''' </summary>
    Public Sub VisibleVars(ByVal id_var As String)
        Dim tmp() As String = XmlSplit(id_var)
        IdVarsVisibili.Clear()
        For i As Integer = 0 To tmp.Length - 1
            Dim puntavar As Integer = CInt(tmp(i))
            IdVarsVisibili.Add(puntavar)
        Next
    End Sub

    ''' <summary>
    ''' Same clear-then-fill steps as VisibleVars, applied to the parameter ids.
    ''' </summary>
    Public Sub VisiblePars(ByVal id_par As String)
        Dim tmp() As String = XmlSplit(id_par)
        IdParsVisibili.Clear()
        For i As Integer = 0 To tmp.Length - 1
            Dim puntva As Integer = CInt(tmp(i))
            IdParsVisibili.Add(puntva)
        Next
    End Sub
End Class
