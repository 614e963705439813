Imports System.IO

''' <summary>Traceability record and EEPROM dump parser.</summary>
Public Class CodecTests

    <Fact>
    Public Sub TraceabilityRecordEncodesAndDecodes()
        Dim sn As New LC02_serial_number()
        Assert.Equal(LC02_serial_number.SerialNumberError.NoError, sn.FromUserText("123456", "654321", "2.3", "05/06/2023"))
        Dim b() As Byte = sn.ToEcuByte()
        Assert.Equal(max_Prog.SERIAL_NUMBER_LENGTH, b.Length)
        Dim d As New LC02_serial_number(b)
        Assert.Equal("123456", d.EcuPN)
        Assert.Equal("654321", d.EcuSN)
        Assert.Equal("2.3", d.HwRev)
        Assert.Equal("05/06/2023", d.HwDate("dd/MM/yyyy"))
        ' rules of the user text
        Assert.Equal(LC02_serial_number.SerialNumberError.PartNumberTooBig, sn.FromUserText("1234567", "1", "2.3", "05/06/2023"))
        Assert.Equal(LC02_serial_number.SerialNumberError.HwRevWithoutDot, sn.FromUserText("1", "1", "2-3", "05/06/2023"))
        Assert.Equal(LC02_serial_number.SerialNumberError.HwDateNotValid, sn.FromUserText("1", "1", "2.3", "31/02/2023"))
    End Sub

    <Fact>
    Public Sub EepromDumpIsSplitIntoDescribedBlocks()
        Dim desc As String = Path.GetTempFileName()
        File.WriteAllText(desc, "/begin" & vbLf & "5" & vbLf & "A 0 2 U16" & vbLf & "B 2 1 U8" & vbLf & "/begin" & vbLf & "6" & vbLf & "C 0 4 U32" & vbLf)
        Dim dump(&H1FF) As Byte
        ' block 5: ID, Len, header checksum, Last = FFFF (valid), data checksum, then 3 data bytes
        Dim blk() As Byte = {5, 0, 3, 0, 0, 0, &HFF, &HFF, 0, 0, &H34, &H12, &H7F}
        blk.CopyTo(dump, &HE2)
        ' block 6 (described with 4 bytes, dumped with 2, not valid), then the end mark
        Dim blk2() As Byte = {6, 0, 2, 0, 0, 0, 0, 0, 0, 0, 1, 2, &HFF, &HFF}
        blk2.CopyTo(dump, &HE2 + blk.Length)
        Dim blocks As New LC02_eeprom.BLOCKS()
        Assert.True(New LC02_eeprom(dump).ReadBlocks(blocks, New LC02_eeprom.BlockDescriptors(desc)))
        Assert.Equal(2, blocks.Items.Count)
        Dim b5 = blocks.Items(0)
        Assert.True(b5.Valid)
        Assert.False(b5.Descriptor.LenFromDump)
        Assert.Equal(New Byte() {&H34, &H12}, b5.Descriptor.Vars(0).ByteList.ToArray())
        Assert.Equal(New Byte() {&H7F}, b5.Descriptor.Vars(1).ByteList.ToArray())
        Dim b6 = blocks.Items(1)
        Assert.False(b6.Valid)
        Assert.True(b6.Descriptor.LenFromDump)
        Assert.Equal(New Byte() {1, 2}, b6.ByteList().ToArray())
        ' a descriptor file with CRLF line ends reads the same
        File.WriteAllText(desc, File.ReadAllText(desc).Replace(vbLf, vbCrLf))
        Dim crlf As New LC02_eeprom.BLOCKS()
        Assert.True(New LC02_eeprom(dump).ReadBlocks(crlf, New LC02_eeprom.BlockDescriptors(desc)))
        Assert.Equal(New Byte() {&H34, &H12}, crlf.Items(0).Descriptor.Vars(0).ByteList.ToArray())
        ' a blank window holds no blocks
        Dim blank(&H100) As Byte
        For i As Integer = 0 To blank.Length - 1
            blank(i) = &HB
        Next
        Assert.True(New LC02_eeprom(blank).IsBlank())
        Assert.False(New LC02_eeprom(blank).ReadBlocks(New LC02_eeprom.BLOCKS(), New LC02_eeprom.BlockDescriptors()))
    End Sub
End Class
