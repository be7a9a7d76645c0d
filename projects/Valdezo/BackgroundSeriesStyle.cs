/*
 * Declares a style subclass that adds no behaviour to BackgroundStyle. Both constructors forward
 * to the base ones, and FillObject and BorderObject only pass through to the base accessors. What
 * differs is the type converters and content serialization attached to them.
 */
using System.ComponentModel;
using Web = System.Web;
using Glib = Valdezo.Glib.Design;
using Valdezo.Utils.Serialization;
using Valdezo.Elements.Background;
using Valdezo.Glib.Design.TypeConverters;

using Window = System.Windows.Forms;

namespace Valdezo 
{
	/// <summary>
	/// Replaces the base class's BackgroundStyleTypeConverter for this subclass.
	/// </summary>
	[TypeConverter(typeof(BackgroudTypeConverter))]
	public sealed class BackgroundSeriesStyle : BackgroundStyle
	{

		public BackgroundSeriesStyle():base()
		{
		}
		public BackgroundSeriesStyle(bool webmode):base(webmode)
		{		
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[TypeConverter(typeof(BackgroundFillStyleTypeConverter))]
		public override BackgroundFillObject FillObject
		{
			get
			{
				return base.FillObject;
			}
			set
			{
				base.FillObject=value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		TypeConverter(typeof(BackgroundBorderTypeConverter))]
		public override BackgroundBorder BorderObject
		{
			get
			{
				return base.BorderObject;
			}
			set
			{
				base.BorderObject=value;
			}
		}
		
	}
}
