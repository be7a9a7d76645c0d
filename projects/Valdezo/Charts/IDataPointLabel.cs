// The data points a chart lays out, and the labels drawn at them.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Charts
{
	public interface IDataPointLabel
	{
		int Count { get; }
		Rectangle Bound { get; set; }
		float VerticalOffSet { get; set; }
		float HorizontalOffSet { get; set; }
		void Add(DataPoint dataPoint);
		void Clear();
		DataPoint GetDataPoint(int index);
		DataPoint GetDataPoint(int col, int row);
		bool UsePlot { get; set; }
		void DrawDataPoint(Graphics g, Plot plot, DataPointLabelStyle styles);
	}
}
