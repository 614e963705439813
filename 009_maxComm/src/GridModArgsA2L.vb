''' <summary>
''' Describes value ranges for an editable grid. GridModGroup holds an upper limit, a lower limit
''' and a number of decimal places. The two IGridModArgs classes each bundle a name, a unit and one
''' group each for cells, column headers and row headers. GridModArgsBasic is filled in by its
''' caller, while GridModArgsA2L derives all of it from an ASAP2Lib base map.
''' </summary>
Public Class GridModGroup
    ''' <summary>
    ''' Setting all bits of the 96-bit mantissa with scale 0 gives Decimal.MaxValue, and the next
    ''' line likewise gives Decimal.MinValue, so a default group spans the full Decimal range.
    ''' </summary>
    Public Max As Decimal = New Decimal(-1, -1, -1, False, 0)
    Public Min As Decimal = New Decimal(-1, -1, -1, True, 0)
    Public DecimalPlaces As Integer = 0

    Public Sub New()

    End Sub

    Public Sub New(ByVal p_max As Decimal, ByVal p_min As Decimal, ByVal p_dec_places As Integer)
        Max = p_max
        Min = p_min
        DecimalPlaces = p_dec_places
    End Sub
End Class

Public Class GridModArgsBasic
    Implements IGridModArgs
    Public Property Name() As String Implements IGridModArgs.Name
    Public Property Unit() As String Implements IGridModArgs.Unit
    Public Property CellGroup() As GridModGroup Implements IGridModArgs.CellGroup
    Public Property HeaderColGroup() As GridModGroup Implements IGridModArgs.HeaderColGroup
    Public Property HeaderRowGroup() As GridModGroup Implements IGridModArgs.HeaderRowGroup

    Public Sub New()

    End Sub

    Public Sub New(ByVal p_name As String, ByVal p_unit As String)
        Name = p_name
        Unit = p_unit
    End Sub
End Class

Public Class GridModArgsA2L
    Implements IGridModArgs
    Public Property Name() As String Implements IGridModArgs.Name
    Public Property Unit() As String Implements IGridModArgs.Unit
    Public Property CellGroup() As GridModGroup Implements IGridModArgs.CellGroup
    Public Property HeaderColGroup() As GridModGroup Implements IGridModArgs.HeaderColGroup
    Public Property HeaderRowGroup() As GridModGroup Implements IGridModArgs.HeaderRowGroup

    Public Sub New(ByVal base_map As ASAP2Lib.I_BASE_MAP)
        Name = CType(base_map.C, ASAP2Lib.M_VECTOR).Name
        Unit = CType(base_map.C, ASAP2Lib.M_VECTOR).Unit
        CellGroup = New GridModGroup(base_map.C.CurrentSection.Get_UpperLimit(), base_map.C.CurrentSection.Get_LowerLimit(), ASAP2Lib.Common.GetDecimalPlaces(base_map.C.CurrentSection.Get_FormatString()))
        ' The X axis feeds the column header and Y the row header; a missing axis leaves that
        ' group Nothing.
        If base_map.X IsNot Nothing Then
            HeaderColGroup = New GridModGroup(base_map.X.UpperLimit, base_map.X.LowerLimit, base_map.X.DecimalPlaces)
        End If
        If base_map.Y IsNot Nothing Then
            HeaderRowGroup = New GridModGroup(base_map.Y.UpperLimit, base_map.Y.LowerLimit, base_map.Y.DecimalPlaces)
        End If
    End Sub
End Class
