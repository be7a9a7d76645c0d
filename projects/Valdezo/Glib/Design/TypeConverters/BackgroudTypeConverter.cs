/*
 * Serves the property grid and the designer for a background style object that exposes its web
 * mode through ISupportWebMode. GetProperties hides one of two fill properties depending on that
 * mode. ConvertTo turns the object into a constructor call that carries the same mode, so
 * generated code rebuilds it in that mode.
 */
using System;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Valdezo.Glib.Design.Attributes;
using System.Reflection;


namespace Valdezo.Glib.Design.TypeConverters
{
	public class BackgroudTypeConverter : TypeConverter

	{
		public override PropertyDescriptorCollection GetProperties (ITypeDescriptorContext context,
		                                                            Object value, Attribute[] attributes)
		{
			// Read first and outside the try, so every call needs value to implement
			// ISupportWebMode.
			bool UseWebMode = ((ISupportWebMode) value).WebMode;

			PropertyDescriptorCollection originalCollection = TypeDescriptor.GetProperties (value, attributes);


			int unUsedPropCount = originalCollection.Count;
			// Sized one below the original count because exactly one property is meant to be
			// dropped. If neither FillObject nor FillObjectWeb is present, the write to the last
			// slot overflows and the catch returns the unfiltered set.
			PropertyDescriptor[] usedProps = new PropertyDescriptor[unUsedPropCount - 1];

			int k = 0;
			try
			{
				foreach (PropertyDescriptor prop in originalCollection)
				{
					// In web mode FillObject falls into this empty branch and is not copied, which
					// has the same effect as the continue below. Outside web mode FillObjectWeb is
					// dropped instead. Matching is on DisplayName, not Name.
					if (UseWebMode && prop.DisplayName.Equals ("FillObject"))
					{
					}
					else if (!UseWebMode && prop.DisplayName.Equals ("FillObjectWeb"))
					{
						continue;							
					}
					else
					{     
						usedProps[k] = prop;
						k++;
					}


				} // foreach

			}
			catch
			{
				return TypeDescriptor.GetProperties (value, attributes);
				// Normal ones
			} // catch

			return new PropertyDescriptorCollection (usedProps);


		} 

		public override bool GetPropertiesSupported (ITypeDescriptorContext context)
		{
			return true;
		}

		public override bool CanConvertTo (ITypeDescriptorContext context, Type destType)
		{
			if (destType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
				return true;

			return base.CanConvertTo (context, destType);
		}


		public override object ConvertTo (ITypeDescriptorContext context,
		                                  CultureInfo culture,object value, Type destType)
		{



			bool WebMode = ((ISupportWebMode) value).WebMode;


			// Convert back to a call in the InitializeComponent method!
			if (destType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				// The constructor takes the mode flag, so the current mode is passed through.
				ConstructorInfo ci = typeof (BackgroundSeriesStyle).GetConstructor (
				                                                                    new Type[] { typeof (bool) }
				                                                                    );
				// isComplete is false, so the serializer also writes the remaining properties
				// after the constructor call.
				return new System.ComponentModel.Design.Serialization.InstanceDescriptor (ci, new object[] { WebMode }, false);
			}
			else
				return base.ConvertTo (context, culture, value, destType);

		}

	}
}
