' Parses a byte image of an EEPROM region into a list of blocks. Each block is a 10-byte header of
' five little-endian 16-bit words (ID, length, header checksum, last marker, data checksum)
' followed by its data. Block layouts come from a text file split on "/begin". Each section holds
' an ID line and then variable lines giving a name, position, length and display mode. ReadBlocks
' walks the region, matches each header ID to a descriptor and copies the data bytes into that
' descriptor's variables, which then render themselves as integers or hex/ASCII dumps; checksums
' can be recomputed over the concatenated bytes. A separate pair of classes packs eight flash
' erase flags into one byte.
Imports System.IO
Imports CommonLib.Checksum
Public Class LC02_eeprom

    ''' <summary>
    ''' Holds the whole image array, not just the window, so every address used by the reader is an
    ''' absolute index into it.
    ''' </summary>
    Private my_data() As Byte
    ''' <summary>
    ''' With the defaults the scanned window is 0xE2 to 0xFC (0xE2 + 0x1B - 1), which is 27 bytes.
    ''' </summary>
    Private my_start_addr As UInt32 = &HE2
    ''' <summary>
    ''' There is no setter, so moving StartAddr shifts the window but keeps it 27 bytes long.
    ''' </summary>
    Private my_max_len As UInt32 = &H1B

    Public Property StartAddr() As UInt32
        Get
            Return my_start_addr
        End Get

        Set(ByVal value As UInt32)
            my_start_addr = value
        End Set
    End Property

    Public Sub New(ByRef b As Byte(), ByVal start_addr As UInt32)
        ' Only the array reference is kept, so later writes to the caller's array are seen by
        ' IsBlank and ReadBlocks.
        my_data = b
        my_start_addr = start_addr
    End Sub

    Public Sub New(ByRef b As Byte())
        my_data = b
        my_start_addr = &HE2
    End Sub

    ''' <summary>
    ''' Returns True only if every byte of the window equals 0x0B; it throws if the array ends
    ''' before the window does.
    ''' </summary>
    Public Function IsBlank() As Boolean
        For i As UInt32 = my_start_addr To my_start_addr + my_max_len - 1
            If (my_data(i) <> &HB) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each block takes 10 header bytes plus Len data bytes, so a block at 0xE2 with Len 4 puts the
    ''' next header at 0xF0. Even Len 0 advances 10 bytes, so the loop always ends. Blocks already
    ''' added stay in my_blocks on every exit path.
    ''' </summary>
    Public Function ReadBlocks(ByRef my_blocks As BLOCKS, ByRef my_descriptors As BlockDescriptors) As Boolean
        Dim address As Int32 = my_start_addr
        Do While (address < (my_start_addr + my_max_len))
            ' The 0x0B blank marker is honoured only at the first header; elsewhere such a byte is
            ' read as part of an ID.
            If (my_data(address) = &HB) And (address = my_start_addr) Then
                Return False
            End If

            Dim info As BlockInfo = New BlockInfo(my_data, address)

            Dim block As BLOCK
            ' An ID of 0xFFFF ends the list successfully and adds no block for that header.
            If (info.ID = &HFFFF) Then
                Return True
            End If
            Dim d As BlockDescriptor = my_descriptors.Search(info.ID)
            ' A descriptor is used only when its summed variable length equals the header length.
            ' Otherwise the block falls back to one raw DATA variable, and LenFromDump records
            ' which path was taken.
            If Not d Is Nothing AndAlso d.Len = info.Len Then
                ' BLOCK clones the descriptor, so the bytes filled in below never pile up in the
                ' shared descriptor across reads.
                block = New BLOCK(d)
                block.Descriptor.LenFromDump = False
            Else
                block = New BLOCK(info.ID, info.Len)
                block.Descriptor.LenFromDump = True
            End If

            block.HeaderChecksum = info.HeaderChecksum
            block.DataChecksum = info.DataChecksum

            ' The data starts right after the 10-byte header.
            block.FillData(my_data, address + 10)
            ' The block is marked valid when the Last word (header offset 6) is 0xFFFF.
            block.Valid = (info.Last = &HFFFF)

            my_blocks.Add(block)

            address = address + info.Len + 10
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Represents one named field of a block. Len is the number of bytes FillData feeds it, and
    ''' Mode selects how ToString renders them. Bytes only accumulate through Add; Clear must be
    ''' called to reuse an instance.
    ''' </summary>
    Public Class VarInfo
        Implements ICloneable

        Enum ShowMode
            None = 0
            U8
            S8
            U16
            S16
            U32
            S32
            ByteList
        End Enum

        ''' <summary>
        ''' Sets the number of bytes per dump row in ByteList mode.
        ''' </summary>
        Const SHOW_BYTELIST_SIZE As Integer = 8

        Public Nome As String
        Public Pos As Integer
        Public Len As Integer
        Public Mode As VarInfo.ShowMode

        Private mybytelist As List(Of Byte) = New List(Of Byte)

        Public Sub New()
            Me.Nome = ""
            Me.Pos = -1
            Me.Len = 0
            ' A Mode of 0 is ShowMode.None, which ToString renders as an empty string.
            Me.Mode = 0
        End Sub

        Public Sub New(ByVal p_nome As String, ByVal p_pos As Integer, ByVal p_len As Integer, ByVal p_mode As ShowMode)
            Me.Nome = p_nome
            Me.Pos = p_pos
            Me.Len = p_len
            Me.Mode = p_mode
            Me.mybytelist.Clear()
        End Sub

        Public ReadOnly Property ByteList() As List(Of Byte)
            Get
                Return mybytelist
            End Get
        End Property

        ''' <summary>
        ''' Expects four tab- or space-separated fields, as in "TEMP 4 2 S16". A name containing a
        ''' space yields extra fields, and the line is rejected.
        ''' </summary>
        Public Function FromString(ByVal riga As String) As Boolean
            Dim s As Char() = New Char() {Chr(Keys.Tab), Chr(Keys.Space)}
            Dim p As String() = riga.Split(s, StringSplitOptions.RemoveEmptyEntries)

            Return Me.FromStrings(p)
        End Function

        ''' <summary>
        ''' Exactly four fields are accepted. CInt throws on a non-numeric position or length, so a
        ''' bad line aborts descriptor parsing instead of being skipped.
        ''' </summary>
        Public Function FromStrings(ByVal p() As String) As Boolean
            Dim len As Integer = p.Length

            Select Case len
                Case 4
                    Me.Nome = p(0).Trim
                    Me.Pos = CInt(p(1))
                    Me.Len = CInt(p(2))
                    Me.Mode = Me.CSV_SHOWMODE(p(3))

                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The match is exact and case-sensitive. The name's index is cast to ShowMode, which works
        ''' because the enum values run 0 to 7 in declaration order; for example "U16" is index 3,
        ''' giving ShowMode.U16. Unknown text gives None.
        ''' </summary>
        Private Function CSV_SHOWMODE(ByVal b As String) As VarInfo.ShowMode
            Dim s() As String = [Enum].GetNames(GetType(ShowMode))

            For i As Integer = 0 To s.Length - 1
                If s(i) = b Then
                    Return CType(i, ShowMode)
                End If
            Next

            Return VarInfo.ShowMode.None
        End Function

        Public Sub Add(ByVal b As Byte)
            Me.mybytelist.Add(b)
        End Sub

        Public Sub Clear()
            Me.mybytelist.Clear()
        End Sub

        ''' <summary>
        ''' Bytes 32–126, 176–190 and 0xE6–0xE7 are shown as characters and everything else as a
        ''' dot. When max is not -1, only the first max bytes produce output, which hides padding in
        ''' the last row.
        ''' </summary>
        Private Function BLOCK_SHOW_BYTELIST(ByVal my_bytes As List(Of Byte), Optional ByVal max As Integer = -1) As String
            Dim r = ""
            Dim j As Integer = 0

            For Each b As Byte In my_bytes
                If (j < max) Or (max = -1) Then
                    If ((b >= 32) And (b <= 126)) Or _
                            ((b >= 176) And (b <= 190)) Or _
                           ((b >= &HE6) And (b <= &HE7)) Then

                        r = r + Chr(b)
                    Else
                        r = r + "."
                    End If
                End If

                j += 1
            Next

            Return r
        End Function

        Public Overrides Function ToString() As String
            ' The X2 format has no effect on a string argument, so f is a single space that
            ' indents each continuation row.
            Dim f As String = String.Format("{0:X2}", " ")

            Dim r As String = ""

            Select Case Me.Mode
                Case ShowMode.U8
                    ' The numeric modes read bytes little-endian and throw if the list is shorter
                    ' than the mode's width.
                    Dim val As Long = mybytelist(0)
                    r = CStr(val)
                Case ShowMode.S8
                    Dim val As Long = mybytelist(0)
                    If val > 127 Then val = val - 256
                    r = CStr(val)
                Case ShowMode.U16
                    Dim val As Long = mybytelist(0) + mybytelist(1) * 256
                    r = CStr(val)
                Case ShowMode.S16
                    ' For example, bytes FE FF give 65534, which is above 32767 and becomes -2.
                    Dim val As Long = mybytelist(0) + mybytelist(1) * 256
                    If val > 32767 Then val = val - 65536
                    r = CStr(val)
                Case ShowMode.U32
                    Dim val As Long = 0
                    For i As Integer = 0 To 3
                        ' Builds the value little-endian, so bytes 01 00 00 00 give 1.
                        val = val + mybytelist(i) * (2 ^ (8 * i))
                    Next
                    r = CStr(val)
                Case ShowMode.S32
                    Dim val As Long = 0
                    For i As Integer = 0 To 3
                        val = val + mybytelist(i) * (2 ^ (8 * i))
                    Next
                    ' Bytes FF FF FF FF give 4294967295, and subtracting 2^32 yields -1.
                    If val > 2147483647 Then val = val - 4294967296L
                    r = CStr(val)
                ' Each row has eight " XX " cells followed by its character text, CRLF and the
                ' indent. A final partial row is padded with " 00 " cells so columns line up, and
                ' only its real bytes appear in the text: 10 bytes give one full row, then 2 real
                ' cells plus 6 padding cells and 2 characters.
                Case ShowMode.ByteList
                    Dim f_byte As String = ""
                    Dim j As Integer = 0
                    Dim mycurrentlist As List(Of Byte) = New List(Of Byte)

                    For Each b As Byte In mybytelist
                        mycurrentlist.Add(b)

                        f_byte = f_byte + " " + b.ToString("X2") + " "

                        j += 1

                        If (j Mod SHOW_BYTELIST_SIZE) = 0 Then
                            Dim s As String = Me.BLOCK_SHOW_BYTELIST(mycurrentlist)
                            f_byte = f_byte + s + vbCrLf + f
                            mycurrentlist.Clear()

                        End If

                        ' Output stops after 0xEA (234) bytes with " ..."; any partial row at that
                        ' point gets no character text.
                        If j >= &HEA Then
                            f_byte = f_byte + " ..."
                            Return f_byte.Trim
                        End If
                    Next
                    ' This also covers an empty list, which returns "". Trim removes the trailing
                    ' CRLF and indent after the last full row.
                    If (j Mod SHOW_BYTELIST_SIZE) = 0 Then Return f_byte.Trim

                    Dim ultime = (j Mod SHOW_BYTELIST_SIZE)
                    While (j Mod SHOW_BYTELIST_SIZE) <> 0
                        mycurrentlist.Add(CType(&H0, Byte))
                        f_byte = f_byte + " 00 "
                        j = j + 1
                    End While

                    Dim s2 As String = Me.BLOCK_SHOW_BYTELIST(mycurrentlist, ultime)
                    f_byte = f_byte + s2
                    Return f_byte.Trim
                Case Else
                    Return ""
            End Select
            Return r
        End Function

        ''' <summary>
        ''' The byte list is copied into the new instance, so filling the clone leaves the original
        ''' untouched.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim my_clone As New VarInfo(Me.Nome, Me.Pos, Me.Len, Me.Mode)

            For Each b As Byte In Me.mybytelist
                my_clone.Add(b)
            Next

            Return my_clone
        End Function

        Public Function Print() As String
            ' Each entry ends with CR alone, not CRLF.
            Return String.Format("{0}={1}" & vbCr, Me.Nome, Me.ToString)
        End Function
    End Class

    Public Class BLOCKS

        Public Items As List(Of BLOCK)

        Public Sub New()
            Me.Items = New List(Of BLOCK)
            Me.Items.Clear()
        End Sub

        Public Sub Add(ByVal b As BLOCK)
            Me.Items.Add(b)
        End Sub

        ''' <summary>
        ''' Rebuilds the list in ascending Descriptor.ID order, scanning every ID from 0 to the
        ''' maximum. Blocks with negative IDs are dropped, and duplicates keep their relative order.
        ''' The old list is cleared before being replaced, so any outside reference to it ends up
        ''' empty.
        ''' </summary>
        Public Sub Sort()
            'cerco il numero più grande
            Dim maxid As Integer = -1
            For Each b As BLOCK In Me.Items
                If b.Descriptor.ID > maxid Then
                    maxid = b.Descriptor.ID
                End If
            Next

            Dim blocks_ordered As New List(Of BLOCK)

            For i As Integer = 0 To maxid
                For Each b As BLOCK In Me.Items
                    If b.Descriptor.ID = i Then
                        ' Clones are stored, so the sorted list shares no VarInfo objects with the
                        ' blocks it was built from.
                        blocks_ordered.Add(CType(b.Clone, BLOCK))
                    End If
                Next
            Next

            Me.Items.Clear()
            Me.Items = blocks_ordered
        End Sub
    End Class

    Public Class BLOCK
        Implements ICloneable

        Public Valid As Boolean = False
        Public HeaderChecksum As Integer
        Public DataChecksum As Integer
        Public Descriptor As BlockDescriptor

        Public Sub New(ByVal block_id As Integer, ByVal block_len As Integer)
            Me.Descriptor = New BlockDescriptor(block_id, block_len)
            ' Gives an unrecognised block a single DATA variable spanning the whole data length,
            ' dumped as bytes.
            Me.Descriptor.Add(New VarInfo("DATA", 0, block_len, VarInfo.ShowMode.ByteList))
        End Sub

        Public Sub New(ByVal d As BlockDescriptor)
            Me.Descriptor = CType(d.Clone, BlockDescriptor)
        End Sub


        ''' <summary>
        ''' Bytes are handed out in Vars order, so Pos only sets the order; gaps between positions
        ''' are not skipped.
        ''' </summary>
        Public Function FillData(ByRef b() As Byte, ByVal p As Integer) As Boolean
            Dim address As Integer = p
            For Each v As VarInfo In Me.Descriptor.Vars
                For i As Integer = 0 To v.Len - 1
                    v.Add(b(address))
                    address = address + 1
                Next
            Next
        End Function

        ''' <summary>
        ''' Builds a fresh concatenation of all variable bytes on every call.
        ''' </summary>
        Public Function ByteList() As List(Of Byte)
            Dim r As New List(Of Byte)
            For Each v As VarInfo In Me.Descriptor.Vars
                r.AddRange(v.ByteList)
            Next
            Return r
        End Function

        ''' <summary>
        ''' Sums little-endian 16-bit words, keeping only the low 16 bits, and adds a trailing odd
        ''' byte on its own. For example, bytes 01 02 03 give 0x0201 + 0x03 = 0x0204.
        ''' </summary>
        Public Function DataChecksumWordSumCalculated() As Integer
            Dim ri As Integer = 0
            Dim corr As Integer = 0
            Dim val As Integer = 0

            For i As Integer = 0 To ByteList.Count - 1

                If corr = 0 Then
                    val = ByteList(i)
                    corr = 1
                Else
                    val = val + ByteList(i) * 256
                    ri = ri + val
                    ri = ri And &HFFFF
                    corr = 0
                End If
            Next

            If (corr = 1) Then
                ri = ri + val
                ri = ri And &HFFFF
            End If

            Return ri
        End Function

        Public Function DataChecksumCrc16Calculated() As Integer
            ' Feeds the bytes one at a time into the CRC_16_IBM class from CommonLib.
            Dim crc16 As New CRC_16_IBM
            For i As Integer = 0 To ByteList.Count - 1
                crc16.Update(ByteList(i))
            Next
            Return crc16.Value
        End Function

        Public Overrides Function ToString() As String
            Dim r As String = ""
            For Each d As VarInfo In Me.Descriptor.Vars
                r = r + d.Print
            Next
            Return r
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' The constructor clones the descriptor, so the clone also carries its own copies of
            ' the filled bytes.
            Dim my_clone = New BLOCK(Me.Descriptor)
            my_clone.Valid = Me.Valid
            my_clone.HeaderChecksum = Me.HeaderChecksum
            my_clone.DataChecksum = Me.DataChecksum

            Return my_clone
        End Function

    End Class


    Public Class BlockDescriptors
        Public Items As List(Of BlockDescriptor)

        Public Sub New()
            Me.Items = New List(Of BlockDescriptor)
            Me.Items.Clear()
        End Sub

        ''' <summary>
        ''' If the file cannot be read, the list is silently left empty. Any non-empty text before
        ''' the first "/begin" also becomes a section, and parsing exceptions from sections are not
        ''' caught here.
        ''' </summary>
        Public Sub New(ByVal desc_txt As String)
            Me.Items = New List(Of BlockDescriptor)
            Me.Items.Clear()

            Dim r As String

            Try
                r = File.ReadAllText(desc_txt)
            Catch ex As Exception
                Exit Sub
            End Try

            Dim s As String() = {"/begin"}

            Dim b As String() = r.Split(s, StringSplitOptions.RemoveEmptyEntries)

            Dim i As Integer = 0

            While (i < b.Length)
                Dim c As String = b(i)
                Me.Items.Add(New BlockDescriptor(c))
                i = i + 1
            End While
        End Sub

        Public Sub Add(ByVal b As BlockDescriptor)
            Me.Items.Add(b)
        End Sub


        ''' <summary>
        ''' Returns the first descriptor with a matching ID, or Nothing when none matches.
        ''' </summary>
        Public Function Search(ByVal id As Integer) As BlockDescriptor
            For Each b As BlockDescriptor In Me.Items
                If b.ID = id Then Return b
            Next
            Return Nothing
        End Function
    End Class

    Public Class BlockDescriptor
        Implements ICloneable

        Public ID As Integer
        Public Len As Integer
        Public LenFromDump As Boolean

        Public Vars As List(Of VarInfo)

        Public Sub New(ByVal p_id As Integer, ByVal p_len As Integer)
            Me.ID = p_id
            Me.Len = p_len
            Me.Vars = New List(Of VarInfo)
        End Sub

        Public Sub New(ByVal txt As String)
            ' ID stays -1 if the section holds no lines.
            Me.ID = -1
            Me.Vars = New List(Of VarInfo)

            Dim s As Char() = {Chr(13), Chr(10)}
            ' Lines are split on CR and LF. The first non-empty line is the block ID, and CInt
            ' throws if it is not numeric.
            Dim riga As String() = txt.Split(s, StringSplitOptions.RemoveEmptyEntries)
            Dim first As Boolean = True

            For Each r In riga
                If first = True Then
                    Me.ID = CInt(r)
                    first = False
                Else
                    Dim v As New VarInfo
                    If v.FromString(r) = True Then
                        Me.Vars.Add(v)
                    End If
                End If
            Next

            ' The total length is the sum of the variable lengths, and ReadBlocks compares this
            ' sum to the header length.
            Me.SortVars()

            'calcolo la lunghezza
            Me.Len = 0
            For Each v As VarInfo In Me.Vars
                Me.Len = Me.Len + v.Len
            Next
        End Sub

        Public Sub Add(ByVal v As VarInfo)
            Me.Vars.Add(v)
        End Sub
        Public Sub Clear()
            Me.Vars.Clear()
        End Sub

        ''' <summary>
        ''' List.Sort is not stable, so variables with equal Pos may end up in any order.
        ''' </summary>
        Public Sub SortVars()
            Me.Vars.Sort(AddressOf VAR_COMPARE)
        End Sub

        Private Shared Function VAR_COMPARE(ByVal b As VarInfo, ByVal c As VarInfo) As Integer
            Return b.Pos - c.Pos
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Len is copied rather than recomputed from Vars.
            Dim my_blockd As New BlockDescriptor(Me.ID, Me.Len)
            my_blockd.LenFromDump = Me.LenFromDump
            For Each v As VarInfo In Me.Vars
                my_blockd.Add(CType(v.Clone, VarInfo))
            Next
            my_blockd.SortVars()
            Return my_blockd
        End Function
    End Class

    Public Class BlockInfo
        Public ID As Integer
        Public Len As Integer
        Public HeaderChecksum As Integer
        Public Last As Integer
        Public DataChecksum As Integer

        Public Sub New()
            Me.ID = 0
            Me.Len = 0
            Me.HeaderChecksum = 0
            Me.Last = 0
            Me.DataChecksum = 0
        End Sub

        ''' <summary>
        ''' The header words sit at offsets 0, 2, 4, 6 and 8 from start_address.
        ''' </summary>
        Public Sub New(ByRef b() As Byte, ByVal start_address As Integer)
            Dim c As New ByteConverter(b)
            Me.ID = c.GetU16(start_address)
            Me.Len = c.GetU16(start_address + 2)
            Me.HeaderChecksum = c.GetU16(start_address + 4)
            Me.Last = c.GetU16(start_address + 6)
            Me.DataChecksum = c.GetU16(start_address + 8)
        End Sub
    End Class

    Public Class ByteConverter
        Private my_bytes() As Byte

        Public Sub New(ByRef b() As Byte)
            my_bytes = b
        End Sub

        Public Function GetU16(ByVal start_address As Integer) As Integer
            ' Reads a little-endian value, so bytes 34 12 give 0x1234.
            Return my_bytes(start_address) + my_bytes(start_address + 1) * 256
        End Function

        Public Function GetU32(ByVal start_address As Integer) As Long
            ' CLng on the top byte keeps the product from overflowing Integer when that byte is
            ' 0x80 or above.
            Return my_bytes(start_address) + my_bytes(start_address + 1) * 256 + my_bytes(start_address + 2) * 256 * 256 + CLng(my_bytes(start_address + 3)) * 256 * 256 * 256
        End Function
    End Class
End Class

Public Class LC02_flash_block

    Public EraseFlag As Boolean = False
    Public BlockId As Byte = 0

    Public Sub New(ByVal p_block_id As Byte)
        Me.BlockId = p_block_id
        Me.EraseFlag = False
    End Sub

End Class

Public Class LC02_flash_blocks
    Public Items As List(Of LC02_flash_block)

    Public Sub New()
        Me.Items = New List(Of LC02_flash_block)

        Me.Items = New List(Of LC02_flash_block)
        ' Creates eight flash blocks with IDs 0 to 7, all starting with EraseFlag False.
        For i As Integer = 0 To 7
            Me.Items.Add(New LC02_flash_block(CByte(i)))

        Next
    End Sub

    ''' <summary>
    ''' Sets bit i when block i is flagged for erase, so flagging blocks 0 and 3 gives 0x09.
    ''' </summary>
    Public Function EraseByte() As Byte
        Dim r As Byte = &H0
        For i As Integer = 0 To 7
            If Me.Items(i).EraseFlag = True Then r = r Or (1 << i)
        Next
        Return r
    End Function
End Class
