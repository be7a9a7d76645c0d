using System;
using System.Drawing ;

namespace Valdezo.Elements.GuideLine
{
	/// <summary>
	/// GuideLineEventArgs passes the focus area 
	/// that the user selected through the GuideLine element.
	/// </summary>
	public class GuideLineEventArgs : EventArgs
	{
		/// <summary>
		/// ScreenValue is in plot pixels as float. WorldValue is in chart units truncated to int
		/// and may have negative width or height.
		/// </summary>
		private  RectangleF screenBound;
		private  Rectangle worldBound;

		public GuideLineEventArgs ( )
		{
			// Both rectangles stay empty until the properties are set.
			screenBound = Rectangle.Empty ;
		}

		public GuideLineEventArgs ( RectangleF screenBound, Rectangle worldBound )
		{
			this.screenBound = screenBound ;
			this.worldBound = worldBound ;
		}

		public RectangleF ScreenValue 
		{
			get{ return screenBound ;}
			set{ screenBound = value ;}
		}

		public Rectangle WorldValue 
		{
			get{ return worldBound ;}
			set{ worldBound = value ;}
		}
	}
}
