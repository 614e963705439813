/*
 * Data types for the control: the range settings it is initialised with, and the argument carried
 * by its change event. Params holds the value, decimal places and Min/Max, and derives the range
 * width, the midpoint and whether a midpoint button applies.
 */
namespace MyApp.BaseForm.Controls
{
  public partial class SingleParameterControl
  {
    /// <summary>Number format of the value box: fixed point, followed by the decimal places.</summary>
    private string n_TextFormat() => "F";

    public class ValueChangedEventArgs
    {
      decimal _NewValue;
      public decimal NewValue { get { return _NewValue; } set { _NewValue = value; } }
      public ValueChangedEventArgs(decimal new_value)
      {
        NewValue = new_value;
      }
    }
    public class Params
    {
      decimal _Value;
      int _DecimalPlaces;
      decimal _Min;
      decimal _Max;
      public decimal Value { get { return _Value; } set { _Value = value; } }
      public int DecimalPlaces { get { return _DecimalPlaces; } set { _DecimalPlaces = value; } }
      public decimal Min { get { return _Min; } set { _Min = value; } }
      public decimal Max { get { return _Max; } set { _Max = value; } }

      /// <summary>
      /// Any nonzero decimal places enable it; for whole numbers it is enabled only when the
      /// truncated span is exactly 2, e.g. Min 0 and Max 2 with midpoint 1.
      /// </summary>
      public bool MidEnabled()
      {
        if (DecimalPlaces != 0) return true;
        return ((int)Max - (int)Min == 2);
      }
      public decimal Mid()
      {
        return (Max + Min) / 2.0M;
      }
      public decimal Delta()
      {
        return Max - Min;
      }

      public Params(int decimal_places, decimal min, decimal max)
      {
        DecimalPlaces = decimal_places;
        Min = min;
        Max = max;
      }

    }//Params
  }

}//namespace
