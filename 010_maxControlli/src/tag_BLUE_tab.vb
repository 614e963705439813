''' <summary>
''' Holds one tab record whose fields are named by CTRL_ID. The constructor sizes the base value
''' array to one slot per enum name, passes those names as CTRL_NAME with an empty PUSH_INDEX, and
''' then clears everything, so enum order fixes each field's slot. IdTab, H_Rows and W_Cols trim
''' their text and return -1 when it is blank. Otherwise they return Val's result, so non-numeric
''' text gives 0. IsBasic is true only for the exact trimmed text "Basic". Utente maps that case to
''' 0 and any other text to 2, the same values as OPR_BASIC and OPR_ADVANCED.
''' </summary>
Public Class tag_BLUE_tab
    Inherits tag_CONTROLLO_BASE

    Private INDEX() As Integer = {}
    Public Sub New()
        Dim CTRLS() As String = [Enum].GetNames(GetType(CTRL_ID))
        ReDim value(CTRLS.Length - 1)
        CTRL_NAME = CTRLS
        PUSH_INDEX = INDEX
        clear_all()
    End Sub

    Public Enum CTRL_ID
        ID_TAB = 0
        NOME
        OPERATORE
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
        H_ROWS
        W_COLS
        GLOBAL_LABEL
    End Enum

    Public ReadOnly Property IdTab() As Integer
        Get
            Dim _value As String = text(CTRL_ID.ID_TAB).Trim
            Select Case _value
                Case ""
                    Return -1
                Case Else
                    Return Val(_value)
            End Select
        End Get
    End Property
    Public ReadOnly Property Nome() As String
        Get
            Return text(CTRL_ID.NOME).Trim
        End Get
    End Property
    Public ReadOnly Property IsBasic() As Boolean
        Get
            Return text(CTRL_ID.OPERATORE).Trim = "Basic"
        End Get
    End Property
    Public ReadOnly Property Utente() As Integer
        Get
            If IsBasic Then
                Return 0
            Else
                Return 2
            End If
        End Get
    End Property
    Public ReadOnly Property H_Rows() As Integer
        Get
            Dim _value As String = text(CTRL_ID.H_ROWS).Trim
            Select Case _value
                Case ""
                    Return -1
                Case Else
                    Return Val(_value)
            End Select
        End Get
    End Property
    Public ReadOnly Property W_Cols() As Integer
        Get
            Dim _value As String = text(CTRL_ID.W_COLS).Trim
            Select Case _value
                Case ""
                    Return -1
                Case Else
                    Return Val(_value)
            End Select
        End Get
    End Property

End Class
