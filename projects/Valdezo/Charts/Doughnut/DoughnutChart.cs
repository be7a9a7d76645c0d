/*
 * Draws a doughnut chart from the first value of each data row, as a flat ring, a ring with
 * perspective depth, or a true 3D torus. Each render entry point lazily fills the cached values
 * through MapData, divides each value by their sum so every slice gets a fraction of 360 degrees,
 * and hands the fractions to the matching drawing routine. Slices run around the ring from the
 * configured start angle, and each slice's start is the previous slice's end. The flat view
 * rebuilds the data point labels before painting, and the label positions use the same radius and
 * angles as the slices.
 */
namespace Valdezo.Charts.Doughnut{
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Valdezo.Data.DataSet;
using Valdezo.Elements.Legend;
using Valdezo.Glib;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Charts.Pie;
using Valdezo.Glib.Styles;
using Valdezo.Charts;
using Valdezo.Elements;
using Valdezo.Glib.Drawing;
using Valdezo.Elements.Background;
	public sealed class DoughnutChart : BaseChart
	{
		/// <summary>
		/// Raw slice values in row order, filled by MapData; null until data has been mapped.
		/// </summary>
		private float[] datapoint;
		/// <summary>
		/// Despite its name, this holds the sum of all values in datapoint, so datapoint[i]/maxData
		/// is slice i's share of the whole ring.
		/// </summary>
		private float maxData;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Sets the default slice labels to show the row label and percentage only, and makes them
		/// visible.
		/// </summary>
		public DoughnutChart(bool webmode) : base(webmode){
			InitializeComponent();
			BaseChartStyle.DataPointLabel.Format.Label = false;
			BaseChartStyle.DataPointLabel.Format.Column = false;
			BaseChartStyle.DataPointLabel.Format.Percent = true;
			BaseChartStyle.DataPointLabel.Format.Value = false;
			BaseChartStyle.DataPointLabel.Format.Row = true;
			BaseChartStyle.DataPointLabel.Visible = true;
			this.BindAllEvent();
			this.PostInitializeComponent();
		}

		/// <summary>
		/// Builds a chart with web mode turned off.
		/// </summary>
		public DoughnutChart() : this( false){
		}

