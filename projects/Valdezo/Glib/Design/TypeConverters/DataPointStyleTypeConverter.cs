/*
 * Lets the designer serialize a data point style as a parameterless constructor call. As a plain
 * TypeConverter, it does not make the style expandable in the grid.
 */
using System;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Reflection;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Design.Attributes;


namespace Valdezo.Glib.Design.TypeConverters
{
	public class DataPointStyleTypeConverter : TypeConverter

	{

		public override bool CanConvertTo (ITypeDescriptorContext context, Type destType)
		{
			if (destType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
				return true;

			return base.CanConvertTo (context, destType);
		}


		public override object ConvertTo (ITypeDescriptorContext context,
		                                  CultureInfo culture,object value, Type destType)
		{


			// Convert back to a call in the InitializeComponent method!
			if (destType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				DataPointStyle style = ( DataPointStyle ) value;

				ConstructorInfo ci = typeof (DataPointStyle).GetConstructor (
				                                                             new Type[] {}
				                                                             );
				// With no arguments and isComplete false, the style's state is written as property
				// assignments after the constructor call. The cast above still requires value to
				// be a DataPointStyle.
				return new System.ComponentModel.Design.Serialization.InstanceDescriptor
				       (ci, null, false);
			}
			else
				return base.ConvertTo (context, culture, value, destType);

		}

	}
}
