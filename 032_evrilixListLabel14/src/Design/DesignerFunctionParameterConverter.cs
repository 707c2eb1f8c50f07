using System;
using System.ComponentModel;
using System.Globalization;

namespace evrilix.ListLabel14.Design
{
  /// <summary>
  /// Shows a designer function parameter in the property grid as its description, expandable
  /// to its type and description.
  /// </summary>
  public class DesignerFunctionParameterConverter : ExpandableObjectConverter
  {
    public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
    {
      if (destinationType == typeof(string) && value is DesignerFunctionParameter)
      {
        DesignerFunctionParameter parameter = (DesignerFunctionParameter)value;
        return parameter.Description + " (" + parameter.Type.ToString() + ")";
      }
      return base.ConvertTo(context, culture, value, destinationType);
    }
  }
}
