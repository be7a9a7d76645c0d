// The piece of ChartStyle that holds its constructor.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Charts;
using Valdezo.Elements.Background;
using Valdezo.Elements.Markers;

namespace Valdezo.Glib.Styles
{
	public partial class ChartStyle
	{
		/// <summary>A style with the defaults its properties declare; webmode selects the web fills.</summary>
		public ChartStyle(bool webmode)
		{
			this.WebMode = webmode;
			focus = new Focus();
			font = new Font("Tahoma", 8);
			wall = new WallStyle();
			wallWidth = 5.0f;
			gap = new Rectangle(5, 5, 95, 95);
			markerProperties = new MarkerProperties();
			datapointStyle = new DataPointLabelStyle();
			BindingStyle();
		}
	}
}
