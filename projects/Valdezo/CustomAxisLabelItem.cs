using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Design.TypeConverters;


namespace Valdezo
{
	/// <summary>
	/// Represents a CustomAxisLabelItem class
	/// </summary>
	[TypeConverterAttribute(typeof(Valdezo.Glib.Design.TypeConverters.CustomLabelTypeConverter))]
	public sealed class CustomAxisLabelItem
	{
		private string txt;
		private string mappingValue;

		#region Event handlers

		/// <summary>
		/// Raised on any change to MappingValue or Text so the owning collection can propagate it.
		/// </summary>
		internal event EventHandler ValueChanged; 

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomAxisLabelItem"/> class.
		/// </summary>
		public CustomAxisLabelItem()
			: this("Auto", string.Empty)
		{ }

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomAxisLabelItem"/> class.
		/// </summary>
		/// <param name="value">The vale.</param>
		/// <param name="text">The text.</param>
		public CustomAxisLabelItem(string value, string text)
		{ 
			this.mappingValue = value;
			this.txt = text; 
		}
		
		/// <summary>
		/// Gets or sets the mapping value of this custom axis label.
		/// </summary>
		/// <value>The mapping value.</value>
		[DefaultValueAttribute(null)]
		[CategoryAttribute("Custom Label")]
		public string MappingValue
		{
			get { return mappingValue; }
			set
			{
				// An empty string is ignored, so once set the mapping value can never be cleared
				// back to empty; null is still accepted.
				if (mappingValue != value && value != string.Empty)
				{
					mappingValue = value;
					OnChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets the text label text
		/// </summary>
		/// <value>The string text cantains in the label.</value>
		[DefaultValueAttribute(null)]
		[DescriptionAttribute("The text contained in the custom label.")]
		[CategoryAttribute("Custom Label")]
		public string Text
		{
			get { return txt; }
			set
			{
				if (txt != value)
				{
					txt = value;
					OnChanged();
				}
			}
		}

		/// <summary>
		/// Gets the map value.
		/// </summary>
		/// <returns></returns>
		public double GetMapValue()
		{
			try
			{
			    // Parses with the invariant culture, so a value such as "1.5" reads the same
			    // under a culture that uses a comma decimal separator.
			    double a = double.Parse(mappingValue, System.Globalization.CultureInfo.InvariantCulture);
				return a;
			}
			catch
			{ 
				// Any value that does not parse, including the default "Auto", null and empty,
				// yields double.MaxValue, which callers treat as "no explicit position".
				return double.MaxValue; 
			}
		}


		/// <summary>
		/// Gets the label text.
		/// </summary>
		/// <returns>A string that distinguishes the CustomAxisLabelItem </returns>
		public override string ToString()
		{ return txt;}

		/// <summary>
		/// Raises the value changed event.
		/// </summary>
		private void OnChanged()
		{ if (ValueChanged != null) ValueChanged(this, EventArgs.Empty); }
	}
}
