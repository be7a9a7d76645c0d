/*
 * Draws a single-series pie chart from the first data column, either as a 2D or view-3D pie
 * through a Pie model or as a true 3D pie through Graphics3D. MapData fills datapoint and its
 * running total, then hands the values to the Pie model. Render and RenderView3D put the model
 * into the needed mode and call InitializePieNDraw, which applies the style properties, paints,
 * and then rebuilds the data-point labels and hit-test regions from the painted pieces. Render3D
 * instead turns each value into a fraction of the total and draws every slice itself with
 * leader-line labels. All render and legend paths call MapData() first when datapoint is still
 * null.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms ;
using System.Data ;
using Valdezo.Utils;
using Valdezo.Data;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Drawing;
using Valdezo.Elements;
using Valdezo.Elements.Background;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Drawing.Drawing3D;



namespace Valdezo.Charts.Pie
{
	public class PieChart : BaseChart
	{
		/// <summary>
		/// One value per data row, read from column 0; stays null until MapData runs, and every
		/// render and legend method checks for null before using it.
		/// </summary>
		private double [] datapoint ;
		/// <summary>
		/// Holds the sum of all values, not the largest one. Render3D divides each value by it, so
		/// values 10, 30 and 60 give a total of 100, fractions 0.1, 0.3 and 0.6, and sweeps of 36,
		/// 108 and 216 degrees. A total of zero makes the double division yield NaN or infinity.
		/// </summary>
		private double maxpoint ;
		private Pie pie ; //Model of Pie
		private System.ComponentModel.Container components = null;

		
		/// <summary>
		/// Sets up the view rotation and a label format showing only the row label and percent;
		/// BindAllEvent and PostInitializeComponent run last, after the Pie model and styles exist.
		/// </summary>
		public PieChart (bool webmode) : base(webmode)
		{
			InitializeComponent();
			pie = new Pie() ;
			Real3DView.Vertical_Rotate = 116 ;
			Real3DView.Horizontal_Rotate = 0 ;
			Real3DView.Zoom = 0 ;
			this.BaseChartStyle.DataPointLabel.Visible = true ;
			this.BaseChartStyle.DataPointLabel.Format.Label = false ;
			this.BaseChartStyle.DataPointLabel.Format.Column = false ;
			this.BaseChartStyle.DataPointLabel.Format.Row = true ;
			this.BaseChartStyle.DataPointLabel.Format.Percent = true ;
			this.BaseChartStyle.DataPointLabel.Format.Value = false ;

			BindAllEvent() ;
			PostInitializeComponent() ;
		}

		public PieChart () : this(false)
		{
			
		}
		
		/// <summary>
		/// Load the self-contained demo data.
		/// </summary>		
		override protected ValdezoDataSet InitializeDemoData ()
		{
			// Single-type demo data matches the one-series layout that MapData reads.
			return new AutoDataSet().GetValdezoDemoDataSet(DemoDataType.Single);
		}
		
		/// <summary>
		/// Perform pre rendering task before render 3D z-axis.
		/// </summary>
		override protected void PreZAxis3D ()
		{

		}
		
		/// <summary>
		/// Perform pre rendering task before render 2D x or y axis.
		/// </summary>
		override protected void PreAxis2D (RectangleF oldOrigin)
		{
			
		}
		
		/// <summary>
		/// Datapoint Label Style
		/// </summary>
		override protected IDataPointLabel DataPointLabel
		{
			get
			{
				// The radius-style label object is created lazily on first access and then reused
				// for every render.
				if(datapointLabel == null)
					datapointLabel = new RadiusDataPointLabelPie() ;
				return datapointLabel ;
			}
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		protected PieProperties Properties
		{
			get
			{
				// The direct cast throws InvalidCastException if Style is not a
				// Valdezo.Glib.Styles.ChartStyle.
				return ((Valdezo.Glib.Styles.ChartStyle)Style).PieProperties ;
			}		
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		/// <summary>
		/// Rendering
		/// </summary>
		override protected void Render(System.Drawing.Graphics g, Plot plot)
		{
			if(datapoint == null)
				MapData() ;

			// Without braces this if governs the whole if/else below, so the model is rebuilt only
			// when it is currently in 3D mode. It is passed false as the last argument, the
			// opposite of RenderView3D, which passes true.
			if(pie.IsView3D())
				// Manipulate data for CategoryLabel, data in rows
				if(ChartDataLayout != null && ChartDataLayout.DataSeriesInRows)
					pie.ManipulateData(this.ColumnsLabel, datapoint,
						BaseChartStyle.ColorPalette.Palettes,
						(float)Properties.StartAngle, 360 ,LightEffect.Light,false) ;
				else
					// Manipulate data for RowsLabel, data in columns
					pie.ManipulateData(this.RowsLabel, datapoint, // datapoint cannot be null, calling MapData already done
						this.BaseChartStyle.ColorPalette.Palettes,
						(float)Properties.StartAngle, 360, LightEffect.Light,false) ;

			//Rendering Pie

			if(datapoint != null)
			{
				// The pie is fitted to the current drawable area before it is drawn, so a resize
				// takes effect on the next render.
				pie.Bound = this.InternalDrawableArea ;
				InitializePieNDraw(g) ;
			}
		} // Render

		private void InitializePieNDraw(Graphics g)
		{
			try
			{
				// The order matters: colors, start angle and maximum angle are set before
				// AlignCenter, and explosion, border and highlight before PaintPie. Any exception
				// anywhere in this block is caught and discarded, which leaves whatever was drawn
				// so far.
				pie.SetLightEffect(Properties.LightEffect) ;
				pie.SetColors(BaseChartStyle.ColorPalette.Palettes) ;
				pie.ShiftStartAngleTo(Properties.StartAngle) ;
				pie.SetMaximumAngle(Properties.MaximumAngle) ;
				pie.AlignCenter() ;
				if(Properties.ExplodeAll)
					pie.ExplodeAllSlice((int)(pie.GetRadius()*0.05F)) ;
				// SliceToExplode is 1-based and 0 means none. A value of 3 explodes piece index 2
				// by PercentExploded percent of the radius, so 25 with radius 200 gives 50.
				if(Properties.SliceToExplode > 0)
					pie.Explode(Properties.SliceToExplode - 1,Properties.PercentExploded/100F * pie.GetRadius()) ;
                
				//Update OutLineSameColor on/off
				if(this.BaseChartStyle.OutLineSameColor)
					pie.SetBorder(1,this.BaseChartStyle.ForeColor) ;
				else
					pie.SetBorder(0,Color.Transparent) ;
				
				//Update highlight
				if(Properties.HighLight > 0 && Properties.HighLight <= pie.Pieces.Count)
					pie.Pieces[Properties.HighLight - 1].HighLightColor = Properties.HightLightColor ;
				else
					pie.ResetHighLight() ;

				pie.PaintPie(g);

				// Label positions are read from the painted pieces, so this must follow PaintPie;
				// the hit-test rebuild after it iterates over these labels.
				UpdatePieDatapoint();
				
				UpdatePieToolTip() ;
			}
			catch{}
		

		}
		
		override protected void RenderView3D (Graphics g, Plot plot)
		{
			if(datapoint == null)
				MapData() ;

			// Mirrors Render: the model is rebuilt with true only when it is not already in 3D
			// mode, so repeated renders in the same mode skip the rebuild.
			if(!pie.IsView3D())
				// Manipulate data for CategoryLabel, data in rows
				if(ChartDataLayout != null && ChartDataLayout.DataSeriesInRows)
					pie.ManipulateData(this.ColumnsLabel, datapoint,
						this.BaseChartStyle.ColorPalette.Palettes,
						(float)Properties.StartAngle, 360 ,LightEffect.Light,true) ;
				else
					// Manipulate data for RowsLabel, data in columns
					pie.ManipulateData(this.RowsLabel, datapoint, // datapoint cannot be null, calling MapData already done
						this.BaseChartStyle.ColorPalette.Palettes,
						(float)Properties.StartAngle, 360, LightEffect.Light, true) ;
                // Rendering
			if(datapoint != null)
			{
				pie.Bound = this.InternalDrawableArea ;
				pie.Bound.Inflate(-10F,-10F) ;
				InitializePieNDraw(g) ;
			}
		}

		override protected void Render3D(Graphics g, Plot plot)
		{
			if(datapoint == null)
				MapData() ;
			
			if(datapoint != null)
			{				
				int nSeries , nValue;
				// Only one series is drawn, so floatData holds one row of fractions of the total,
				// which DrawR3DPie multiplies by 360.
				nSeries = 1 ;
				nValue = datapoint.Length;
				
				RectangleF bounds = this.InternalDrawableArea;
				
				PointF center = new PointF(bounds.X + bounds.Width * 0.5F, bounds.Y + bounds.Height * 0.5F);
				float radius = bounds.Width * 0.5F/(nSeries + 1);
				
				float [][] floatData = new float [nSeries][];
				for( int i = 0; i < nSeries; i++ )
				{	floatData[i] = new float[nValue];
					for( int j = 0; j < nValue; j++ )
					{	float value = (float)(datapoint[j]/maxpoint);
						floatData[i][j] = value;
					}
				}
				
				DrawR3DPie(g,(Graphics3D)plot,Properties,floatData ,nSeries, nValue);
			}
		}

		
		/// <summary>
		/// Slices are drawn in a 30 by 30 world centered on the origin. Each slice is a Pie3D at
		/// the origin with radius 0.5 and height 2.5, and start accumulates each sweep so slices
		/// follow on around the circle. If anything throws, the error message is drawn in red
		/// inside the drawable area. The finally block always restores FixBound to true and
		/// disposes the pen and string format.
		/// </summary>
		protected void DrawR3DPie(Graphics g,Graphics3D plot3D, PieProperties prop, float [][]data ,int nSeries ,int nValue )
		{
			RectangleF bound = this.InternalDrawableArea;

			PointF center = new PointF(bound.X + bound.Width * 0.5F, bound.Y + bound.Height * 0.5F);

			float start = 	prop.StartAngle ;
			float sweep ;
			float height = 2.5f ;
			float inc = 1.0f;
			bool explode = false;
			Color frillcolor;

			float radius = 0;
			Object3D pie3d = null;

			Pen leaderline = new Pen(BaseChartStyle.DataPointLabel.ForeColor);
			leaderline.EndCap = System.Drawing.Drawing2D.LineCap.ArrowAnchor;

			Point p = new Point(0,0);
			
			Point3DF leaderpoint ;

			StringFormat string_format = new StringFormat();
			string_format.LineAlignment = StringAlignment.Center;
			plot3D.WorldBound =new RectangleF(-15,-15, 30,30);
			plot3D.MoveToCenter = false;		
				
			plot3D.ComplexType = true;
			plot3D.FixBound = false;
			try
			{
				for( int series = 0; series < nSeries ; series++ )
				{
					for( int value = 0; value < nValue; value++ )
					{
						sweep = data[series][value]*360;

						// HighLight is 1-based; 0 disables it, and a value beyond the last slice
						// never matches any index.
						if(prop.HighLight != 0 && prop.HighLight - 1 < nValue && prop.HighLight - 1 == value)
							frillcolor = prop.HightLightColor ;
						else
							frillcolor = GetStyleColor(value) ;

						pie3d = new Pie3D(new Point3DF(0, 0, 0), 0.5f, height, start, sweep);
						pie3d.FillColor = pie3d.EdgeColor = frillcolor;
						
							// With OutLineSameColor on, the edge uses the chart fore color rather
							// than the slice color.
							if(BaseChartStyle.OutLineSameColor)
								pie3d.EdgeColor = BaseChartStyle.ForeColor ;

						// The hit-test region comes from the slice's projected screen path, so
						// tooltips follow the current 3D view.
						UpdateToolTip(plot3D.GetObject3DPath(pie3d), series,value);	

						plot3D.FixBound = false;
						plot3D.DrawObject3D(g,pie3d,Style.ColorPalette.Wireframe,BaseChartStyle.OutLineSameColor, true);

						if(this.BaseChartStyle.DataPointLabel.Visible)
						{
							// With v = 0 the torus point lies in the z = 0 plane at distance 1.25
							// + 2 = 3.25 from the axis at the slice's mid-angle. A mid-angle of 90
							// gives (0, 3.25, 0).
							leaderpoint = PointinTorus(start + sweep/2,0,height*0.5F,2);
							p = plot3D.World2Screen(leaderpoint);

							// Labels left of the center are right-aligned so the text extends away
							// from the pie; labels on the right are left-aligned.
							if(p.X < center.X)//left
								string_format.Alignment = StringAlignment.Far;
							else
								string_format.Alignment = StringAlignment.Near;

							// Within 20 pixels of the vertical center line the label is centered
							// horizontally and placed below or above the anchor depending on which
							// half it is in. For example, p.X = center.X + 15 falls in this band.
							if(p.X <= center.X + 20.0F && p.X >= center.X  - 20.0F)
							{
								string_format.Alignment = StringAlignment.Center ;
								if(p.Y > center.Y)
									string_format.LineAlignment = StringAlignment.Near ;
								else
									string_format.LineAlignment = StringAlignment.Far ;
							} 
							else
								string_format.LineAlignment = StringAlignment.Center ;
							
							g.DrawLine(leaderline,plot3D.World2Screen(pie3d.Center),p);
							
							// The second line shows the fraction of the total to two places, such
							// as 0.30, not a percentage.
							plot3D.DrawString3D(g, leaderpoint,
								RowsLabel[value]+
								"\n"+data[0][value].ToString("F2"),
								BaseChartStyle.DataPointLabel.Font,
								BaseChartStyle.DataPointLabel.ForeColor,
								string_format);
						}
						start += sweep ;//Update start position
					} // calc each value at a time
				} // end loop each series
				
			}
			catch(Exception E)
			{
				// The using block disposes the error font right after the message is drawn.
				using(Font errorFont = new Font("Tahoma", 8))
					g.DrawString("Not enough space to draw \n" + E.Message.ToString(), errorFont, Brushes.Red, bound);
			}
			finally
			{	plot3D.FixBound = true;	leaderline.Dispose(); string_format.Dispose();	}
		}

		private Point3DF	CalLabelPoint(Point3DF center, float radius, float angle,float height)
		{
			Point3DF endpoint = new Point3DF(0.0F,0.0F,0.0F);

			// X and Y lie on a circle of the given radius around the center at the angle in
			// degrees. Z works out to height / 2 because endpoint.Z is still 0 here, so a height
			// of 2.5 gives 1.25.
			endpoint.X = (float) (center.X + radius * Math.Cos(GraphicsUtil.ToRadians(angle)));
			endpoint.Y = (float) (center.Y + radius * Math.Sin(GraphicsUtil.ToRadians(angle)));
			endpoint.Z =Math.Abs( (endpoint.Z - height )/2);
			
			return endpoint;

		}
		
		protected override void MapData(IValdezoData data)
		{
			
			// Zero rows gives an empty array and a total of 0. GetValue(0, i) is read for each row
			// index i, and the values are summed as they are read.
			int nRowCount = data.GetRowCount();
			datapoint = new double[nRowCount];
			maxpoint = 0.0F;

			Properties.NumSeries = 1;
			for (int i = 0; i < nRowCount; i++)
			{	datapoint[i] = data.GetValue(0,i);
				maxpoint += datapoint[i] ;
			}
			// The model is built in the chart's current 3D mode, so the next Render or
			// RenderView3D call rebuilds it only on a mode mismatch.
			pie.ManipulateData(this.RowsLabel, datapoint,
				this.BaseChartStyle.ColorPalette.Palettes,
				(float)Properties.StartAngle, 360,LightEffect.Light, IsView3D()) ;
		}
		
		override protected void Pre_Layout()
		{
			// Labels may be placed anywhere in the client rectangle, not only inside the drawable
			// area.
			this.DataPointLabel.Bound = this.ClientRectangle ;
		}

		private System.Drawing.Drawing2D.GraphicsPath GetPie(Graphics g, PointF center, float near, float far, float start, float sweep, Color edgecolor, Color fillColor, bool wireframe , bool outLineSameColor, float datapoint, bool explode, float radius,Rectangle pieRect)
		{
			Pen p = new Pen(edgecolor);
			System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath();

			// A negative sweep from start + sweep traces the same wedge in reverse. For start 30
			// and sweep 60, the arc begins at 90 and runs back to 30.
			gp.AddPie(pieRect.X, pieRect.Y, pieRect.Width, pieRect.Height, start+sweep, -sweep);

			return gp;

		}

		private void DrawPie(Graphics g, PointF center, float near, float far, float start, float sweep, Color edgecolor, Color fillColor,bool wireframe ,  bool outLineSameColor, float datapoint, bool explode, float radius,Rectangle pieRect)
		{
			Pen p = new Pen(edgecolor) ;
			System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath();
			
			Pen pBlack = new Pen(System.Drawing.Color.Black,3);
			
			pBlack.Alignment = System.Drawing.Drawing2D.PenAlignment.Inset;

			gp.AddPie(pieRect.X, pieRect.Y, pieRect.Width, pieRect.Height, start+sweep, -sweep);

			// Wireframe skips the fill. An outline is drawn when either wireframe or
			// OutLineSameColor is on, and wireframe without OutLineSameColor strokes with the fill
			// color so the wedge stays visible.
			if(!wireframe)
			{		
			
				SolidBrush brush = new SolidBrush(fillColor);
				g.FillPath(brush,gp);
				brush.Dispose() ;
			}
			
			gp.CloseAllFigures();
			if(outLineSameColor || wireframe )
			{
				if(wireframe && !outLineSameColor)
					p.Color = fillColor ;
				
				g.DrawPath(p, gp);
			}

			gp.Dispose() ;p.Dispose() ;
		}

		private void DrawPie(Graphics g, PointF center, float near, float far, float start, float sweep,  BackgroundStyle background,bool wireframe , bool explode)
		{
			System.Drawing.Drawing2D.GraphicsPath shape = new System.Drawing.Drawing2D.GraphicsPath();
			//calculate the bounding rectangle for smaller arc 

			PointF centerDiff = center;
			// Moving the center up and left by the radius gives the top-left corner of the square
			// bounding a circle of that radius.
			centerDiff.X -= near;
			centerDiff.Y -= near;
			SizeF nearSize = new SizeF(near * 2.0F, near * 2.0F);

			RectangleF nearRectBound = new RectangleF(centerDiff,nearSize);

			//determine the start and end point of the arc
			PointF startPoint = PointinArc(center, near, start);
			PointF endPoint = PointinArc(center, far, start);

			PointF centerOuter = center;
			centerOuter.X -= far;
			centerOuter.Y -= far;
			SizeF outerSize = new SizeF(far * 2.0F, far * 2.0F);
		
			RectangleF farRecBound = new RectangleF(centerOuter , outerSize);

			// The outer rectangle is truncated to whole pixels before the wedge is added, so
			// fractional radii lose up to a pixel.
			shape.AddPie((int)farRecBound.X,(int)farRecBound.Y , (int)farRecBound.Width, (int)farRecBound.Height, start+sweep,-sweep); 
			if(!wireframe)
				background.ApplyBackgroundStyle(g,shape);
			
			// The border is applied even in wireframe mode, independent of the background fill.
			if(background.BorderObject.Visible)
				background.BorderObject.ApplyBorder(g,background.Alpha,shape);
			shape.Dispose() ;
		}

		private PointF PointinArc(PointF center, float radius, float angle)
		{
			PointF endpoint = new PointF(0.0F,0.0F);

			// Angles are in degrees with screen y pointing down, so positive angles turn
			// clockwise. Center (100,100), radius 50 and angle 90 give (100,150).
			endpoint.X = (float) (center.X + radius * Math.Cos(GraphicsUtil.ToRadians(angle)));
			endpoint.Y = (float) (center.Y + radius * Math.Sin(GraphicsUtil.ToRadians(angle)));

			return endpoint;
			
		}

		private Point3DF PointinTorus(float u, float v, float radius,float a)
		{
			float x = (float)((radius + a * Math.Cos(GraphicsUtil.ToRadians(v))) * Math.Cos(GraphicsUtil.ToRadians(u)));
			float y = (float)((radius + a * Math.Cos(GraphicsUtil.ToRadians(v))) * Math.Sin(GraphicsUtil.ToRadians(u)));
			float z = (float)(a * Math.Sin(GraphicsUtil.ToRadians(v)));
			
			return new Point3DF(x , y , z);
			
		}
		private void DrawDatapointLabel(Graphics g, string text, PointF center, float near, float far, float start, float sweep)
		{
			SolidBrush brush = new SolidBrush(BaseChartStyle.DataPointLabel.ForeColor);
			
			StringFormat format = new StringFormat();
			format.Alignment = StringAlignment.Near;
		
			// The anchor is the slice's mid-angle at the radius halfway between near and far.
			PointF textpoint = PointinArc(center, (near + far)*0.5f, start + sweep * 0.5f);

			// With a nonzero depth the label is raised by depth height plus width, so it sits
			// above the extruded top face.
			if(!BaseChartStyle.Depth.IsEmpty)
				textpoint.Y = textpoint.Y - (BaseChartStyle.Depth.Height+ BaseChartStyle.Depth.Width);
				
			SizeF stringSize = g.MeasureString(text,BaseChartStyle.DataPointLabel.Font);

			// Subtracting half the measured size centers the text on the anchor instead of hanging
			// it from its top-left corner.
			textpoint.X -= stringSize.Width * 0.5F ;
			textpoint.Y -= stringSize.Height * 0.5F;
		
			g.DrawString(text,BaseChartStyle.DataPointLabel.Font,brush ,textpoint, format);
			brush.Dispose() ;
		}

		private void UpdatePieDatapoint()
		{
			this.DataPointLabel.VerticalOffSet = 0.5f ;
			this.DataPointLabel.HorizontalOffSet = 0.5f ;

			// Labels are rebuilt from scratch on each draw. When data series are in rows the
			// columns label the slices, otherwise the rows do, and piece i and datapoint i are
			// indexed for each label.
			this.DataPointLabel.Clear();
			//Update DataLabel position (for rendering purpose)
			if(this.ChartDataLayout != null && this.ChartDataLayout.DataSeriesInRows)
				for(int i = 0 ; i < this.ColumnsLabel.Length ; i ++)
				{	
					PointF start = PointF.Empty ;
					// Inside labels use the slice center for both ends, which draws no leader
					// line. Outside labels run from the rim to a point at 1.2 times the radius, so
					// radius 100 gives 120.
					if(this.Properties.LabelStyle == PieLabelStyle.Inside)
						start = pie.Pieces[i].GetCenter() ;
					else
						start = pie.Pieces[i].GetRim() ;

					PointF end = PointF.Empty;
					
					if(this.Properties.LabelStyle == PieLabelStyle.Inside)
						end = pie.Pieces[i].GetCenter() ;
					else
					end = pie.Pieces[i].GetPoint((int)(pie.GetRadius()*1.2F)) ;
			
					DataPoint dp = new DataPoint(
						end,	// Start point = end point
						start, // end point
						this.ColumnsLabel[i],i,"",0,(float)this.datapoint[i]) ;
					dp.Percent = pie.Pieces[i].GetPercentageValue() ;

					this.DataPointLabel.Add(dp) ;
				}
			else	
				for(int i = 0 ; i < this.RowsLabel.Length ; i ++)
				{
					PointF start = PointF.Empty ;
					if(this.Properties.LabelStyle == PieLabelStyle.Inside)
						start = pie.Pieces[i].GetCenter() ;
					else
						start = pie.Pieces[i].GetRim() ;
					
					PointF end = PointF.Empty;
					
					if(this.Properties.LabelStyle == PieLabelStyle.Inside)
						end = pie.Pieces[i].GetCenter() ;
					else
						end = pie.Pieces[i].GetPoint((int)(pie.GetRadius()*1.2F)) ;

					DataPoint dp = new DataPoint(
						end,	// Start point = end point
						start, // end point
						"",0,this.RowsLabel[i],i,(float)this.datapoint[i]) ;
                    dp.Percent = pie.Pieces[i].GetPercentageValue() ;
					this.DataPointLabel.Add(dp);
				}  
		}

		private void UpdatePieToolTip()
		{
			// Regions are rebuilt to match the labels one to one, so label i gets piece i's path
			// and its row, column and value.
			this.ChartHitTest.Clear();
			for(int i = 0 ; i < this.DataPointLabel.Count ; i ++)
			{
				Valdezo.Utils.HitTest.HitTestInfo info =
					new Valdezo.Utils.HitTest.HitTestInfo();
				DataPoint dp = this.DataPointLabel.GetDataPoint(i) ;
				
				info.SetRegion(pie.Pieces[i].GetPath()) ;
				info.ColumnNumber = dp.ColumnNumber ;
				info.RowNumber = dp.RowNumber ;
				info.ColumnLabel = dp.ColumnLabel ;
				info.RowLabel = dp.RowLabel;
				info.Value = dp.Value ;
				this.ChartHitTest.Add(info);
			}
		}
		
		override protected LegendItemsEventArgs GetPrimaryLegendItems() 
		{
			LegendItemsEventArgs	pieItems = new LegendItemsEventArgs();
			Color color = BaseChartStyle.ForeColor;

			if(datapoint == null)
				MapData() ;

			// With no layout or series in columns, each row label gets its own style color. In the
			// rows branch the color changes only when OutLineSameColor is off; otherwise every
			// item keeps the fore color.
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns)
				for(int i = 0 ; i < this.RowsLabel.Length ; i ++)
				{
					color = GetStyleColor(i);
				
					LegendItem lt = new LegendItem(LegendSymbol.Pie,color, this.RowsLabel[i]);
					pieItems.Items.Add(lt);
				}
			else
				for(int i =0 ; i < this.ColumnsLabel.Length ; i ++)
				{
					if(BaseChartStyle.OutLineSameColor == false)
						color = GetStyleColor(i);
					
					LegendItem lt = new LegendItem(LegendSymbol.Pie,color,ColumnsLabel[i]) ;
					// When Series is on, each column's series fill replaces the plain color
					// swatch, indexed by column.
					if(Properties.Series == true)
						lt.BackgroundFillObject = Properties.SeriesStyle[i].FillObject ;
					pieItems.Items.Add(lt);
				}

			return pieItems;	
		}
		override protected LegendItemsEventArgs GetSecondaryLegendItems() 
		{
			LegendItemsEventArgs	pieItems = new LegendItemsEventArgs();
			Color color = BaseChartStyle.ForeColor;

			if(datapoint == null)
				MapData() ;

			// In column layout the secondary legend lists each value to two decimals, such as
			// 12.50, in place of a label.
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns)
				for(int i = 0 ; i < this.datapoint.Length ; i ++)
				{	color = GetStyleColor(i);
					LegendItem lt = new LegendItem(LegendSymbol.Pie,color, datapoint[i].ToString("F2"));
					pieItems.Items.Add(lt);
				}
			else
				for(int i =0 ; i < this.ColumnsLabel.Length ; i ++)
				{
					if(BaseChartStyle.OutLineSameColor == false)
						color = GetStyleColor(i);
					
					LegendItem lt = new LegendItem(LegendSymbol.Pie,color,ColumnsLabel[i]) ;
					if(Properties.Series == true)
						lt.BackgroundFillObject = Properties.SeriesStyle[i].FillObject ;
					pieItems.Items.Add(lt);
				}

			return pieItems;	
		}
	}// END class PieChart
}// END NameSpace
