/*
 * Offers a fixed drop-down of sample format strings in the property grid. Each entry pairs a
 * category with a format pattern, separated by a vertical bar.
 */
using System;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;


namespace Valdezo.Glib.Design.TypeConverters
{
  public class CustomFormatTypeConverter : TypeConverter // Use standard one
  {

    public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
    {
      string [] items = new string[] {"Numeric|C5", "Numeric|D2", "Numeric|E5",
                                   "DateTime|MM dd yyyy", "DateTime|MM-dd-yyyy",
                                   "DateTime|dddd - d - MMMM", "DateTime|HH:mm:ss", 
                                   "DateTime|fffffff"
                                   };

      return new StandardValuesCollection(items);
    }
    
    public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
    {
      // Not exclusive, so the user may also type a format that is not in the list.
      return false;
    }

    public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
    {
      // Without this the grid would not ask for the standard values and would show no drop-down.
      return true;
    }



  }
}
