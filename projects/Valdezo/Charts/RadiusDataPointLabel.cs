using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Valdezo.Glib;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Design;
using Valdezo.Utils.TxtFormat;
namespace Valdezo.Charts
{
	/// <summary>
	/// The datalabel of radius chart.
	/// </summary>
	public class RadiusDataPointLabel : DataPointLabel
	{		

		/// <summary>
		/// Public Constructor
		/// </summary>
		public RadiusDataPointLabel()
		{
		}		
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
			// Radial points are already in screen space, so no conversion is applied.
			return new PointF(x,y);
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
			RectangleF rect;

			foreach(DataPoint dataPoint in this.Items)
				if(styles.Visible)
				{

					pt = ConvertPoint(dataPoint.Point.X,dataPoint.Point.Y,
						plot2D);
			// Means Direct Line Drawing
					if (!(dataPoint.StartDirecLinePoint.IsEmpty))
					{
						// The leader line's clip excludes this measured text box so the line stops
						// at the label.
						txt = CustomFormat.ToString(dataPoint.ToString(styles.Format));
						size = g.MeasureString(txt, styles.Font);
						rect = this.GetDataPointAlignmentBound(pt,size,
							this.VerticalOffSet, this.HorizontalOffSet,
							styles.Alignment);		
						this.DrawDirectLine(g,dataPoint.StartDirecLinePoint.ToPoint2D(),
							pt,rect);
					}
					
				

					DrawDataPoint(g,plot2D,
							dataPoint.ToString(styles.Format),
							styles.Font,
							styles.ForeColor,
							styles.Alignment,
							this.VerticalOffSet,this.HorizontalOffSet,
							pt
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
				(float)Math.Min(pt1.X,pt2.X) ,
				(float)Math.Min(pt1.Y,pt2.Y));

			PointF p2 = new PointF(
				(float)Math.Max(pt1.X,pt2.X) ,
				(float)Math.Max(pt1.Y,pt2.Y));
			
			// calculate the width and heith of the direct line
			SizeF size = new SizeF((float)Math.Abs(p2.X-p1.X),
				(float)Math.Abs(p2.Y-p1.Y));

			// A purely horizontal or vertical line has zero width or height; 5 keeps the clip
			// region non-empty so the line still draws.
			if (size.Width <=0)
				size.Width = 5f;
			if (size.Height <=0)
				size.Height = 5f;
			
			Pen pen  = new Pen(Color.Black);
			Region region = new Region(new RectangleF(p1, size));
			Region dataRegion = new Region(bound);
			
			// The line is clipped to the bounding box of its two ends minus the label box.
			region.Exclude(bound);
						
			SmoothingMode tmpSmotthingMode = g.SmoothingMode;
			// The container scopes the clip change; EndContainer restores the previous clip and
			// state.
			GraphicsContainer state = g.BeginContainer();	
			g.SmoothingMode = tmpSmotthingMode;
			g.SetClip(region, CombineMode.Replace);		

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
			// Midpoint of the two radii at the middle angle. Example: near 40, far 60, start 0,
			// sweep 90 gives radius 50 at 45 degrees, about (center.X+35.4, center.Y+35.4).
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
			// Y grows downward on screen, so positive angles turn clockwise.
			return new PointF(0,0){ 
				X=(float)(center.X + radius*Math.Cos(GraphicsUtil.ToRadians(angle))),
				Y=(float)(center.Y + radius*Math.Sin(GraphicsUtil.ToRadians(angle)))
				};
		} 
	}


}
