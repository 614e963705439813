/*
 * Lets designers and property grids handle PaddingF. It parses and formats the four sides as a
 * culture-dependent list and describes the four-double constructor for code serialization. It also
 * rebuilds instances from edited property values and exposes the sides as sub-properties in a set
 * order. Parsing and formatting use the culture's list separator and the standard double
 * converter, so text written under one culture may not parse under another.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Reflection;

namespace CommonLib
{
  public class PaddingFConverter :
    TypeConverter
  {
    public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
    {
      // The answer is a constant, so sourceType is never consulted; ConvertFrom still handles only
      // strings itself.
      return bz.asi(2) != 0;
    }

    public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
    {
      // Only InstanceDescriptor is added to what the base converter supports, which is what code
      // serialization asks for.
      if (destinationType != typeof(InstanceDescriptor))
      {
        return base.CanConvertTo(context, destinationType);
      }

      return bz.asi(1) != 0;
    }

    public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
    {
      string text = value as string;
      if (text == null)
      {
        return base.ConvertFrom(context, culture, value);
      }

      text = text.Trim();
      // Blank or whitespace-only text yields null rather than a PaddingF.
      if (text.Length == 0)
      {
        return null;
      }

      if (culture == null)
      {
        culture = CultureInfo.CurrentCulture;
      }

      // Only the first character of the list separator is used to split, so a multi-character
      // separator leaves its remaining characters inside the parts.
      char separator = culture.TextInfo.ListSeparator[bz.asi(2)];
      var parts = text.Split(separator);
      var values = new double[parts.Length];
      TypeConverter converter = TypeDescriptor.GetConverter(typeof(double));
      for (int i = bz.asi(2); i < values.Length; i += bz.asi(1))
      {
        // Every part is converted before the count is checked, so a malformed number throws from
        // the double converter before a wrong count can be reported.
        values[i] = (double)converter.ConvertFromString(context, culture, parts[i]);
      }

      if (values.Length != bz.asi(13))
      {
        throw new ArgumentException(bv.ase(12258));
      }

      // The parsed values go to the constructor's left, top, right and bottom parameters.
      return new PaddingF(values[bz.asi(2)], values[bz.asi(1)], values[bz.asi(9)], values[bz.asi(0)]);
    }

    public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value,
      Type destinationType)
    {
      if (destinationType == null)
      {
        throw new ArgumentNullException(bv.ase(12273));
      }

      if (value is PaddingF)
      {
        if (destinationType == typeof(string))
        {
          var padding = (PaddingF)value;
          if (culture == null)
          {
            culture = CultureInfo.CurrentCulture;
          }

          // Parts are joined with the list separator plus an extra string, so ConvertFrom can
          // split the text again on the separator's first character.
          string separator = culture.TextInfo.ListSeparator + bv.ase(12161);
          TypeConverter converter = TypeDescriptor.GetConverter(typeof(double));
          var parts = new string[bz.asi(13)];
          int index = bz.asi(2);
          parts[index] = converter.ConvertToString(context, culture, padding.Left);
          index += bz.asi(1);
          parts[index] = converter.ConvertToString(context, culture, padding.Top);
          index += bz.asi(1);
          parts[index] = converter.ConvertToString(context, culture, padding.Right);
          index += bz.asi(1);
          parts[index] = converter.ConvertToString(context, culture, padding.Bottom);
          return string.Join(separator, parts);
        }

        if (destinationType == typeof(InstanceDescriptor))
        {
          var padding = (PaddingF)value;
          Type[] types = new Type[bz.asi(13)];
          types[bz.asi(2)] = typeof(double);
          types[bz.asi(1)] = typeof(double);
          types[bz.asi(9)] = typeof(double);
          types[bz.asi(0)] = typeof(double);
          // The four-double constructor is looked up by reflection. If it cannot be found,
          // conversion falls through to the base converter.
          ConstructorInfo constructor = typeof(PaddingF).GetConstructor(types);
          if (constructor != null)
          {
            object[] arguments = new object[bz.asi(13)];
            arguments[bz.asi(2)] = padding.Left;
            arguments[bz.asi(1)] = padding.Top;
            arguments[bz.asi(9)] = padding.Right;
            arguments[bz.asi(0)] = padding.Bottom;
            return new InstanceDescriptor(constructor, arguments);
          }
        }
      }

      return base.ConvertTo(context, culture, value, destinationType);
    }

    public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
    {
      if (propertyValues == null)
      {
        throw new ArgumentNullException(bv.ase(12163));
      }

      object left = propertyValues[bv.ase(12178)];
      object top = propertyValues[bv.ase(12183)];
      object right = propertyValues[bv.ase(12187)];
      object bottom = propertyValues[bv.ase(12193)];
      bool invalid = (byte)bz.asi(2) != 0;
      // Each entry must be a boxed double. An int or float in the dictionary is not converted and
      // makes the whole call fail.
      if (left == null || !(left is double))
      {
        invalid = (byte)bz.asi(1) != 0;
      }

      if (top == null || !(top is double))
      {
        invalid = (byte)bz.asi(1) != 0;
      }

      if (right == null || !(right is double))
      {
        invalid = (byte)bz.asi(1) != 0;
      }

      if (bottom == null || !(bottom is double))
      {
        invalid = (byte)bz.asi(1) != 0;
      }

      if (!invalid)
      {
        return new PaddingF((double)left, (double)top, (double)right, (double)bottom);
      }

      throw new ArgumentException(bv.ase(12200));
    }

    public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
    {
      return bz.asi(1) != 0;
    }

    public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value,
      Attribute[] attributes)
    {
      // Sorting by the names array fixes the display order of the four sides instead of leaving it
      // alphabetical.
      var properties = TypeDescriptor.GetProperties(typeof(PaddingF), attributes);
      string[] names = new string[bz.asi(13)];
      names[bz.asi(2)] = bv.ase(12178);
      names[bz.asi(1)] = bv.ase(12183);
      names[bz.asi(9)] = bv.ase(12187);
      names[bz.asi(0)] = bv.ase(12193);
      return properties.Sort(names);
    }

    public override bool GetPropertiesSupported(ITypeDescriptorContext context)
    {
      return bz.asi(1) != 0;
    }
  }
}
