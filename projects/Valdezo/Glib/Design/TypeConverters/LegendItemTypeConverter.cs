/*
 * Lets the designer serialize a legend item as a call to its constructor that takes symbol, symbol
 * colour and text.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Reflection;
using Valdezo.Elements.Legend;


namespace Valdezo.Glib.Design.TypeConverters
{
  public class LegendItemTypeConverter : TypeConverter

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

      // The cast comes before the destination check, so any conversion requires value to be a
      // LegendItem.
      LegendItem led = (LegendItem) value;

      // Convert back to a call in the InitializeComponent method!
      if (destType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
      {
        ConstructorInfo ci = typeof(LegendItem).GetConstructor(
          new Type[] {typeof (LegendSymbol), typeof (Color), typeof (String)}
          );
        // The two-argument InstanceDescriptor constructor treats the description as complete. Only
        // symbol, colour and text reach generated code, and the item's other properties are not
        // written.
        aNewObject = new System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, 
          new object[] {led.Symbol, led.SymbolColor, led.Text} );
      }
      else
        return base.ConvertTo(context, culture, value, destType);

      return aNewObject;
    }




  }
}
