''' <summary>
''' Hidden-string lookup: a placeholder that returns its key as decimal text.
''' </summary>
Friend Module StringTable
    Friend Function fd(ByVal key As Integer) As String
        Return key.ToString()
    End Function
End Module

''' <summary>
''' Hidden-number lookup: a placeholder that returns its key.
''' </summary>
Friend Module EmbeddedData
    Friend Function GetInt(ByVal key As Integer) As Integer
        Return key
    End Function
End Module
