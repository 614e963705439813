Public Class MultiAddr
    Implements IMultiAddr

    Public Property BaseAddr As Int64 Implements IMultiAddr.BaseAddr
    Public Property Vars As MultiAddrVarCollection Implements IMultiAddr.Vars

    ''' <summary>
    ''' Create a MultiAddr starting from Firstaddr ( Tab more ( s19Addr/2**19)
    ''' </summary>
    ''' <param name="p_first_addr">first addr for vars</param>
    Public Sub New(ByVal p_first_addr As Int64)
        Me.BaseAddr = p_first_addr And bc.avx(274)
        Me.Vars = New MultiAddrVarCollection
    End Sub

    ''' <summary>
    ''' Create a MultiAddr starting from Firstaddr ( Tab more ( s19Addr/2**19)
    ''' </summary>
    ''' <param name="p_first_addr">first addr for vars</param>
    ''' <param name="p_vars">Vars</param>
    Public Sub New(ByVal p_first_addr As Int64, ByVal p_vars As MultiAddrVarCollection)
        Me.BaseAddr = p_first_addr And bc.avx(274)
        ' p_vars is kept by reference, and passing Nothing makes ToByteArray throw at Vars.Count.
        Me.Vars = p_vars
    End Sub

    Public Function ToByteArray() As Byte() Implements IMultiAddr.ToByteArray

    ' VB takes the upper bound here, so the buffer holds one header block of bc.avx(4) slots plus
    ' one such block per var.
    Dim ret(Me.Vars.Count * bc.avx(4) + bc.avx(4) - bc.avx(1)) As Byte ' Dichiara la lunghezza del buffer

    Dim r1 As Integer ' Bytearray of Addr (int)

        '1-intro per addr

        r1 = Me.BaseAddr >> bc.avx(19) ' conversione in intero
        With ret
            ' Only the base address bits above the bc.avx(19) shift reach the header.
            ret(bc.avx(0)) = r1 >> bc.avx(9) : ret(bc.avx(1)) = r1 And bc.avx(11)

            '1-tutto il resto
            Dim r3() As Byte = Me.Vars.ToByteArray
            Array.Copy(r3, bc.avx(0), ret, bc.avx(4), r3.Length)
        End With

        Return ret

    End Function


End Class
