''' <summary>
''' Describes one message field by offset, size, signedness, mask, format and scale, with optional
''' diagnostic details and a bound object and control. Read values are kept as strings in Vread, and
''' write values as bytes in Vwrite. Add_Write_Values empties Vwrite, then encodes each string into
''' Size bytes, passing conv through when it is given.
''' </summary>
Public Class max_Message
    Public ListIndex As Integer
    Public Offset As Integer
    Public Size As Integer
    Public Signed As Boolean
    Public Len As Integer
    Public Mask As UInteger
    Public Formato As String
    Public Scala As Double

    Public IsDiagnosi As Boolean = False
    Public CodiceErrore As Integer = 0
    Public CurrentDiagOffsetType As tag_CONTROLLO_DIAG_List.DiagOffsetType = 0

    Public Obj As maxObjG = Nothing
    Public Control As Object = Nothing

    Public Vread As New List(Of String)
    Public Vwrite As New tag_EcuVal
    Public Sub Add_Write_Values(ByRef values() As String, ByRef conv As tag_Converter)
        Vwrite.Clear()
        If conv Is Nothing Then
            For Each v As String In values
                Vwrite.Add(v, Size, Nothing)
            Next
        Else
            For Each v As String In values
                Vwrite.Add(v, Size, conv)
            Next
        End If
    End Sub
End Class
