using System.Linq;
using ASAP2Lib.Sections;

namespace MyApp.BaseForm
{
  public partial class MapNumericForm
  {
    /// <summary>
    /// Lays a new grid out for the shown object: its rows and columns, the axis values as headers
    /// (an axis without stored points has none) and the cell values. The operating-point dot is
    /// shown only when an axis of the characteristic has an input quantity that can place it.
    /// </summary>
    private void AntiDotAll()
    {
      _custom_grid.ColsHeaderOn = _current_object.X != null;
      _custom_grid.RowsHeaderOn = _current_object.Y != null;
      _custom_grid.GridNumRows = _current_object.NumRows;
      _custom_grid.GridNumCols = _current_object.NumCols;
      if (_current_object.X != null) _custom_grid.ColsHeaderValues = Values(_current_object.X);
      if (_current_object.Y != null) _custom_grid.RowsHeaderValues = Values(_current_object.Y);
      _custom_grid.BuildMatrix(Values(_current_object.C), true);

      T_CHARACTERISTIC ch = _selected_node == null || _selected_node.IsMeasurement || _current_asap2 == null
        ? null : _current_asap2.Get_AdjustableObject(_selected_node.Label);
      _custom_grid.DotEnabled = ch != null && ch.GetList_AXIS_DESCR().Cast<T_AXIS_DESCR>()
        .Any(axis => !string.IsNullOrEmpty(axis.P_InputQuantity) && axis.P_InputQuantity != "NO_INPUT_QUANTITY");
    }

    private static string[] Values(ASAP2Lib.M_VECTOR v)
    {
      v.RefreshPhysValues();
      return v.PhysValues ?? new string[v.NumPoints];
    }
  }
}
