' Holds one row of named text fields in three public arrays that callers must assign before use.
' Each CTRL_NAME entry names the value at the same index, and PUSH_INDEX lists the positions whose
' values accumulate. Fields are looked up by their uppercased name, and get_header and get_string
' serialise the names or the values with the same separators.
Option Explicit On
Option Strict On
Option Infer On
Public Class tag_CONTROLLO_BASE
    ''' <summary>
    ''' Names must be stored in uppercase, because pos_of uppercases the key before searching.
    ''' </summary>
    Public CTRL_NAME() As String
    Public PUSH_INDEX() As Integer
    Public value() As String

    Public ReadOnly Property num_fields As Integer
        Get
            Return value.Length
        End Get
    End Property

    Public Sub add(tipo As String, valore As String)
        ' In VB, comparing with vbNullString is also true for Nothing, so Nothing becomes "".
        If valore = vbNullString Then valore = ""
        Dim pos As Integer = pos_of(tipo)
        If pos >= 0 Then
            'verifica / aggiunge valore
            If (Not IsPush(pos)) Or (value(pos) = "") Then
                value(pos) = Trim(valore.Replace(StringTable.fd(25464), ","))
            Else
                value(pos) += "," + Trim(valore.Replace(StringTable.fd(25464), ","))
            End If
        End If
    End Sub

    Public Sub clear(tipo As String)
        Dim pos As Integer = pos_of(tipo)
        If pos >= 0 Then
            value(pos) = ""
        End If
    End Sub

    Public Sub clear_all()
        For x As Integer = 0 To CTRL_NAME.Length - 1
            value(x) = ""
        Next
    End Sub

    Public Function text(tipo As String) As String
        Dim pos As Integer = pos_of(tipo)
        If pos >= 0 Then
            Return value(pos)
        Else
            Return ""
        End If
    End Function

    Public Function text(pos As Integer) As String
        ' Returns on the first pass, so the result is value(pos) when 0 <= pos < CTRL_NAME.Length,
        ' and "" otherwise.
        For x As Integer = pos To CTRL_NAME.Length - 1
            If pos >= 0 Then
                Return value(pos)
            Else
                Return ""
            End If
        Next
        Return ""
    End Function

    Public Function get_header() As String
        Return get_string(CTRL_NAME)
    End Function

    Public Function get_string() As String
        Return get_string(value)
    End Function

#Region "inner"
    ''' <summary>
    ''' Appends StringTable.fd(25464) after every element, the last one included, and then
    ''' StringTable.fd(25466) once at the end. Nothing elements concatenate as empty text.
    ''' </summary>
    Private Function get_string(ByRef var() As String) As String
        Dim ris As String = ""

        For Each it As String In var
            ris += it + StringTable.fd(25464)
        Next

        Return ris + StringTable.fd(25466)
    End Function

    Private Function pos_of(tipo As String) As Integer
        tipo = tipo.ToUpper
        Return Array.IndexOf(CTRL_NAME, tipo)
    End Function

    Private Function IsPush(pos As Integer) As Boolean
        Return (Array.IndexOf(PUSH_INDEX, pos) >= 0)
    End Function
#End Region

End Class
