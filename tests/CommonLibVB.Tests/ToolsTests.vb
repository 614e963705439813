Imports CommonLibVB

Public Class ToolsTests
    <Fact>
    Public Sub AutoCompareReportsDifferencesOutsideExcludedRanges()
        Dim base As String = NewDir()
        Dim cmp As New AutoCompare(base)
        IO.File.WriteAllText(Path.Combine(base, "config", "SW1.txt"), "16" & vbCrLf & "&H4;2" & vbCrLf & "12;1")
        IO.File.WriteAllText(Path.Combine(base, "config", "SW3.txt"), "16" & vbLf & "&H4;2" & vbLf & "12;1")
        Dim reference As Byte() = Enumerable.Range(0, 16).Select(Function(i) CByte(i)).ToArray()
        IO.File.WriteAllBytes(Path.Combine(base, "bin", "CAL1.bin"), reference)
        cmp = New AutoCompare(base)

        Dim image As Byte() = reference.ToArray()
        image(5) = 99 : image(9) = 99 : image(12) = 99 : image(15) = 99
        cmp.DoCompare(" SW1 ", "CAL1.BIN", image)
        Assert.Equal({9, 15}, cmp.CompareResults.Diff.ToArray())
        cmp.WriteCompareResults(7, 8)
        cmp.DoCompare("SW1", "CAL1", reference)
        Assert.True(cmp.CompareResults.Passed)
        cmp.WriteCompareResults(7, 9)
        cmp.DoCompare("SW2", "CAL1", image)
        Assert.False(cmp.CompareResults.Checked)
        cmp.WriteCompareResults(7, 10)
        Dim log As String() = IO.File.ReadAllLines(Directory.GetFiles(Path.Combine(base, "log")).Single())
        Assert.Equal(2, log.Length)
        Assert.EndsWith(vbTab & "7" & vbTab & "8" & vbTab & " FAIL - 2 bytes changed", log(0))
        Assert.EndsWith(" PASS", log(1))
        ' A config file with LF line ends reads the same.
        cmp.DoCompare("SW3", "CAL1", image)
        Assert.Equal({9, 15}, cmp.CompareResults.Diff.ToArray())

        Dim ranges As New AutoCompare.ConfigFile.ExcludeRangeCollection()
        ranges.Add(10, 20)
        Assert.True(ranges.AddressInRange(20))
        Assert.False(ranges.AddressInRange(21))
        Assert.Throws(Of ArgumentException)(Sub() ranges.Add("5"))
    End Sub

    <Fact>
    Public Sub CryptEngineRoundTripsAndRejectsOtherKey()
        Dim dir As String = NewDir()
        CryptEngine.InitEngine("k1")
        Dim data As Byte() = CryptEngine.Compress_Encrypt_Text_To_ByteArray("päss wörd text")
        Assert.Equal("päss wörd text", CryptEngine.Decrypt_Decompress_ByteArray_To_Text(data))
        Dim f As String = Path.Combine(dir, "t.enc")
        Assert.True(CryptEngine.Compress_Encrypt_Text_To_File("line1" & vbCrLf & "line2", f))
        Assert.Equal("line1" & vbCrLf & "line2", CryptEngine.Decrypt_Decompress_File_To_Text(f))
        CryptEngine.Decrypt_Decompress_File_To_File(f, f & ".txt")
        CryptEngine.Compress_Encrypt_File_To_File(f & ".txt", f & ".2")
        Assert.Equal("line1" & vbCrLf & "line2", CryptEngine.Decrypt_Decompress_File_To_Text(f & ".2"))

        Dim ds As New DataSet()
        ds.Tables.Add("T").Columns.Add("C")
        ds.Tables("T").Rows.Add("v")
        DataSetManager.Write(ds, f & ".ds", True)
        Dim back As New DataSet()
        DataSetManager.Read(back, f & ".ds")
        Assert.Equal("v", back.Tables("T").Rows(0)(0))

        CryptEngine.InitEngine("k2")
        Assert.ThrowsAny(Of Exception)(Function() CryptEngine.Decrypt_Decompress_ByteArray_To_Text(data))
    End Sub

    <Fact>
    Public Sub FileDialogFilterListsChosenTypes()
        Dim d As New Dialog.DialogExt(Dialog.DialogExt.TipoFile.HEX Or Dialog.DialogExt.TipoFile.ECU_UPDATE_ARCHIVE)
        Dim filter As String = Invoke(d, "GetFilter")
        Assert.Equal(6, filter.Split("|"c).Length)
        Assert.Contains("*.hex", filter)
        Assert.Contains("*.ecu_update_archive", filter)
        Using ofd As New OpenFileDialog()
            ofd.Filter = filter
        End Using
        Assert.Equal({"HEX", "D2XX_BIN_DATA"}, Dialog.DialogExt.GetTipoFileSupported(Dialog.DialogExt.TipoFile.HEX Or Dialog.DialogExt.TipoFile.D2XX_BIN_DATA).ToArray())
        Assert.Equal(Dialog.DialogExt.TipoFile.ERRORE, d.GetTipoFile())
        ' The user picks filter entry 3 (after "All files" and HEX) and opens a file.
        Dim file As String = Path.Combine(NewDir(), "sw.ecu_update_archive")
        IO.File.WriteAllText(file, "")
        Dim fd = Function(f As Form, name As String) GetType(FileDialog).GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Member(f, "owner"))
        Answering(Sub(f)
                      CType(fd(f, "fileTypeComboBox"), ComboBox).SelectedIndex = 2
                      CType(fd(f, "fileNameComboBox"), ComboBox).Text = file
                      CType(fd(f, "openSaveButton"), Button).PerformClick()
                  End Sub, Sub() Assert.Equal(DialogResult.OK, d.OpenFile()))
        Assert.Equal(Dialog.DialogExt.TipoFile.ECU_UPDATE_ARCHIVE, d.GetTipoFile())
    End Sub
End Class
