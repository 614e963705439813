''' <summary>
''' List of memory maps whose FindByName returns the first map with an exactly matching name, or
''' Nothing.
''' </summary>
<Serializable()> _
Public Class MemoryMapCollection
    Inherits List(Of MemoryMap)
    Public Function FindByName(ByVal p_name As String) As MemoryMap
        For Each i As MemoryMap In Me
            If i.Name = p_name Then
                Return i
            End If
        Next
        Return Nothing
    End Function
End Class
