/*
 * Holds the appearance of a single scatter series (marker, line and color), and each setter raises
 * ValueChanged only when the new value differs from the stored one. For each generated style,
 * MakeSeriesStyle in ScatterProperties fills the marker type, series color, line color and
 * thickness.
 */
using System;
using System.Drawing;
using Valdezo.Glib.Styles;

namespace Valdezo
{
	/// <summary>
	/// This property class is used to describe the style of a single serie.
	/// </summary>
	[System.ComponentModel.TypeConverter(typeof(Valdezo.Glib.Design.TypeConverters.ScatterSeriesStyleTypeConverter))]	
	public sealed class ScatterSeriesStyle
	{
		/// <summary>
		/// Unset fields take type defaults: Size.Empty marker size, Color.Empty colors, thickness 0
		/// and DashStyle.Solid, which agree with the DefaultValue attributes on LineThickness and
		/// LineStyle.
		/// </summary>
		private System.Drawing.Size					markerSize;
		private Valdezo.Elements.Markers.MarkerType 	markerType;
		private bool								showLine;
		private Color  								lineColor;
		private int  								lineThickness;
		private System.Drawing.Drawing2D.DashStyle 	lineStyle;
		private Color 								seriesColor;
		
		/// <summary>
		/// Event raised when one property changes
		/// </summary>
	    public event System.EventHandler ValueChanged;

		
		[System.ComponentModel.Category("Series Style")]
		[System.ComponentModel.Description("")]
		public Color SeriesColor
		{
			get { return seriesColor; }		
			set
			{
				// Color equality also compares the name, so assigning Color.FromArgb(255, 0, 0)
				// over Color.Red counts as a change and raises ValueChanged.
				if (seriesColor != value)
				{
					seriesColor = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}



		[System.ComponentModel.Category("Series Style")]
		[System.ComponentModel.Description("")]
		[System.ComponentModel.DefaultValue(false)]
		public bool Showline
		{
			get{ return showLine; }			
			set
			{
				if (showLine != value)
				{
					showLine = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		[System.ComponentModel.Category("Line Properties")]
		[System.ComponentModel.Description("the width of this Serie.")]
		[System.ComponentModel.DefaultValue(0)]
		public int LineThickness	
		{		
			get{ return lineThickness; }			
			set
			{
				if (lineThickness != value)
				{
					lineThickness = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		[System.ComponentModel.Category("Line Properties")]
		[System.ComponentModel.Description("")]
		public Color LineColor			
		{
			get { return lineColor; }			
			set
			{
				if (lineColor != value)
				{
					lineColor=  value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

        /// <summary>
        /// Get / Set the Line Style  (Default DashStyle.Solid)
        /// </summary>
        [System.ComponentModel.Category("Line Properties")]
        [System.ComponentModel.Editor(typeof(Valdezo.Glib.Design.UIEditors.DashStyleEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [System.ComponentModel.DefaultValue(System.Drawing.Drawing2D.DashStyle.Solid)]
        [System.ComponentModel.Description("The style used for dashed lines drawn with this Serie.")]
        public System.Drawing.Drawing2D.DashStyle LineStyle
        {
            get { return lineStyle; }
            set
            {
                // Custom is rejected without error, leaving the previous style and raising
                // nothing.
                if (lineStyle != value  && value != System.Drawing.Drawing2D.DashStyle.Custom)
                {
                    lineStyle = value;
                    Value_Changed(EventArgs.Empty);
                }
            }
        }

		[System.ComponentModel.Category("Marker")]
		[System.ComponentModel.Description("Marker Size")]
		public System.Drawing.Size MarkerSize
		{
			get{ return markerSize; }
			set 
			{
				if(markerSize != value)
				{
					markerSize =  value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		[System.ComponentModel.Description("Marker Type")]
		[System.ComponentModel.Category("Marker")]
		public Valdezo.Elements.Markers.MarkerType MarkerType
		{
			get{ return markerType; }
			
			set
			{
				if(markerType != value)
				{
					markerType =  value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}		

		/// <summary>
		/// Raised with this style as sender; with no subscribers the change is only stored.
		/// </summary>
		private void Value_Changed(EventArgs e)
		{
        	if(ValueChanged !=null)
            	ValueChanged(this, e);
		}
	} // end class ScatterSeriesStyle

}
