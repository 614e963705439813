''' <summary>
''' Collects bytes in Items. The string overload parses the value, maps it through conv.ToEcu when
''' conv is given, and appends size bytes from User2Ecu. User2Ecu adds 256^m until a negative value
''' is non-negative, then writes from the highest index down and caps each byte at 255, so buffer(0)
''' is the least significant byte. For example, 300 with size 2 appends 2C 01, and -1 with size 2
''' wraps to 65535 and appends FF FF.
''' </summary>
Public Class tag_EcuVal
    'classe utilizzata per compilare il messaggio da scrivere sull'ecu
    Public Items As New List(Of Byte)()
    Public Sub Add(ByVal user_value As String, ByVal size As Integer, conv As tag_Converter)
        Dim _user_value As Double = CommonLibVB.Utils.String2Double(user_value)
        If Not (conv Is Nothing) Then _user_value = conv.ToEcu(_user_value, 0)

        Dim buffer() As Byte = User2Ecu(_user_value, size)
        Dim sz As Integer = size - 1
        For i As Integer = 0 To sz
            Items.Add(buffer(i))
        Next
    End Sub
    Public Sub Add(ByVal v As Byte)
        Items.Add(v)
    End Sub
    Public Function Count() As Integer
        Return Items.Count
    End Function
    Public Sub Clear()
        Items.Clear()
    End Sub
    Private Shared Function User2Ecu(ByVal c As Double, ByVal m As Integer) As Byte()
        Dim buffer((m - 1)) As Byte
        Do While c < 0
            c = c + &H100 ^ (m)
        Loop
        Dim integer_part_of_input As Long = c
        For i As Integer = m - 1 To 0 Step -1
            Dim b As Long = (integer_part_of_input \ (&H100 ^ i))
            If b > &HFF Then b = &HFF
            buffer(i) = CByte(b)
            integer_part_of_input = integer_part_of_input - buffer(i) * ((&H100) ^ i)
        Next
        Return buffer
    End Function

End Class
