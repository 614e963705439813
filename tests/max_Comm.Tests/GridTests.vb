Imports System.Windows.Forms

''' <summary>The map editor grid and its edit dialog on a MAP from an A2L.</summary>
Public Class GridTests

    Private Const A2L As String =
"ASAP2_VERSION 1 61
/begin PROJECT P """"
  /begin MODULE Engine """"
    /begin COMPU_METHOD CM_TEMP """" LINEAR ""%6.1"" ""degC""
      COEFFS_LINEAR 0.5 -40
    /end COMPU_METHOD
    /begin RECORD_LAYOUT RL_UWORD
      FNC_VALUES 1 UWORD COLUMN_DIR DIRECT
    /end RECORD_LAYOUT
    /begin CHARACTERISTIC TempMap """" MAP 0x2010 RL_UWORD 0 CM_TEMP -40 150
      /begin AXIS_DESCR FIX_AXIS NO_INPUT_QUANTITY NO_COMPU_METHOD 2 0 1
        FIX_AXIS_PAR_DIST 0 1 2
      /end AXIS_DESCR
      /begin AXIS_DESCR FIX_AXIS NO_INPUT_QUANTITY NO_COMPU_METHOD 3 0 2
        FIX_AXIS_PAR_DIST 0 1 3
      /end AXIS_DESCR
    /end CHARACTERISTIC
  /end MODULE
/end PROJECT"

    Private Shared Sub Edit(ByVal g As CustomGrid, ByVal args As IGridModArgs, ByVal radio As String, ByVal value As Decimal)
        Dim f As New Form_GridMod(g, 1, 2, Form_GridMod.ShowMode.Cell, args, False)
        f.Show()
        CType(f.Controls.Find(radio, True)(0), RadioButton).Checked = True
        CType(f.Controls.Find("num_value", True)(0), NumericUpDown).Value = value
        CType(f.Controls.Find("btn_ok", True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub MapGridTakesSetAddAndPercentChanges()
        Dim a As New ASAP2Lib.ASAP2(A2L, "Engine", True)
        Dim map As New ASAP2Lib.Sections.T_CHARACTERISTIC.C_MAP(a.Get_AdjustableObject("TempMap"))
        Dim args As New GridModArgsA2L(map)
        ' the limits Form_GridMod gives its value box come from the A2L
        Assert.Equal("TempMap", args.Name)
        Assert.Equal(150D, args.CellGroup.Max)
        Assert.Equal(-40D, args.CellGroup.Min)
        Assert.Equal(1, args.CellGroup.DecimalPlaces)
        Dim g As New CustomGrid(args)
        g.RowsHeaderOn = False : g.ColsHeaderOn = False
        g.GridNumRows = map.NumRows : g.GridNumCols = map.NumCols
        g.BuildMatrix({"10", "20", "30", "40", "50", "60"}, False)
        Dim host As New Form()
        host.Controls.Add(g)
        host.Show()
        Dim changed As New List(Of String)
        AddHandler g.CellContentChanged, Sub(s, v, i) changed.Add(i & "=" & v)

        g.ClearSelection()
        g.Rows(1).Cells(2).Selected = True
        ' the edit dialog: set, add, percent
        Edit(g, args, "radio1", 55)
        Edit(g, args, "radio2", 5)
        Edit(g, args, "radio3", 10)
        ' its value box holds the A2L's limits
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Edit(g, args, "radio1", 151))
        Assert.Equal({"5=55", "5=60", "5=66"}, changed)
        Assert.Equal({"10", "20", "30", "40", "50", "66"}, g.CellsInLine())
        host.Close()
    End Sub
End Class
