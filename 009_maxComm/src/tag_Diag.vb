''' <summary>
''' Serializable record that pairs an identifier with an array of values and an error code, which
''' defaults to an empty string.
''' </summary>
<Serializable()> _
Public Class tag_Diag
    Public NomeId As String
    Public Values() As String
    Public CodiceErrore As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal nome_id As String, ByVal current_values() As String, ByVal codice_errore As String)
        NomeId = nome_id
        Values = current_values
        CodiceErrore = codice_errore
    End Sub
End Class
