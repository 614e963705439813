Imports max_Controlli

''' <summary>
''' Collects diagnostic errors under one identifier. The constructor creates an empty Errori list,
''' so callers can add to it straight away.
''' </summary>
Public Class cDiagnosiGruppo
	Public Class cErrore
		Public Codice As Integer
		Public Messaggio As String
		Public Sub New(ByVal cod As Integer, ByVal msg As String)
			Codice = cod
			Messaggio = msg
		End Sub
	End Class

	Public NomeId As String
	Public Errori As List(Of cErrore)
    ''' <summary>
    ''' Defaults to the Standard offset type with no current-status offset until a caller changes
    ''' them.
    ''' </summary>
    Public CurrentDiagOffsetType As tag_CONTROLLO_DIAG_List.DiagOffsetType = tag_CONTROLLO_DIAG_List.DiagOffsetType.Standard
    Public HasCurrentStatusOffset As Boolean = False
    Public Sub New(ByVal nome_id As String)
		NomeId = nome_id
		Errori = New List(Of cErrore)

	End Sub


End Class
