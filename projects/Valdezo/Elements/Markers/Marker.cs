/*
 * A marker base class and two shapes that draw either at a point or in a rectangle. Each Draw
 * overload forwards to the virtual DrawMarker, whose base versions draw nothing, so each subclass
 * defines its look by overriding DrawMarker. Asterisk strokes lines and Circle fills an ellipse.
 * The overloads without a color use a fixed color chosen by each shape.
 */
using System;
using System.Drawing;

namespace Valdezo.Elements.Markers
{	
	public class Marker
	{
		#region Markers

		MarkerProperties m_markerProperties;

		public virtual MarkerProperties markerProperties
		{
			get{ return m_markerProperties; }
			set{ m_markerProperties = value; }
		}

		#endregion

		#region Constructors
		public Marker()
		{		
		}
		#endregion

		#region Drawing code
		public virtual void Draw(Graphics g,Rectangle rect)
		{
            this.DrawMarker(g,rect);
		}
		public virtual void Draw(Graphics g,Rectangle rect,Color  color)
		{
			this.DrawMarker(g,rect,color) ;
		}
		/// <summary>
		/// Centres a rectangle of the given size on the point using integer halves, so 10x6 at
		/// (50,50) gives (45,47,10,6). A zero or negative width or height draws nothing.
		/// </summary>
		public virtual void Draw(Graphics g,Size size,Point point,Color color)
		{
			if(size.Width > 0.0 && size.Height > 0.0)
			{
				Rectangle rect = new Rectangle(0,0,0,0);
				rect.X = point.X - size.Width /2;
				rect.Y = point.Y - size.Height /2;
				rect.Width = size.Width;
				rect.Height = size.Height;

				DrawMarker(g,rect,color) ;
			}
		}

		public virtual void DrawMarker(Graphics g,Rectangle rect)
		{
		}
		public virtual void DrawMarker(Graphics g,Rectangle rect,Color color)
		{
		}
		#endregion
	}

	public class Asterisk:Marker
	{
		#region Constructors
		public Asterisk()
		{
		}
		#endregion

		#region Drawing code
		public override void DrawMarker(Graphics g, Rectangle rect)
		{
			// Draws four black strokes 2 pixels wide: a vertical and a horizontal line through the
			// centre, plus two diagonals. Each diagonal end moves inward by about 0.21 of the
			// width, because width/2 minus width/√2 is negative; width 10 moves the ends about 2
			// pixels in. The diagonal offsets use the width on both axes.
			Pen p = new Pen(Color.Black,2f);
			g.DrawLine(p,Convert.ToInt32(rect.X - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Top - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Right + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Bottom + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))));
			g.DrawLine(p,Convert.ToInt32(rect.X - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Bottom + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Right + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Top - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))));
			g.DrawLine(p,new Point(rect.X+rect.Width/2,rect.Top),new Point(rect.X+rect.Width/2,rect.Bottom));
			g.DrawLine(p,new Point(rect.Left,rect.Height/2+rect.Y),new Point(rect.Right,rect.Height/2+rect.Y));
			p.Dispose();
		}
		public override void DrawMarker(Graphics g,Rectangle rect,Color color)
		{
			// Draws the same four strokes in the given color.
			Pen p = new Pen(color,2f);
			g.DrawLine(p,Convert.ToInt32(rect.X - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Top - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Right + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Bottom + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))));
			g.DrawLine(p,Convert.ToInt32(rect.X - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Bottom + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Right + ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))),Convert.ToInt32(rect.Top - ((rect.Width/2) - (rect.Width/Math.Sqrt(2)))));
            g.DrawLine(p,new Point(rect.X+rect.Width/2,rect.Top),new Point(rect.X+rect.Width/2,rect.Bottom));
			g.DrawLine(p,new Point(rect.Left,rect.Height/2+rect.Y),new Point(rect.Right,rect.Height/2+rect.Y));
			p.Dispose();
		}
		#endregion
	}

	public class Circle: Marker 
	{
		#region Constructors
		public Circle()
		{
		}
		#endregion

		#region Drawing code
		public override void DrawMarker(Graphics g,Rectangle rect)
		{
			// Without a color, the circle is filled blue.
			using (SolidBrush p = new SolidBrush(Color.Blue))
				g.FillEllipse(p,rect);
		}
		public override void DrawMarker(Graphics g,Rectangle rect,Color color)
		{
			using (SolidBrush p = new SolidBrush(color))
				g.FillEllipse(p,rect);
		}
		#endregion
	}
}
