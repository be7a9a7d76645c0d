using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Valdezo.Glib;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Styles;
using Valdezo.Utils.TxtFormat;
namespace Valdezo.Charts
{
	/// <summary>
	///The Datalabel of radius chart.
	/// </summary>
	public class RadiusDataPointLabelPie : DataPointLabel
	{	
		#region constructor
		/// <summary>
		/// Public Constructor
		/// </summary>
		public RadiusDataPointLabelPie():base()
		{
		}		
		#endregion		
		#region private methods
		/// <summary>
		/// gets the converted 2D point from 3D point.
		/// </summary>
		/// <param name="x">x coordinate</param>
		/// <param name="y">y coordinate</param>
		/// <param name="plot2D">reference the 2D coordinate</param>
		/// <returns>the datapoint's 2D point</returns>
		protected override PointF ConvertPoint(float x,float y,
			Graphics2D plot2D)
		{						
			return new PointF(x,y);
		}		
		/// <summary>
		/// Gets a point that depends on the direct line and starting point 
		/// </summary>
		/// <param name="pt">point start point</param> 
		/// <param name="pt2">point end point</param>
		/// <param name="Voffset">offset in vertical</param> 
		/// <param name="Hoffset">offset in Horizontal</param>
		/// <param name="format">format of the datapoint</param>
		/// <param name="txt">text of the datapoint</param>
		/// <param name="font">font of the datapoint</param>
		/// <param name="g">graphics object</param>
		/// <returns>the point of the text of aligment</returns>
		public override  PointF DataPointAutoAlignment(PointF pt,PointF pt2,
			float Voffset, float Hoffset,
			StringFormat format, string txt,Font font ,Graphics g)
		{
			// Pie labels are always centred on the point; the leader end point and offsets are not
			// used.
			format.Alignment   = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;
			return pt;
		}
		/// <summary>
		/// Draw the datapoints for all style
		/// </summary>
		/// <param name="g">Graphics to use for drawing.</param>
		/// <param name="plot">The plot area to draw within.</param>
		/// <param name="styles">The datapointStyles collection.</param>
		/// <returns>void</returns>
		protected override void DrawSingleStyleDataPoint(Graphics g,
			Plot plot,DataPointLabelStyle styles)
		{
			PointF pt;	
			Graphics2D plot2D = plot as Graphics2D;
			string txt;
			SizeF size;
			StringFormat format;
			PointF pt2;
			float x;
			float y;
			float width;
			float height;
			RectangleF rect;

			foreach(DataPoint dataPoint in this.Items)
				if(styles.Visible)
				{
					pt= ConvertPoint(dataPoint.Point.X,dataPoint.Point.Y,
								plot2D );
					
					if (!(dataPoint.StartDirecLinePoint.IsEmpty))
					{
						txt = CustomFormat.ToString(dataPoint.ToString(styles.Format));

						size = g.MeasureString(txt, styles.Font);

						format = new StringFormat();
						pt2 = DataPointAutoAlignment(pt,
							dataPoint.StartDirecLinePoint.ToPoint2D(),
							this.VerticalOffSet, this.HorizontalOffSet,
							format,
							dataPoint.ToString(styles.Format),
							styles.Font,g);
						
						// The label box is the measured text grown by 2 on every side, centred on
						// the aligned point, so the line stops short of the text.
						x = pt2.X-size.Width/2-2;
						y = pt2.Y-size.Height/2-2;
						width = size.Width + 4;
						height = size.Height + 4;
						rect = new RectangleF(x,y,width,height);
						this.DrawDirectLine(g,dataPoint.StartDirecLinePoint.ToPoint2D(),
												pt2,rect);
						format.Dispose();
					}
					
					DrawDataPoint(g,plot2D,
						dataPoint.ToString(styles.Format),
						styles.Font,
						styles.ForeColor,
						styles.Alignment,
						this.VerticalOffSet,this.HorizontalOffSet,
						pt,
						dataPoint.StartDirecLinePoint.ToPoint2D()
						);		
				}	
		}				
		
		/// <summary>
		/// Draw the direct line from external pt to the center pt
		/// </summary>
		/// <param name="g">Graphics2D object to draw</param>
		/// <param name="pt1">start point</param>
		/// <param name="pt2">end point</param>
		/// <param name="bound">bounds of the whole text</param>
		protected virtual void DrawDirectLine(Graphics g, PointF pt1,
			PointF pt2,RectangleF bound)
		{
			// calculate the start point and end point of the direct line
			PointF p1 = new PointF(
				(float)Math.Min(pt1.X,pt2.X) - 2f,
				(float)Math.Min(pt1.Y,pt2.Y) - 2f);

			PointF p2 = new PointF(
				(float)Math.Max(pt1.X,pt2.X),
				(float)Math.Max(pt1.Y,pt2.Y));
			
			// calculate the width and heith of the direct line
			SizeF size = new SizeF((float)Math.Abs(p2.X-p1.X),
				(float)Math.Abs(p2.Y-p1.Y));

			// With the widening, a straight line still yields a 2-pixel extent; anything that
			// small is raised to 10 so the clip is not empty.
			if (size.Width <= 2f)
				size.Width = 10f;
			if (size.Height <= 2f)
				size.Height = 10f;
			
			Pen pen  = new Pen(Color.Black);
			Region region = new Region(new RectangleF(p1, size));
			Region dataRegion = new Region(bound);

			region.Exclude(bound);	
					
			SmoothingMode tmpSmotthingMode = g.SmoothingMode;
						
			GraphicsContainer state = g.BeginContainer();					
			g.SmoothingMode = tmpSmotthingMode;			
			// Assigning Clip replaces the clip, equivalent to SetClip with Replace; EndContainer
			// restores it.
			g.Clip = region;			
			g.DrawLine(pen, pt1, pt2);
			
			g.EndContainer(state);

			pen.Dispose();
			dataRegion.Dispose();			
			region.Dispose();
		}	
		/// <summary>
		/// gets a point that via center from big slice and small sclice
		/// </summary>
		/// <param name="center">the center of pie arc</param>
		///  <param name="near">big radius</param>
		/// <param name="far">small radius</param>
		/// <param name="start">start of angel.</param>
		/// <param name="sweep">sweep ofr sweep.</param>
		/// <returns>return the average angle point</returns>
		public static PointF GetDataPointLocation(PointF center, 
			float near,float far,
			float start, float sweep) 
		{			
			// Example: near 20, far 80, start 90, sweep 60 gives radius 50 at 120 degrees.
			return PointinArc(center, (near+far)*0.5f,
				start + sweep*0.5f); 					
		}	
		/// <summary>
		/// Gets a point in a arc.
		/// </summary>
		/// <param name="center">center of the point</param>
		/// <param name="radius">radius</param>
		/// <param name="angle">angle</param>
		/// <returns>The Point</returns>
		public static PointF PointinArc(PointF center, float radius, float angle) 			
		{ 
			return new PointF(0,0){ 
				X=(float)(center.X + radius*Math.Cos(GraphicsUtil.ToRadians(angle))),
				Y=(float)(center.Y + radius*Math.Sin(GraphicsUtil.ToRadians(angle)))
				};
		} 
		#endregion	
	}
}
