/*
 * Holds one chart hit region as a GraphicsPath, along with the data point it stands for: row and
 * column labels and numbers, a value and an optional label. A caller sets the region through a
 * constructor or SetRegion, then calls HitTest with a point. Each property setter raises OnChanged
 * only when the stored value actually changes. The point can be rendered as text for tooltips, and
 * its data fields can be saved to and loaded from a brace-delimited string.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;

using Valdezo.Elements.ToolTip;

namespace Valdezo.Utils.HitTest
{
	public class HitTestInfo
	{
		/// <summary>
		/// Leaves the path null, so SetRegion must be called before HitTest.
		/// </summary>
		public HitTestInfo()
		{
			this.hit_Changed = null;
		}

		public HitTestInfo( RectangleF rec )
		{
			this.hit_Changed = null;
			SetRegion( rec );
		}

		public HitTestInfo( GraphicsPath gp )
		{
			this.hit_Changed = null;
			SetRegion( gp );
		}


		#region Column Label property
		private string columnLabel;
		public string ColumnLabel
		{
			set
			{
				if ( this.columnLabel != value ) {
					this.columnLabel = value;
					this.Hit_Changed();
				}
			}

			get { return columnLabel;  }
		}
		#endregion

		#region Row Label property
		private string rowLabel;
		public string RowLabel
		{
			set
			{
				if ( this.rowLabel != value ) {
					this.rowLabel = value;
					this.Hit_Changed();
				}
			}

			get { return rowLabel;  }
		}
		#endregion

		#region Column Number property
		private int columnNumber;
		public int ColumnNumber
		{
			set
			{
				if ( !this.columnNumber.Equals( value ) ) {
					this.columnNumber = value;
					this.Hit_Changed();
				}
			}

			get { return columnNumber;  }
		}
		#endregion

		#region Row Number property
		private int rowNumber;
		public int RowNumber
		{
			set
			{
				if ( !this.rowNumber.Equals( value ) ) {
					this.rowNumber = value;
					this.Hit_Changed();
				}
			}

			get { return rowNumber;  }
		}
		#endregion

		#region Value property
		private double datapointValue;
		public double Value
		{
			set
			{
				if ( this.datapointValue != value ) {
					this.datapointValue = value;
					this.Hit_Changed();
				}
			}

			get { return datapointValue;  }
		}
		#endregion

		#region GraphicsPath property

		private GraphicsPath graphicsPath;
		public GraphicsPath Path
		{
			get{return graphicsPath;}
		}
		#endregion

		#region label property
		private string label;
		public string Label
		{
			set
			{
				if ( this.label != value ) {
					this.label = value;
					this.Hit_Changed();
				}
			}

			get { return label;  }
		}
		#endregion

		#region functions

		public void SetRegion( GraphicsPath gp )
		{
			if ( this.graphicsPath == null ) this.graphicsPath = new GraphicsPath();
			this.graphicsPath = gp;
			// Closes the caller's path in place, because the stored reference and gp are the same
			// object.
			gp.CloseFigure();
		}

		/// <summary>
		/// Each SetRegion overload replaces the whole region rather than adding to it.
		/// </summary>
		public void SetRegion( RectangleF rec )
		{
			this.graphicsPath = new GraphicsPath();
			this.graphicsPath.AddRectangle( rec );
		}

		public void SetRegion( PointF[] polygon )
		{
			this.graphicsPath = new GraphicsPath();
			this.graphicsPath.AddPolygon( polygon );
		}

		/// <summary>
		/// Uses the path's fill area, so a point inside the rectangle or polygon counts as a hit.
		/// </summary>
		public bool HitTest( PointF point )
		{
			return ( this.graphicsPath.IsVisible( point ) );
		}

		public override string ToString()
		{
			// A non-empty label takes priority; otherwise the value is shown with two decimals,
			// e.g. 3.14159 gives "3.14".
			if ( this.label != null && this.label.Length > 0 ) return this.label;
			else return this.datapointValue.ToString( "F2" );
		}

		/// <summary>
		/// For example, value 12.5 with both flags set, column label "Q1" and row label "Sales"
		/// gives "12.50, Q1, Sales".
		/// </summary>
		internal string ToString( bool column, bool row )
		{
			if ( this.label != null && this.label.Length > 0 ) return this.label;
			else {
				string result = this.datapointValue.ToString( "F2" );
				if ( column ) result += ", " + this.columnLabel;
				if ( row ) result += ", " + this.rowLabel;
				return result;
			}
		}

		internal string ToString( IToolTipFormat iToolTip )
		{
			return iToolTip.Convert( this.columnLabel, this.rowLabel, this.columnNumber, this.rowNumber, this.datapointValue );
		}

		/// <summary>
		/// Produces {ColumnLabel|ColumnNumber|RowLabel|RowNumber|Label|Value}, e.g.
		/// "{Q1|0|Sales|2||12.5}". Null labels become empty fields, and the path is not saved.
		/// </summary>
		public string SaveToString()
		{
			StringBuilder result = new StringBuilder();
			result.Append( "{" );
			result.Append( this.ColumnLabel );
			result.Append( "|" );
			result.Append( this.ColumnNumber );
			result.Append( "|" );
			result.Append( this.RowLabel );
			result.Append( "|" );
			result.Append( this.RowNumber );
			result.Append( "|" );
			result.Append( this.Label );
			result.Append( "|" );
			result.Append( this.Value );
			result.Append( "}" );
			return result.ToString();
		}

		/// <summary>
		/// Expects the layout that SaveToString writes. Labels therefore must not contain '|', or
		/// the later fields shift out of place. Each setter raises OnChanged on its own, so one
		/// load can fire up to six events.
		/// </summary>
		public void LoadFromString( string data )
		{
			if (!data.StartsWith( "{" ) || !data.EndsWith( "}" )) throw new ArgumentException( "Invalid Type of data" );
			string toSplit = data.Substring( 1, data.Length - 2 );
			string[] splitted = toSplit.Split( '|' );
			this.ColumnLabel = splitted[0];
			this.ColumnNumber = int.Parse( splitted[1] );
			this.RowLabel = splitted[2];
			this.RowNumber = int.Parse( splitted[3] );
			this.Label = splitted[4];
			this.Value = double.Parse( splitted[5] );
		}
		#endregion

		#region Changed Event OnChanged

		private EventHandler hit_Changed;
		public event EventHandler OnChanged
		{
			// Synchronized add and remove lock on the instance, so handlers can be attached from
			// several threads.
			[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.Synchronized )]
			add
			{
				this.hit_Changed += value;
			}

			[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.Synchronized )]
			remove
			{
				this.hit_Changed -= value;
			}
		}

		/// <summary>
		/// Passes EventArgs.Empty, so handlers must read the sender to see the new values.
		/// </summary>
		protected void Hit_Changed()
		{
			if ( this.hit_Changed != null )
				hit_Changed( this, EventArgs.Empty );
		}

		#endregion

	}
}
