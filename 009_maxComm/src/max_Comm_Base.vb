' Holds a calibration's saved state in serializable containers: its parameter values, its
' configuration name, the save date, a binary block with its hash and length, and its diagnostic
' entries. tag_SaveParList owns the lists of tag_SavePar and tag_Diag records and looks parameters
' up by NomeId. The two comparer classes set the sort orders for those lists.
Imports Max_strutture
Imports max_Controlli
Imports max_wsd
Imports max_Crc
Imports max_ComRTU
Imports max_Comm_eth
Imports max_Config
Imports maxCogeFWReader
Imports maxASAP2Reader
Imports System.Runtime.InteropServices
Imports ASAP2Lib

<Serializable()> Public Class tag_SavePar
    Public NomeId As String
    Public Values() As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal nome_id As String, ByVal current_values() As String)
        NomeId = nome_id
        Values = current_values
    End Sub

End Class

<Serializable()> Public Class tag_SaveParList
    Public NomeCalibrazione As String
    Public NomeConfig As String
    Public DataSalvataggio As Date
    '-----------------------------
    Public BinaryData() As Byte = New Byte(26) {}
    Public BinaryHash As String = ""
    Public BinaryLen As Integer = 0
    '-----------------------------
    Public Items As New List(Of tag_SavePar)
    Public Diags As New List(Of tag_Diag)
    '-----------------------------

    Public Sub New()
        ' A new list starts with empty Items and Diags and a 27-byte BinaryData buffer set to
        ' zero.
        Me.Items.Clear()
        Me.Diags.Clear()
        For i As Integer = 0 To Me.BinaryData.Length - 1
            Me.BinaryData(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Scans Items in order and matches NomeId exactly.
    ''' </summary>
    Public Function Exists(ByVal nome_id As String) As Boolean
        For Each it As tag_SavePar In Items
            If it.NomeId = nome_id Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the Values of the first entry with that NomeId, or Nothing when no entry matches.
    ''' </summary>
    Public Function Find(ByVal nome_id As String) As String()
        For Each it As tag_SavePar In Items
            If it.NomeId = nome_id Then Return it.Values
        Next
        Return Nothing
    End Function

End Class

Public Class tag_SaveParList_SortDiags
    Implements IComparer(Of tag_Diag)

    Public Function Compare(ByVal x As tag_Diag, ByVal y As tag_Diag) As Integer Implements IComparer(Of tag_Diag).Compare
        ' Entries with the same NomeId sort by numeric error code: codes 3 and 10 give 3 - 10 =
        ' -7, so 3 comes before 10.
        If x.NomeId = y.NomeId Then
            Return CInt(CDbl(x.CodiceErrore) - CDbl(y.CodiceErrore))
        Else
            Return x.NomeId.CompareTo(y.NomeId)
        End If
    End Function

End Class

Public Class tag_SaveParList_SortItems
    Implements IComparer(Of tag_SavePar)

    Public Function Compare(ByVal x As tag_SavePar, ByVal y As tag_SavePar) As Integer Implements IComparer(Of tag_SavePar).Compare
        ' Items are ordered by NomeId alone.
        Return x.NomeId.CompareTo(y.NomeId)
    End Function

End Class

''' <summary>
''' Classe che definisce un salvataggio di una singola variabile.
''' </summary>
Public Class tag_SaveVar
    Public NomeId As String
    Public Value As String

    Public Sub New()
    End Sub

End Class
