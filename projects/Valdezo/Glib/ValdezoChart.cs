// The chart control a form holds: it shows the chart of the kind Chart names, made by
// ChartFactory, and hands it its data.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Valdezo.Charts;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Container;
using Valdezo.Glib.Design.Designers;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Styles;

namespace Valdezo.Glib
{
	[Designer(typeof(ChartDesigner)), DefaultProperty("Chart")]
	public class ValdezoChart : UserControl, IValdezoChart
	{
		private ChartTypes chartType;
		private BaseChart chart;
		private object[] ignoreNode;

		public ValdezoChart()
		{
			Size = new Size(450, 350);
			Chart = ChartTypes.VerticalBar;
		}

		/// <summary>The kind of chart shown; setting it replaces the chart with a new one of that kind.</summary>
		[Category("Chart"), Description("The kind of chart shown.")]
		public ChartTypes Chart
		{
			get { return chartType; }
			set
			{
				if (chart != null && chartType == value) return;
				chartType = value;
				BaseChart old = chart;
				chart = ChartFactory.MakeChart(value);
				((ChartStyle)chart.Style).ChartType = value;
				chart.Dock = DockStyle.Fill;
				SuspendLayout();
				if (old != null)
				{
					Controls.Remove(old);
					old.Dispose();
				}
				Controls.Add(chart);
				ResumeLayout();
			}
		}

		/// <summary>The chart control inside, for its styles, axes and events.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public BaseChart ChartControl { get { return chart; } }

		/// <summary>The chart's style; the designer shows it through ChartStyleWebTypeConverter.</summary>
		[Category("Chart"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ChartStyle Style { get { return (ChartStyle)chart.Style; } }

		[Category("Chart"), Description("The rotation and zoom of a real 3D view.")]
		public Real3DView Real3DSetting { get { return chart.Real3DView; } }

		/// <summary>The style nodes a save leaves out and a load keeps.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object[] IgnoreNode { get { return ignoreNode; } set { ignoreNode = value; } }

		/// <summary>Shows the data set, read as the layout says, in the chart.</summary>
		public void BindData(ValdezoDataSet dataset, ValdezoDataLayout layout)
		{
			chart.BindData(dataset, layout);
		}
	}
}
