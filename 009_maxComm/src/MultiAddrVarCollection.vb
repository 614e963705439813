''' <summary>
''' Serializes this list of IMultiAddrVar items into one byte buffer, giving each item a same-width
''' slot that begins with two bytes taken from its Offset.
''' </summary>
Public Class MultiAddrVarCollection
    Inherits List(Of IMultiAddrVar)

    Public Function ToByteArray() As Byte()

    Dim ret(Me.Count * bc.avx(4) - bc.avx(1)) As Byte

        For i As Integer = bc.avx(0) To Me.Count - bc.avx(1)
            Dim pos As Integer = i * bc.avx(4)
            ret(pos + bc.avx(0)) = Me(i).Offset >> bc.avx(9) And bc.avx(11)
            ret(pos + bc.avx(1)) = Me(i).Offset And bc.avx(11)
        Next

        Return ret

    End Function

End Class
