/*
 * Lets the designer serialize a custom axis label as a call to its two-string constructor, passing
 * the label's mapping value and its text.
 */
using System;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Reflection;


namespace Valdezo.Glib.Design.TypeConverters
{
	public class CustomLabelTypeConverter : TypeConverter

  {
 
    public override bool CanConvertTo(ITypeDescriptorContext context, Type destType)
    {
      if (destType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
        return true;

      return base.CanConvertTo(context, destType);
    }


    public override object ConvertTo(ITypeDescriptorContext context, 
      CultureInfo culture, object value, Type destType)
    {
      object aNewObject = null;

      // The cast comes before the destination check, so every conversion needs value to be a
      // CustomAxisLabelItem.
      CustomAxisLabelItem plbl = (CustomAxisLabelItem) value;

      // Convert back to a call in the InitializeComponent method!
      if (destType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
      {
        ConstructorInfo ci = typeof(CustomAxisLabelItem).GetConstructor(
          new Type[] {typeof (string), typeof(string)}
          );
        // isComplete is true, so the constructor call alone stands for the label and no property
        // assignments follow it.
        aNewObject = new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, 
          new object[] {plbl.MappingValue, plbl.Text}, true );
      }
      else
        return base.ConvertTo(context, culture, value, destType);

      return aNewObject;
    }




  }
}
