Public Module SysVarSign


    ' Elenco dei segni
    Public Text() As String = {"=", ">"}
    ' Id dei segni
    Public Id() As Byte = {1, 0}

    Public Function FindId(ByVal s As String) As Byte
        ' Parallel arrays: "=" gives 1, ">" gives 0; an unknown sign throws.
        Dim Index As Integer = Array.IndexOf(Text, s)
        Return Id(Index)
    End Function

End Module
