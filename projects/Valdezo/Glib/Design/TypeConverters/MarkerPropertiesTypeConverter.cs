using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Collections;
using System.Reflection;
using System.Drawing.Design;
using Valdezo.Elements.Markers;


namespace Valdezo.Glib.Design.TypeConverters
{
	/// <summary>
	/// A type converter for the MarkerProperties class for use with a PropertyGrid
	/// </summary>

  public class MarkerPropertiesTypeConverter : TypeConverter
	{
	

		public MarkerPropertiesTypeConverter ()
		{
		}

		public override bool GetPropertiesSupported (ITypeDescriptorContext context)
		{
			// Indicate that we support properties
			return true;
		}

		/// <summary>
		/// Get the possible properties available in the MarkerProperties object
		/// </summary>
		/// <param name="context">Type descriptor context to get properties from</param>
		/// <param name="value"></param>
		/// <param name="attributes">Attributes to get properties of</param>
		/// <returns>PropertyDescriptorCollection of properties</returns>

		public override PropertyDescriptorCollection GetProperties (ITypeDescriptorContext context,
		                                                            Object value, Attribute[] attributes)
		{
			// Properties are read from the MarkerProperties type, not from the instance, so any
			// instance-level descriptors are ignored.
			PropertyDescriptorCollection collection =
				TypeDescriptor.GetProperties (typeof (MarkerProperties), attributes);

			// The sort order is the collection's own current order.
			string[] propertyOrder = new string[collection.Count];
			for (int i = 0; i < collection.Count; i++)
				propertyOrder[i] = collection[i].Name;

			return collection.Sort (propertyOrder);


		} // GetProperties

		public override bool CanConvertFrom (ITypeDescriptorContext context, Type sourceType)
		{
			// Reports every source type as convertible. ConvertFrom passes anything other than a
			// string on to the base class.
			return true;
		}

		public override bool CanConvertTo (ITypeDescriptorContext context, Type destinationType)
		{
			if (destinationType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
				// Signal support of source and destination it can convert
				return true;
			else
				return false;
		}

		/// <summary>
		/// Indicate that we support CreateInstance
		/// </summary>

		public override bool GetCreateInstanceSupported (ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// Create an instance of MarkerProperties so that the PropertyGrid can assign
		/// values to it.
		/// </summary>

		public override Object CreateInstance (ITypeDescriptorContext context, IDictionary propertyValues)
		{
			// The dictionary must hold MarkerSize and MarkerType. A missing key yields null, and
			// unboxing that null throws.
			MarkerProperties result = new MarkerProperties ();

			result.MarkerSize = ( Size ) propertyValues["MarkerSize"];
			result.MarkerType = ( MarkerType ) propertyValues["MarkerType"];

			return result;
		}


		/// <summary>
		/// Only support conversion back from the string we produce!
		/// </summary>

		public override object ConvertFrom (ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			// Any string converts to a default MarkerProperties instance.
			if (value is string)
				return new MarkerProperties ();
			else

				return base.ConvertFrom (context, culture, value);
		}

		/// <summary>
		/// Produce an instance descriptor or a display string for a MarkerProperties instance.
		/// </summary>
		/// <param name="context">TypeDescriptorContext</param>
		/// <param name="culture"></param>
		/// <param name="value"></param>
		/// <param name="destinationType"></param>
		/// <returns></returns>

		public override Object ConvertTo (ITypeDescriptorContext context, CultureInfo culture,
		                                  Object value, Type destinationType)

		{
			object result = null;
			;
			// The cast runs first, so this method needs a MarkerProperties value for every
			// destination type.
			MarkerProperties dp = ( MarkerProperties ) value;

			// Convert back to a call in the InitializeComponent method!
			if (destinationType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
			{
				// Generated code targets a (Size, int) constructor and passes the marker size plus
				// the marker type as an int.
				ConstructorInfo ci =
					typeof (MarkerProperties).GetConstructor
						(
						                                                   new Type[] {typeof (System.Drawing.Size), typeof (int)}
						                                                   );
				return new System.ComponentModel.Design.Serialization.InstanceDescriptor
				       (ci, new object[] {dp.MarkerSize, (int) dp.MarkerType});
			}

			else if (destinationType == typeof (string))
			{
				// We can only handle strings

				if (culture == null)
					culture = CultureInfo.CurrentCulture;

				// Both entries stay null, so the joined display text is just the list separator
				// followed by a space.
				string[] resultos = new string[2];


				TypeConverter conv = TypeDescriptor.GetConverter (typeof (byte)); // Int32
				TypeConverter boolConv = TypeDescriptor.GetConverter (typeof (bool));


				// Note the strings are not localized!

				result = String.Join (culture.TextInfo.ListSeparator + " ",
				                                                                              resultos);
			}
			else
				result = base.ConvertTo (context, culture, value, destinationType);

			return result;
		}


	}
}
