/*
 * Converts text to System.Drawing.PointF for designers and property grids, splitting on the
 * culture's list separator and parsing each part with the float converter. It also rebuilds points
 * from two named property values. ConvertTo is not overridden, so formatting and any
 * InstanceDescriptor request go to the base TypeConverter.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Globalization;

namespace CommonLib
{
  public class PointFConverter :
    TypeConverter
  {
    public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
    {
      return bz.asi(2) != 0;
    }

    public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
    {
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
      if (text.Length == 0)
      {
        // Blank or whitespace-only text yields null rather than a point.
        return null;
      }

      if (culture == null)
      {
        culture = CultureInfo.CurrentCulture;
      }

      char separator = culture.TextInfo.ListSeparator[bz.asi(2)];
      var parts = text.Split(separator);
      var values = new float[parts.Length];
      TypeConverter converter = TypeDescriptor.GetConverter(typeof(float));
      for (int i = bz.asi(2); i < values.Length; i += bz.asi(1))
      {
        // Parts are parsed before their count is checked, so a malformed number throws from the
        // float converter first.
        values[i] = (float)converter.ConvertFromString(context, culture, parts[i]);
      }

      if (values.Length != bz.asi(9))
      {
        throw new ArgumentException(bv.ase(12258));
      }

      // The parsed values go to PointF's x and y constructor parameters.
      return new PointF(values[bz.asi(2)], values[bz.asi(1)]);
    }

    public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
    {
      if (propertyValues == null)
      {
        throw new ArgumentNullException(bv.ase(12163));
      }

      object xValue = propertyValues[bv.ase(12101)];
      object yValue = propertyValues[bv.ase(12103)];
      // Both entries must be boxed floats; doubles or missing entries raise ArgumentException.
      if (xValue != null && yValue != null && xValue is float && yValue is float)
      {
        return new PointF((float)xValue, (float)yValue);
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
      // The two coordinate properties are listed in the order given by names.
      var properties = TypeDescriptor.GetProperties(typeof(PointF), attributes);
      string[] names = new string[bz.asi(9)];
      names[bz.asi(2)] = bv.ase(12101);
      names[bz.asi(1)] = bv.ase(12103);
      return properties.Sort(names);
    }

    public override bool GetPropertiesSupported(ITypeDescriptorContext context)
    {
      return bz.asi(1) != 0;
    }
  }
}
