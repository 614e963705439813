Imports CommonLibVB

Public Class EcuUpdateTests
    Private Const FW1 As String = "AB1002500123456789n07"
    Private Const FW2 As String = "AB1002600123456789n07"

    Private Function Fw(ByVal name As String) As Object()
        Return {name, "HW1", "1", "2", "3", "2024", "77", Base64.EncodeFromBytes(New Byte() {1, 2, 3})}
    End Function

    Private Function Cal(ByVal name As String, ByVal rev As Integer, ByVal fw As String) As Object()
        Return {name, "G1", CStr(rev), fw, "HW1", "2024", "88", Base64.EncodeFromBytes(New Byte() {9, CByte(rev)})}
    End Function

    <Fact>
    Public Sub UpdaterBuildsPackageAndFindsUpdate()
        Dim file As String = Path.Combine(NewDir(), "pkg.xml")
        Dim builder As New EcuUpdater()
        Assert.True(builder.Open(file))
        Assert.Equal(19790801000000000L, builder.Basic_Rev)
        builder.ImportDataGridRows(Grid(builder.SubSectionNames(EcuUpdater.Section.FIRMWARE), Fw(FW1), Fw(FW2)).Rows, EcuUpdater.Section.FIRMWARE)
        builder.ImportDataGridRows(Grid(builder.SubSectionNames(EcuUpdater.Section.CALIBRATION), Cal("CAL_A", 1, FW1), Cal("CAL_A", 3, FW2), Cal("CAL_A", 2, FW1)).Rows, EcuUpdater.Section.CALIBRATION)

        Dim reader As New EcuUpdater()
        Assert.True(reader.Open(IO.File.ReadAllBytes(file)))
        Dim u As EcuUpdater.Results = Nothing
        Dim board As New EcuUpdater.BoardInfo With {.Hardware = "HW1", .Firmware = FW1, .Calibration = "CAL_A.v1"}
        Assert.True(reader.FindUpdate("G1", board, u))
        Assert.Equal(3, u.cInfo.Rev)
        Assert.Equal(New Byte() {9, 3}, u.cInfo.Binario)
        Assert.Equal(FW2, u.fInfo.Nome)
        Assert.True(u.fInfo.DoUpload)
        Assert.Equal({FW2}, reader.SearchNewFirmwares("HW1", FW1).ToArray())
        Assert.Equal({"G1"}, reader.GetCalibrationGroups().ToArray())
        Assert.True(reader.FindUpdate(board, u))
        Assert.Equal(3, u.cInfo.Rev)
        Assert.False(reader.FindUpdate("G1", New EcuUpdater.BoardInfo With {.Hardware = "HW9", .Firmware = FW1, .Calibration = "X"}, u))
        reader.Basic_Update_Rev()
        Assert.Equal(19790801000000001L, reader.Basic_Rev)
    End Sub

    <Fact>
    Public Sub UpdaterOpensBadBytesAsEmptyPackage()
        Dim reader As New EcuUpdater()
        Assert.True(reader.Open(New Byte() {1, 2, 3, 4}))
        Assert.Empty(reader.TableRows(EcuUpdater.Section.FIRMWARE))
        Assert.Null(reader.SearchNewFirmwares("HW1", "short"))
        Assert.False(EcuUpdater.CheckFirmwareName("ab1002500123456789n07"))
        Assert.False(EcuUpdater.CheckFirmwareName("AB1002500123456789x07"))
    End Sub

    ''' <summary>Intel hex of the bytes at address 0 with its end record.</summary>
    Private Function IntelHex(ByVal data As Byte()) As String
        Dim sum As Integer = data.Length + data.Sum(Function(b) CInt(b))
        Return ":" & data.Length.ToString("X2") & "000000" & String.Concat(data.Select(Function(b) b.ToString("X2"))) &
               ((256 - sum Mod 256) Mod 256).ToString("X2") & vbCrLf & ":00000001FF" & vbCrLf
    End Function

    <Fact>
    Public Sub ManagerArchivesSoftwareAndFindsLastRev()
        Dim dir As String = NewDir()
        Dim archive As String = Path.Combine(dir, "sw.ecu_update_archive")
        Dim g As New DataGridView With {.AllowUserToAddRows = False}
        Dim helper As New EcuUpdateManager.GridHelper(g)
        helper.InitColumns()
        For rev As Integer = 1 To 2
            Dim hex As String = Path.Combine(dir, "fw" & rev & ".hex")
            IO.File.WriteAllText(hex, IntelHex(New Byte() {1, 2, CByte(rev), 4}))
            helper.AddRow(hex)
            g.Rows(g.Rows.Count - 1).Cells("Group").Value = "G"
            g.Rows(g.Rows.Count - 1).Cells("Hardware").Value = "HW [HW2"
            g.Rows(g.Rows.Count - 1).Cells("Rev").Value = rev
        Next
        Dim m As New EcuUpdateManager(archive)
        m.ImportGridSoftwareRows(g.Rows)

        Dim back As New EcuUpdateManager(archive)
        Assert.Equal({"G"}, back.GetGroupNames().ToArray())
        Dim last = back.FindLastSoftwareRev("G", "HW2")
        Assert.Equal("fw2.hex", last.FileName)
        Assert.Equal(New CommonLib.Checksum.CRC_32().Compute(IO.File.ReadAllBytes(Path.Combine(dir, "fw2.hex")), CInt(New FileInfo(Path.Combine(dir, "fw2.hex")).Length)).ToString(), last.Crc32.ToString())
        Assert.Null(back.FindLastSoftwareRev("G", "HW3"))

        helper.AddRows(back.GetTableSoftwareRows())
        Assert.Equal(4, g.Rows.Count)

        Using f As New EcuUpdateManagerForm()
            f.Show()
            Assert.Equal(13, CType(Member(f, "Grid"), DataGridView).Columns.Count)
            f.GetType().GetField("current_archive", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(f, archive)
            Invoke(f, "SetFormTitle", back.ArchiveRev)
            Assert.EndsWith("sw.ecu_update_archive (Rev. 1)", f.Text)
        End Using

        IO.File.WriteAllBytes(archive, New Byte() {0, 1, 2})
        Assert.Throws(Of Exception)(Function() New EcuUpdateManager(archive))
    End Sub
End Class
