using System;
using System.Linq;
using ASAP2Lib.Sections;

namespace MyApp.BaseForm
{
  public partial class MapNumericForm
  {
    /// <summary>
    /// The operating-point dot is shown only when an axis of the shown characteristic has an input
    /// quantity that can place it; otherwise it is switched off for the whole grid.
    /// </summary>
    private void AntiDotAll()
    {
      T_CHARACTERISTIC ch = _selected_node == null || _selected_node.IsMeasurement || _current_asap2 == null
        ? null : _current_asap2.Get_AdjustableObject(_selected_node.Label);
      _custom_grid.DotEnabled = ch != null && ch.GetList_AXIS_DESCR().Cast<T_AXIS_DESCR>()
        .Any(axis => !string.IsNullOrEmpty(axis.P_InputQuantity) && axis.P_InputQuantity != "NO_INPUT_QUANTITY");
    }
  }
}
