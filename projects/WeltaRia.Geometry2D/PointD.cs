namespace WeltaRia.Geometry2D {
	/// <summary>
	/// A point used for resizing and locating shapes. Similar to a
	/// System.Drawing.PointF.
	/// </summary>
	public class PointD {
		// Private Data Members
		private double m_x, m_y;

		// Public Properties
		/// <summary>
		/// The horizontal position of the point.
		/// </summary>
		public double X {
			// Mutable coordinates; a PointD shared between callers sees every change made by any
			// of them.
			get { return m_x; }
			set { m_x = value;}
		}

		/// <summary>
		/// The vertical position of the point.
		/// </summary>
		public double Y {
			get { return m_y; }
			set { m_y = value; }
		}

		// Constructors

		/// <summary>
		/// Instantiates a 0, 0 point.
		/// </summary>
		public PointD() {
			X = 0;
			Y = 0;
		}

		/// <summary>
		/// Instantiates a point with the given x and y positions.
		/// </summary>
		/// <param name="x">The horizontal position of the point.</param>
		/// <param name="y">The vertical position of the point.</param>
		public PointD(double x, double y) {
			X = x;
			Y = y;
		}

		public override string ToString() {
			// The format follows the current culture, so the decimal separator can differ from one
			// machine to another.
			return "{" + X + ", " + Y + "}";
		}

	}
}
