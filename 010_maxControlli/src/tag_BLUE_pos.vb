''' <summary>
''' One cell of the Blue layout: the control code shown at a row and column, on a tab or on the bar.
''' </summary>
Public Class tag_BLUE_pos
    Inherits tag_CONTROLLO_BASE

    Public Enum CTRL_ID
        CODICE = 0
        ROW
        COL
        ID_TAB
    End Enum

    Private INDEX() As Integer = {}
    Public IsParametro As Boolean = False

    Public Sub New()
        Dim CTRLS() As String = [Enum].GetNames(GetType(CTRL_ID))
        ReDim value(CTRLS.Length - 1)
        CTRL_NAME = CTRLS
        PUSH_INDEX = INDEX
        clear_all()
    End Sub

    ''' <summary>
    ''' The cell belongs to the bar, not to a tab.
    ''' </summary>
    Public Sub SetBarra()
        clear("id_tab")
    End Sub

    Public Sub SetTabIndex(ByVal id_tab As Integer)
        add("id_tab", id_tab.ToString)
    End Sub
End Class
