''' <summary>The map editor grid on a MAP from an A2L.</summary>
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

    <Fact>
    Public Sub MapGridTakesSetAddAndPercentChangesWithinLimits()
        Dim a As New ASAP2Lib.ASAP2(A2L, "Engine", True)
        Dim map As New ASAP2Lib.Sections.T_CHARACTERISTIC.C_MAP(a.Get_AdjustableObject("TempMap"))
        Dim g As New CustomGrid(New GridModArgsA2L(map))
        g.RowsHeaderOn = False : g.ColsHeaderOn = False
        g.GridNumRows = map.NumRows : g.GridNumCols = map.NumCols
        g.BuildMatrix({"10", "20", "30", "40", "50", "60"}, False)
        Dim changed As New List(Of String)
        AddHandler g.CellContentChanged, Sub(s, v, i) changed.Add(i & "=" & v)

        g.ClearSelection()
        g.Rows(1).Cells(2).Selected = True
        g.ChangeSelectedValues("55", CustomGrid.GridCellChangeMode.SetEqualToValue)
        g.ChangeSelectedValues("5", CustomGrid.GridCellChangeMode.OffsetAddValue)
        g.ChangeSelectedValues("10", CustomGrid.GridCellChangeMode.LinearValue)
        Assert.Equal({"5=55.0", "5=60.0", "5=66.0"}, changed)
        ' the characteristic's upper limit (150) bounds a change
        g.ChangeSelectedValues("500", CustomGrid.GridCellChangeMode.SetEqualToValue)
        Assert.Equal({"10.0", "20.0", "30.0", "40.0", "50.0", "150.0"}, g.CellsInLine())
    End Sub
End Class
