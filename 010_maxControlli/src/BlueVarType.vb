' Looks up per-type byte attributes by type name. The name is uppercased, and its index in
' TypeNames picks the byte at the same index in TypeLen or TypeSign, so the three arrays must stay
' the same length and in the same order.
Option Explicit On
Option Strict On
Option Infer Off

Public Module BlueVarType
#Region "vars"
    Private TypeNames() As String =
            {
                "STRING", "BOOL", "FLOAT", "INT",
                "SHORT", "LOCMEM", "LOCMESS", "MEMARY",
                "STRING_UTF8", "REMOTE_INT", "REMOTE_LOCMEM", "REMOTE_STRING"
            }
    Private TypeLen() As Byte =
            {
                0, 0, 0, 0,
                1, 0, 0, 0,
                0, 1, 1, 0
            }
    Private TypeSign() As Byte =
            {
                0, 0, 0, 1,
                0, 1, 0, 1,
                0, 1, 1, 1
            }
#End Region

    ''' <summary>
    ''' For example, GetLen("short") finds "SHORT" at index 4 and returns 1. A name missing from
    ''' TypeNames gives index -1, and the array access then throws IndexOutOfRangeException.
    ''' </summary>
    Public Function GetLen(nome As String) As Byte
        Dim tmp As String = nome.ToUpper
        nome = tmp

        Dim ris As Integer = Array.IndexOf(TypeNames, nome)
        Return TypeLen(ris)
    End Function

    Public Function GetSign(nome As String) As Byte
        Dim tmp As String = nome.ToUpper
        nome = tmp

        Dim ris As Integer = Array.IndexOf(TypeNames, nome)
        Return TypeSign(ris)
    End Function
End Module