		/// <summary>
		/// Supplies a single-series demo data set, which matches MapData reading one value per row.
		/// </summary>
		protected override Valdezo.Data.DataSet.ValdezoDataSet InitializeDemoData(){
			return (new Valdezo.Data.DataSet.AutoDataSet()).GetValdezoDemoDataSet(Valdezo.Data.DataSet.DemoDataType.Single);
		}


		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ){
			if( disposing ){
				if(components != null){
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Doughnut settings taken from the chart style; the cast throws if Style is not a
		/// ChartStyle.
		/// </summary>
		private DoughnutProperties Properties{
			get{
				return ((ChartStyle) this.Style).DoughnutProperties;
			}
		}


		private void InitializeComponent(){
			components = new System.ComponentModel.Container();
		}

		/// <summary>
		/// Flat view: normalizes the values and draws the ring; if mapping still leaves datapoint
		/// null, nothing is drawn.
		/// </summary>
		protected override void Render(System.Drawing.Graphics g, Valdezo.Glib.Drawing.Plot plot){
			if(datapoint == null){
				MapData();
			}
			if(datapoint != null){
				// Each entry becomes a fraction of the total, e.g. values 1 and 3 give 0.25 and
				// 0.75, so the sweeps add up to 360 degrees.
				int n = datapoint.Length;
				float[] normdata = new float[n];
				for(int i = 0;i < n;i++){
					normdata[i] = datapoint[i]/maxData;
				}

				// The slices' hit regions are looked up among the data points, which the paint
				// has just cleared.
				UpdateDoughnutDataPoint();
				Draw2DDoughnut(g, Properties, normdata);
			}
		}

		/// <summary>
		/// Converts a percentage of the drawable width into a length; a 400-wide area gives 100 for
		/// 25 and 80 for 20.
		/// </summary>
		private float GetRadius(float percent){
			return this.InternalDrawableArea.Width * (percent/100);
		}

		/// <summary>
		/// Paints each slice in turn, advancing the start angle by the slice's sweep, and registers
		/// every slice outline with UpdateToolTip under its index.
		/// </summary>
		private void Draw2DDoughnut(Graphics g, 
			DoughnutProperties properties, 
			float[] data,
			params int[] explosed){
			Graphics2D g2 = Plot as Graphics2D;
			RectangleF rect = this.InternalDrawableArea;
			PointF center = new PointF(rect.X + rect.Width*.5f, rect.Y + 
				rect.Height*.5f);
			float start = properties.StartAngle;
			// The radius and twice the radius are passed to the doughnut calls together; outside
			// labels shrink the radius to 20 percent of the width so there is room around the
			// ring.
			float radius = GetRadius(25);
			
			if(properties.LabelStyle == PieLabelStyle.Outside){
				radius = GetRadius(20);
			}
			
			// A zero or negative width yields no radius, so nothing is painted.
			if(radius <= 0){
				return;
			}

			Color fillColor;
			
			float sweep;
			int _n = data.Length;
			for(int n = 0;n < _n;n++){
				// A fraction of 0.25 becomes a 90 degree sweep.
				sweep = data[n] * 360;
				// HighLight is one-based and 0 means no highlight; HighLight 3 recolors the slice
				// at index 2.
				if(properties.HighLight != 0 && properties.HighLight-1 < _n && 
					properties.HighLight-1 == n){
					fillColor = properties.HightLightColor;
				}else{
					fillColor = GetStyleColor(n);
				}
				
				if(!BaseChartStyle.ColorPalette.Wireframe){
					// With series styling on, each slice uses its own background style from
					// SeriesStyle, indexed by slice, instead of a plain fill color.
					if(properties.Series){
						g2.FillDoughnut(g, (BackgroundStyle) properties.SeriesStyle[n], 
							center, 
							radius,
							radius*2,
							start, 
							sweep);
					}else{				
						g2.FillDoughnut(g, center, 
							radius,
							radius*2,
							start, 
							sweep,
							BaseChartStyle.ForeColor, fillColor, BaseChartStyle.OutLineSameColor);
					}
				}else{
					// Wireframe mode only outlines each slice, one pixel wide in the fore color.
					g2.DrawDoughnut(g, center, 
						radius,
						radius*2,
						start, 
						sweep,
						BaseChartStyle.ForeColor,
						1);
				}
				UpdateToolTip(g2.GetDoughnutPath(center, 
					radius,
					radius*2,
					start, 
					sweep), 0, n, true);
				start += sweep;
			}
 
		}

		/// <summary>
		/// Perspective view: normalizes the values and draws the ring with depth. The center and
		/// radius computed here go unused, because DrawView3DDoughnut derives its own.
		/// </summary>
		protected override void RenderView3D(System.Drawing.Graphics g, Valdezo.Glib.Drawing.Plot plot){
			if(datapoint == null){
				MapData();
			}
			if(datapoint != null){
				int n = datapoint.Length;
				RectangleF rect = this.InternalDrawableArea;
				PointF center = new PointF(rect.X + rect.Width*.5f, rect.Y + 
					rect.Height*.5f);
				float radius = rect.Width * .25f;
	
				float[] normdata = new float[n];
				for(int i = 0;i < n;i++){
					normdata[i] = datapoint[i]/maxData;
				}
				DrawView3DDoughnut(g,
					Properties, normdata);
			}
		}		

		/// <summary>
		/// Draws the depth ring in three passes over all slices so that later faces paint over
		/// earlier ones. Pass 0 draws only bottom faces. Pass 1 draws inner and outer walls, plus
		/// the two end faces of an exploded slice. Pass 2 draws the top faces. Any exception in the
		/// passes is caught, and a red message is written in the bounds instead.
		/// </summary>
		private void DrawView3DDoughnut(
			Graphics g,
			DoughnutProperties prop,
			float[] data){
			RectangleF rect = this.InternalDrawableArea;
			RectangleF rect2 = this.InternalDrawableArea;
			PointF center = new PointF(rect.X + rect.Width*.5f, rect.Y + 
				rect.Height*.5f);
			bool exploded = false;
				
			int offset = 1;
			if(Properties.LabelStyle == (PieLabelStyle) PieLabelStyle.Outside){
				offset = 2;
			}
			// The ring thickness equals this radius: the inner ellipse is the outer bounds shrunk
			// by it on every side.
			float radius = rect.Width * .25f;
			
			float start = prop.StartAngle;
			float sweep;
			Color fillColor;
			float rise = 0;

			int n = data.Length;

			// Outside labels shrink the outer bounds by one radius on each side, leaving a margin
			// for labels.
			if(Properties.LabelStyle == (PieLabelStyle) PieLabelStyle.Outside){
				rect.Inflate(-radius,-radius);
				rect2.Inflate(-radius,-radius);
			}
			RectangleF rectInside = rect;
			rectInside.Inflate(-radius,-radius);

			try{
				// start is never reset between passes; because the sweeps add up to 360 degrees,
				// each pass begins again at the same angle.
				for(int word=0;word<3;word++)
					for(int i = 0;i < n;i++){
						sweep = data[i] * 360;
						if(prop.HighLight != 0 && prop.HighLight-1 < n && 
							prop.HighLight-1 == i){
							fillColor = prop.HightLightColor;
						}else{
							fillColor = GetStyleColor(i);
						}
						// SliceToExplode is one-based, and 0 disables it. An exploded slice grows
						// by ExplodeWidth percent of the radius, e.g. radius 100 and ExplodeWidth
						// 10 widen its bounds by 10 on every side.
						if(prop.SliceToExplode != 0 && prop.SliceToExplode-1 < 
							n && prop.SliceToExplode-1 == i){
							rise = radius*prop.ExplodeWidth*.01f;
							exploded = true;
						}else{
							rise = 0;
							exploded = false;
						}
						// Every slice restarts from the unexploded bounds, so an explosion never
						// carries over to the next slice.
						rect = rect2;
						rect.Inflate(rise,rise);
						rectInside = rect;
						rectInside.Inflate(-radius,-radius);
						if(word == 0){
							if(prop.Series){
								// The depth of each slice is the sum of the style's depth height
								// and width, and the same value is used in all three passes.
								DrawPerspectiveDoughnut(g,
									(BackgroundStyle) prop.SeriesStyle[i],
									new SizeF(0,0), 
									rect, 
									rectInside, 
									start,
									sweep, 
									(BaseChartStyle.Depth.Height + BaseChartStyle.Depth.Width),
									this.Style.ColorPalette.Wireframe,
									BaseChartStyle.OutLineSameColor,
									false,
									true, 
									false,
									false,
									false,
									false);
							}else{
						
							DrawPerspectiveDoughnut(g, 
								fillColor,
								BaseChartStyle.ForeColor,
								new SizeF(0,0), 
								rect, 
								rectInside, 
								start,
								sweep, 
								(this.BaseChartStyle.Depth.Height + this.BaseChartStyle.Depth.Width),
								this.Style.ColorPalette.Wireframe,
								BaseChartStyle.OutLineSameColor,
								false,
								true, 
								false,
								false,
								false,
								false
								);
							}
						}else if(word == 1){
							if(prop.Series){
								DrawPerspectiveDoughnut(g,
									(BackgroundStyle) prop.SeriesStyle[i],
									new SizeF(0,0), 
									rect, 
									rectInside,
									start,
									sweep,
									(this.BaseChartStyle.Depth.Height + this.BaseChartStyle.Depth.Width),
									this.Style.ColorPalette.Wireframe,
									BaseChartStyle.OutLineSameColor,
									false,
									false,
									true,
									true,
									exploded,
									exploded);
							}else{
						
							DrawPerspectiveDoughnut(g,
								fillColor,
								BaseChartStyle.ForeColor,
								new SizeF(0,0),
								rect, 
								rectInside,
								start, 
								sweep,
								this.BaseChartStyle.Depth.Height + this.BaseChartStyle.Depth.Width,
								this.Style.ColorPalette.Wireframe,
								BaseChartStyle.OutLineSameColor,
								false,
								false,
								true,
								true,
								exploded,
								exploded);
							}
						}else{
							if(prop.Series){
								DrawPerspectiveDoughnut(g,
									(BackgroundStyle) prop.SeriesStyle[i],
									new SizeF(0,0), 
									rect, 
									rectInside,
									start, 
									sweep,
									(this.BaseChartStyle.Depth.Height + this.BaseChartStyle.Depth.Width),
									this.Style.ColorPalette.Wireframe,
									BaseChartStyle.OutLineSameColor,
									true, 
									false,
									false,
									false,
									false,
									false);
							}else{
						
							DrawPerspectiveDoughnut(g, fillColor, 
								BaseChartStyle.ForeColor,
								new SizeF(0,0),
								rect, 
								rectInside,
								start, 
								sweep,
								this.BaseChartStyle.Depth.Height + this.BaseChartStyle.Depth.Width, 
								this.Style.ColorPalette.Wireframe,
								BaseChartStyle.OutLineSameColor,
								true, 
								false,
								false,
								false,
								false,
								false);
							}
						}
						// Advances to the next slice; with the fractions above, 90 then 270
						// degrees brings start back to where it began.
						start += sweep;
					}
			}catch{
				// Reached on any exception thrown while drawing the passes.
				using(Font font = new Font("Tahoma",8)){
					g.DrawString("Not enough space to draw", font, Brushes.Red, rect);
				}
			}
		}


		/// <summary>
		/// Builds a closed path from arcs on the outer bounds and on the inner bounds, both raised
		/// by height, over the slice's angle range.
		/// </summary>
		private GraphicsPath GetPerspectiveDoughnut(SizeF centerOffset,
				RectangleF bound,
				RectangleF insideBounds,
				float start,
				float sweep,
				float height,
				bool top,
				bool bottom,
				bool inside, 
				bool outside,
				bool pstart,
				bool pstop){
			GraphicsPath gp = new GraphicsPath();
			PointF p1,p2,p3,p4,p5,p6,p7,p8;
			RectangleF topBound = bound;
			topBound.Offset(0,-height);
			topBound.Offset(2*centerOffset.Width, centerOffset.Height);
			bound.Offset(2*centerOffset.Width, centerOffset.Height);
			PointF center = new PointF((bound.Left + bound.Right)/2, 
				(bound.Top+bound.Bottom)/2);

			center.X += centerOffset.Width;
			center.Y += centerOffset.Height;
			PointF topCenter = center;
			topCenter.Y = topCenter.Y - height;
			RectangleF inTopBound = insideBounds;
			inTopBound.Offset(0,-height);

			gp.AddArc(topBound, start+sweep, -sweep);
			p1 = gp.GetLastPoint();
			
			gp.AddArc(inTopBound, start, sweep);
			gp.AddArc(topBound, start+sweep, -sweep);
			p2 = gp.GetLastPoint();
			gp.CloseFigure();
			
			
			return gp;
		}

		/// <summary>
		/// Draws the chosen faces of one depth slice with solid colors. The bottom and top rings
		/// lie on bound and on bound raised by height. Walls join the outer and inner arcs between
		/// those levels. The end faces are quads at angle start+sweep (pstart) and at angle start
		/// (pstop). Side faces use the right-side wall color derived from fillColor, and the top
		/// uses fillColor itself.
		/// </summary>
		private void DrawPerspectiveDoughnut(Graphics g,
			Color fillColor,
			Color edgeColor,
			SizeF centerOffset,
			RectangleF bound,
			RectangleF insideBounds,
			float start,
			float sweep,
			float height,
			bool wireframe,
			bool outLineSameColor,
			bool top,
			bool bottom,
			bool inside,
			bool outside,
			bool pstart,
			bool pstop
			){
			Pen pen = new Pen(edgeColor);
			// When outLineSameColor is false the outline is drawn in the fill color; otherwise it
			// uses edgeColor.
			if(!outLineSameColor){
				pen.Color = fillColor;
			}
			SolidBrush b1 = new SolidBrush(Wall.GetSideColor(fillColor,
				WallSide.Right));
			GraphicsPath gp = new GraphicsPath();
			GraphicsPath gpTop = new GraphicsPath();
			try{
			PointF p1top,p5top,p7top;
			PointF p1,p2,p3,p5,p6;
			RectangleF topBound = bound;
			topBound.Offset(0,-height);
			// Both rings shift by twice the horizontal offset and by the vertical offset;
			// insideBounds is only raised, never shifted.
			topBound.Offset(2*centerOffset.Width, centerOffset.Height);
			bound.Offset(2*centerOffset.Width, centerOffset.Height);

			PointF center = new PointF((bound.Left + bound.Right)/2, 
				(bound.Top+bound.Bottom)/2);
			center.X += centerOffset.Width;
			center.Y += centerOffset.Height;
			PointF topCenter = center;
			topCenter.Y = topCenter.Y - height;

			RectangleF inTopBound = insideBounds;
			inTopBound.Offset(0,-height);

			// Bottom ring: the outer arc runs forward and the inner arc runs back; p1 is the outer
			// point at start+sweep and p6 is the inner point at start.
			gp.AddArc(bound, start, sweep);
			p1 = gp.GetLastPoint();
			
			gp.AddArc(insideBounds, start+sweep, -sweep);
			p6 = gp.GetLastPoint();
			gp.CloseFigure();

			if(bottom){
				if(!wireframe){
					g.FillPath(b1, gp);
				}
				g.DrawPath(pen, gp);
			}
			// The top ring is kept in its own path because it is painted last. p1top is the raised
			// outer point at start and p5top is the raised inner point at start+sweep.
			gpTop.AddArc(topBound, start+sweep, -sweep);
			p1top = gpTop.GetLastPoint();
			gpTop.AddArc(inTopBound, start, sweep);
			p5top = gpTop.GetLastPoint();
			gpTop.CloseFigure();

			gp.Reset();
			// Outer wall between the raised and base outer arcs; p2 is the raised outer point at
			// start+sweep and p3 is the base outer point at start.
			gp.AddArc(topBound, start, sweep);
			p2 = gp.GetLastPoint();
			
			gp.AddArc(bound, start+sweep, -sweep);
			p3 = gp.GetLastPoint();
			gp.CloseFigure();

			if(outside){
				if(!wireframe){
					g.FillPath(b1, gp);
				}
				g.DrawPath(pen, gp);
			}

			gp.Reset();
			// Inner wall; p7top is the raised inner point at start and p5 is the base inner point
			// at start+sweep.
			gp.AddArc(inTopBound, start+sweep, -sweep);
			p7top = gp.GetLastPoint();
			
			gp.AddArc(insideBounds, start, sweep);
			p5 = gp.GetLastPoint();
			gp.CloseFigure();

			if(inside){
				if(!wireframe){
					g.FillPath(b1, gp);
				}
				g.DrawPath(pen, gp);
			}

			gp.Reset();
			// Every corner of this quad lies at angle start+sweep, closing the slice's far end.
			gp.AddLines(new PointF[] {p5,p1,p2,p5top,p5});
			if(pstart){
				if(!wireframe){
					g.FillPath(b1, gp);
				}
				g.DrawPath(pen, gp);
			}

			gp.Reset();
			// Every corner of this quad lies at angle start, closing the slice's near end.
			gp.AddLines(new PointF[] {p6,p3,p1top,p7top,p6});
			if(pstop){
				if(!wireframe){
					g.FillPath(b1, gp);
				}
				g.DrawPath(pen, gp);
			}

			// The brush switches to the plain fill color here, so the top stands out from the
			// shaded sides.
			if(top){
				b1.Color = fillColor;
				if(!wireframe){
					g.FillPath(b1, gpTop);
				}
				g.DrawPath(pen, gpTop);
			}

			}finally{
				// Pens, brushes and paths are released even if a drawing call throws, which
				// DrawView3DDoughnut then catches.
				pen.Dispose();
				b1.Dispose();
				gp.Dispose();
				gpTop.Dispose();
			}
		}

		/// <summary>
		/// Same geometry as the solid-color overload, but each face is painted with the slice's
		/// background style. Borders come from the style's border object, and in wireframe mode
		/// they are added only on the bottom face.
		/// </summary>
		private void DrawPerspectiveDoughnut(Graphics g,
				BackgroundStyle backgroundObject,
				SizeF centerOffset,
				RectangleF bound,
				RectangleF insideBounds,
				float start,
				float sweep,
				float height,
				bool wireframe,
				bool outLineSameColor,
				bool top,
				bool bottom,
				bool inside,
				bool outside,
				bool pstart,
				bool pstop
			){

			GraphicsPath gp = new GraphicsPath();
			GraphicsPath gpTop = new GraphicsPath();
			PointF p1top,p5top,p7top;
			PointF p1,p2,p3,p5,p6;
			RectangleF topBound = bound;
			topBound.Offset(0,-height);
			topBound.Offset(2*centerOffset.Width, centerOffset.Height);
			bound.Offset(2*centerOffset.Width, centerOffset.Height);

			PointF center = new PointF((bound.Left + bound.Right)/2, 
				(bound.Top+bound.Bottom)/2);
			center.X += centerOffset.Width;
			center.Y += centerOffset.Height;
			PointF topCenter = center;
			topCenter.Y = topCenter.Y - height;

			RectangleF inTopBound = insideBounds;
			inTopBound.Offset(0,-height);

			gp.AddArc(bound, start, sweep);
			p1 = gp.GetLastPoint();
			
			gp.AddArc(insideBounds, start+sweep, -sweep);
			p6 = gp.GetLastPoint();
			gp.CloseFigure();

			if(bottom){
				backgroundObject.ApplyBackgroundStyle(g, gp);
				backgroundObject.BorderObject.ApplyBorder(g,
					backgroundObject.Alpha, gp);
			}
			gpTop.AddArc(topBound, start+sweep, -sweep);
			p1top = gpTop.GetLastPoint();
			gpTop.AddArc(inTopBound, start, sweep);
			p5top = gpTop.GetLastPoint();
			gpTop.CloseFigure();

			gp.Reset();
			gp.AddArc(topBound, start, sweep);
			p2 = gp.GetLastPoint();
			
			gp.AddArc(bound, start+sweep, -sweep);
			p3 = gp.GetLastPoint();
			gp.CloseFigure();

			if(outside){
				backgroundObject.ApplyBackgroundStyle(g, gp);
				if(!wireframe){
					backgroundObject.BorderObject.ApplyBorder(g,
						backgroundObject.Alpha, gp);
				}
			}

			gp.Reset();
			gp.AddArc(inTopBound, start+sweep, -sweep);
			p7top = gp.GetLastPoint();
			
			gp.AddArc(insideBounds, start, sweep);
			p5 = gp.GetLastPoint();
			gp.CloseFigure();

			if(inside){
				backgroundObject.ApplyBackgroundStyle(g, gp);
				if(!wireframe){
					backgroundObject.BorderObject.ApplyBorder(g,
						backgroundObject.Alpha, gp);
				}
			}

			gp.Reset();
			gp.AddLines(new PointF[] {p5,p1,p2,p5top,p5});
			if(pstart){
				backgroundObject.ApplyBackgroundStyle(g, gp);
				if(!wireframe){
					backgroundObject.BorderObject.ApplyBorder(g,
						backgroundObject.Alpha, gp);
				}
			}

			gp.Reset();
			gp.AddLines(new PointF[] {p6,p3,p1top,p7top,p6});
			if(pstop){
				backgroundObject.ApplyBackgroundStyle(g, gp);
				if(!wireframe){
					backgroundObject.BorderObject.ApplyBorder(g,
						backgroundObject.Alpha, gp);
				}
			}

			if(top){
				backgroundObject.ApplyBackgroundStyle(g, gpTop);
				if(!wireframe){
					backgroundObject.BorderObject.ApplyBorder(g,
						backgroundObject.Alpha, gpTop);
				}
			}

			gp.Dispose();
			gpTop.Dispose();
		}
		/// <summary>
		/// True 3D view: normalizes the values and draws them through the plot, which must be a
		/// Graphics3D or the cast throws.
		/// </summary>
		protected override void Render3D(System.Drawing.Graphics g, Valdezo.Glib.Drawing.Plot plot){
			if(datapoint == null){
				MapData();
			}
			if(datapoint != null){
				int n = datapoint.Length;
				float[] normdata = new float[n];
				for(int i = 0;i < n;i++){
					normdata[i] = datapoint[i]/maxData;
				}

				DrawR3DDoughnut(g, (Valdezo.Glib.Drawing.Drawing3D.Graphics3D) plot, 
					 Properties, normdata);
			}
		}
		/// <summary>
		/// Builds one torus segment per slice inside a fixed world box from -15 to 15 and projects
		/// it to the screen. When labels are visible, a leader line runs from each segment's center
		/// to its label. The plot's FixBound is turned back on when drawing finishes, even if an
		/// exception interrupts it.
		/// </summary>
		private void DrawR3DDoughnut(System.Drawing.Graphics g,
			Graphics3D plot3D, 
			DoughnutProperties prop, 
			float[] data){
			
			RectangleF rect = this.InternalDrawableArea;
			PointF center = new PointF(rect.X + rect.Width*.5f, rect.Y + 
				rect.Height*.5f);

			float start = prop.StartAngle;

			float sweep;
			float radius = 2f;
			float thickness = 1;
			bool exploded = false;

			Object3D doughnut = null;

			Color fillColor;
			float rise = 0;

			int n = data.Length;
			
			Pen tmp = new Pen(this.Style.ForeColor);
			tmp.EndCap = LineCap.ArrowAnchor;
			Point points=new Point(0,0);
			Point3DF location;
			
			StringFormat sf = new StringFormat();
			sf.LineAlignment = StringAlignment.Center;
			plot3D.WorldBound = new RectangleF(-15, -15, 30, 30);
			plot3D.MoveToCenter = false;
			plot3D.ComplexType = true;
			
			plot3D.FixBound = false;
			try{
				for(int i = 0;i < n;i++){
					sweep = data[i] * 360;
					if(prop.HighLight != 0 && prop.HighLight-1 < n && prop.HighLight-1 == i){
						fillColor = prop.HightLightColor;
					}else{
						fillColor = GetStyleColor(i);
					}

					// All segments share radius 2 and thickness 1; rise stays 0 and exploded stays
					// false for every slice here.
					doughnut = new Torus(radius + rise, thickness, start, 
						sweep,
						exploded);
					// Edges match the fill unless OutLineSameColor is set, in which case they take
					// the fore color.
					doughnut.EdgeColor = doughnut.FillColor = fillColor;
					if(BaseChartStyle.OutLineSameColor){
						doughnut.EdgeColor = BaseChartStyle.ForeColor;
					}

					plot3D.FixBound = false;
					
					plot3D.DrawObject3D(g, doughnut, 
						this.Style.ColorPalette.Wireframe, 
						this.BaseChartStyle.OutLineSameColor,
						true);
					
					if(this.BaseChartStyle.DataPointLabel.Visible){
						// The label anchor sits at the slice's middle angle with v 0, which places
						// it on the torus's equator at distance 2.5 + 1 = 3.5 from the axis.
						location = PointinTorus(start + sweep/2,0,
							radius + thickness * .5f, thickness);

						points = plot3D.World2Screen(location);
						// Labels left of the center end at the anchor and labels on the right
						// start there. Within 20 pixels of the center horizontally they are
						// centered and placed below or above by their vertical side.
						if(points.X < center.X){
							sf.Alignment = StringAlignment.Far;
						}else{
							sf.Alignment = StringAlignment.Near;
						}

						if(points.X <= center.X + 20 && 
							points.X >= center.X - 20){
							sf.Alignment = StringAlignment.Center;
							if(points.Y > center.Y){
								sf.LineAlignment = StringAlignment.Near;
							}else{
								sf.LineAlignment = StringAlignment.Far;
							}
						}else{
							sf.LineAlignment = StringAlignment.Center;
						}
						g.DrawLine(tmp, plot3D.World2Screen(doughnut.Center),
							points);
						
						// The label reads the series label, a newline, then the fraction in
						// percent format, e.g. 0.25 as 25.00 % in the current culture's style.
						if(ChartDataLayout != null && 
							ChartDataLayout.DataSeriesInRows){
							plot3D.DrawString3D(g, location,
								this.ColumnsLabel[i] + "\n" + 
								data[i].ToString("P"),
								this.BaseChartStyle.DataPointLabel.Font,
								this.BaseChartStyle.DataPointLabel.ForeColor,
								sf);
						}else{
							plot3D.DrawString3D(g, location,
								RowsLabel[i] + "\n" + 
								data[i].ToString("P"),
								this.BaseChartStyle.DataPointLabel.Font,
								this.BaseChartStyle.DataPointLabel.ForeColor,
								sf);
						}
					}	
					start += sweep;
				}
			}catch(Exception e){
				using(Font font = new Font("Tahoma",8)){
					g.DrawString("Not enough space to draw \n" + e.Message.ToString(),
						font, Brushes.Red, rect );
				}
			}finally{
				plot3D.FixBound = true;
				tmp.Dispose();
				sf.Dispose();
			}
		}

		/// <summary>
		/// Reads the first value of each row into datapoint, sums the values into maxData, and sets
		/// the series count to the row count. With no rows the arrays are empty.
		/// </summary>
		protected override void MapData(IValdezoData data){
			int n = data.GetRowCount();
			datapoint = new float[n];
			maxData = 0;

			Properties.NumSeries = n;
			for(int i = 0;i < n;i++){
				datapoint[i] = (float) data.GetValue(0, i);
				maxData += datapoint[i];
			}
		}
	
		protected override void Pre_Layout(){
		}
	
		/// <summary>
		/// Returns the point on a torus at angle u around the ring axis and angle v around the
		/// tube, both in degrees; a is the tube radius. With v 0 this reduces to (radius+a)·cos u,
		/// (radius+a)·sin u, 0.
		/// </summary>
		private Point3DF PointinTorus(float u,
				float v,
				float radius,
				float a){
			float x = (float)((radius + a*Math.Cos(GraphicsUtil.ToRadians(v))) * Math.Cos(GraphicsUtil.ToRadians(u)));
			float y = (float)((radius + a*Math.Cos(GraphicsUtil.ToRadians(v))) * Math.Sin(GraphicsUtil.ToRadians(u)));
			float z = (float)(a*Math.Sin(GraphicsUtil.ToRadians(v)));
			return new Point3DF(x,y,z);
		}
		/// <summary>
		/// Creates the radius-based label collection on first use and keeps it in the inherited
		/// field.
		/// </summary>
		protected override IDataPointLabel DataPointLabel{
			get{
				if(this.datapointLabel == null){
					this.datapointLabel = new RadiusDataPointLabel();
				}
				return this.datapointLabel;
			}
		}	
		
		/// <summary>
		/// Rebuilds one label per slice at the same center, radius and angles the flat ring uses,
		/// with the center raised by the chart depth. It also fixes the label offsets. Labels come
		/// from the rows unless the layout puts the series in rows.
		/// </summary>
		private void UpdateDoughnutDataPoint(){
			if(datapoint == null){
				MapData();
			}
			if(datapoint != null){
				this.DataPointLabel.VerticalOffSet = .2f;
				this.DataPointLabel.HorizontalOffSet = .2f;

				// Clearing happens before the count check, so a mismatch leaves the chart with no
				// labels at all.
				this.DataPointLabel.Clear();
				
				RectangleF rect = InternalDrawableArea;
				rect.Offset(0, -(BaseChartStyle.Depth.Width + BaseChartStyle.Depth.Height));
				float radius = GetRadius(25);			
				
				if(Properties.LabelStyle == (PieLabelStyle) PieLabelStyle.Outside){
					radius = GetRadius(20);
				}

				PointF center = new PointF((rect.X +rect.Right)*.5f, 
					(rect.Y+rect.Bottom)*.5f);
			
				float start = Properties.StartAngle;
				float sweep;

				int n = datapoint.Length;
				
				string[] labels;
				if(this.ChartDataLayout == null || 
					this.ChartDataLayout.DataSeriesInColumns){
					labels = RowsLabel;
				}else{
					labels = ColumnsLabel;
				}
				
				// Labels and values must pair one to one; otherwise none are added.
				if(n != labels.Length){
					return;
				}

				float percent;

				for(int i = 0;i < n;i++){
					sweep = datapoint[i]/maxData * 360;
					// The percent text uses two decimals, e.g. 25 becomes "25.00"; the raw value
					// and percent are stored with the label as well.
					percent = datapoint[i]/maxData * 100;
					
					// The same computed location is passed for both positions of the data point.
					this.DataPointLabel.Add(new DataPoint(
						RadiusDataPointLabel.GetDataPointLocation(
							center, 
							radius, 
							radius*2,
							start,
							sweep),
							RadiusDataPointLabel.GetDataPointLocation(
							center, 
							radius, 
							radius*2,
							start,
							sweep),
						percent.ToString("F2"),
						"", 
						0,
						labels[i],
						i,
						(float) datapoint[i], 
						percent));
					start += sweep;
				}
			}
		}

		/// <summary>
		/// Recomputes the label positions before the base draws them, so they follow the current
		/// layout and data.
		/// </summary>
		protected override void OnDrawDataPoint(System.Drawing.Graphics g, DataPointLabelStyle style){
			UpdateDoughnutDataPoint();
			base.OnDrawDataPoint (g, style);
		}

		/// <summary>
		/// One legend entry per row or column label, colored by index with the same GetStyleColor
		/// the slices use, so entries line up with slices.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems(){
			LegendItemsEventArgs legendItems = new LegendItemsEventArgs();
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns){
				for(int i = 0;i < this.RowsLabel.Length;i++){
					legendItems.Items.Add(new LegendItem(LegendSymbol.Doughnut, 
						this.GetStyleColor(i), 
						this.RowsLabel[i]));
				}
			}else{
				for(int i = 0;i < this.ColumnsLabel.Length;i++){
					legendItems.Items.Add(new LegendItem(LegendSymbol.Doughnut, 
						this.GetStyleColor(i), 
						this.ColumnsLabel[i]));
				}
			}
			return legendItems;
		}

		/// <summary>
		/// Builds the same items as the primary legend.
		/// </summary>
		protected override LegendItemsEventArgs GetSecondaryLegendItems(){
			LegendItemsEventArgs legendItems = new LegendItemsEventArgs();
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns){
				for(int i = 0;i < this.RowsLabel.Length;i++){
					legendItems.Items.Add(new LegendItem(LegendSymbol.Doughnut, 
						this.GetStyleColor(i), 
						this.RowsLabel[i]));
				}
			}else{
				for(int i = 0;i < this.ColumnsLabel.Length;i++){
					legendItems.Items.Add(new LegendItem(LegendSymbol.Doughnut, 
						this.GetStyleColor(i), 
						this.ColumnsLabel[i]));
				}
			}
			return legendItems;
		}

		/// <summary>
		/// Switching to the true 3D view clears OutLineSameColor, so torus edges default to the
		/// slice fill color.
		/// </summary>
		protected override void OnChartViewChanged(ChartViewEventArgs vea){
			base.OnChartViewChanged (vea);
			if(vea.ChartView == ChartViews.Real3D){
				BaseChartStyle.OutLineSameColor = false;
			}
		}
	}
}
