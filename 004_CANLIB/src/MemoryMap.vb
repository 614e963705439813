''' <summary>
''' Named list of MemoryBlocks with extra settings; CCP_Flasher reads only the blocks themselves.
''' </summary>
<Serializable()> _
Public Class MemoryMap
    Inherits List(Of MemoryBlock)

    Public Name As String = ""
    Public NonVolatileMemory As Boolean = True
    Public SkipByte As Boolean = False
    Public ByteToSkip As Byte = &HFF

    Public Sub New()
    End Sub

    Public Sub New(ByVal p_name As String)
        Name = p_name
    End Sub

End Class
