using System;

using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Styles;

namespace Valdezo.Charts
{



	/// <summary>
	/// DataPoint.
	/// </summary>
	[Serializable]
	public struct DataPoint
	{
		/// <summary>
		/// Drawing point for the data point.
		/// </summary>
		public Point3DF Point;
		
		/// <summary>
		/// Column position of this data point.
		/// </summary>
		public int ColumnNumber;
		
		/// <summary>
		/// Row position of this data point.
		/// </summary>
		public int RowNumber;
		
		/// <summary>
		/// Column label for this data point.
		/// </summary>
		public string ColumnLabel;
		
		/// <summary>
		/// Row label for this data point.
		/// </summary>
		public string RowLabel;
		
		/// <summary>
		/// Value of this data point.
		/// </summary>
		public float Value;
		
		/// <summary>
		/// Percent Of Data point
		/// </summary>
		public float Percent;
		
		/// <summary>
		/// StartDirecLinePoint	
		/// </summary>
		public Point3DF StartDirecLinePoint;
		
		public string Label;
		/// <summary>
		/// The 2D overloads lift points to Z = 0. The overloads without a percent pass 0, and those
		/// without a label pass string.Empty.
		/// </summary>
		public DataPoint(System.Drawing.PointF point, System.Drawing.PointF startDirectLinePoint,
			string columnLabel,  int columnNumber,
			string rowLabel, int rowNumber, float dataValue) :
			this ( new Point3DF(point.X, point.Y, 0), 
				   new Point3DF(startDirectLinePoint.X, startDirectLinePoint.Y, 0), 
				   columnLabel,  columnNumber, 
				   rowLabel, rowNumber, 
				   dataValue, 0)
		{			
		}
		
		public DataPoint(Point3DF point, Point3DF startDirectLinePoint,
			string columnLabel,  int columnNumber,
			string rowLabel, int rowNumber, float dataValue) :
			this ( point, 
				   startDirectLinePoint, 
				   columnLabel,  columnNumber, 
				   rowLabel, rowNumber, 
				   dataValue, 0)
		{			
		}
		
		public DataPoint(Point3DF point, Point3DF startDirectLinePoint,
			string columnLabel,  int columnNumber,
			string rowLabel, int rowNumber, float dataValue, float percent) :
			this ( point, 
				   startDirectLinePoint, 
				   string.Empty, columnLabel,  columnNumber, 
				   rowLabel, rowNumber, 
				   dataValue, percent)
		{			
		}
		
		public DataPoint(System.Drawing.PointF point, System.Drawing.PointF startDirectLinePoint,
			string columnLabel,  int columnNumber,
			string rowLabel, int rowNumber, float dataValue, float percent) :
			this ( new Point3DF(point.X, point.Y, 0), 
				   new Point3DF(startDirectLinePoint.X, startDirectLinePoint.Y, 0), 
				   string.Empty, columnLabel,  columnNumber, 
				   rowLabel, rowNumber, 
				   dataValue, percent)
		{			
		}

		/// <summary>
		/// DataPoint.
		/// </summary>
		/// <param name="point"></param>
		/// <param name="columnLabel"></param>
		/// <param name="columnNumber"></param>
		/// <param name="rowLabel"></param>
		/// <param name="rowNumber"></param>
		/// <param name="dataValue"></param>
		/// <param name="percent"></param>
		public DataPoint(Point3DF point, Point3DF startDirectLinePoint,
			string label,string columnLabel,  int columnNumber,
			string rowLabel, int rowNumber, float dataValue, float percent)
		{
			// Every field must be assigned here, because a struct constructor may not leave any
			// field unassigned.
			Label = label;
			Point				= point;
			ColumnLabel			= columnLabel;
			RowLabel			= rowLabel;
			ColumnNumber		= columnNumber;
			RowNumber			= rowNumber;
			Value				= dataValue;
			Percent				= percent;
			StartDirecLinePoint = startDirectLinePoint;
		}

		/// <summary>
		/// DataPoint.
		/// </summary>
		/// <param name="point"></param>
		/// <param name="columnLabel"></param>
		/// <param name="columnNumber"></param>
		/// <param name="rowLabel"></param>
		/// <param name="rowNumber"></param>
		/// <param name="dataValue"></param>
		/// <param name="percent"></param>
		public DataPoint(System.Drawing.PointF point, System.Drawing.PointF startDirectLinePoint,
			string label,string columnLabel,  int columnNumber,
			string rowLabel, int rowNumber, float dataValue, float percent) : 
			this(new Point3DF(point.X, point.Y, 0), 
				 new Point3DF(startDirectLinePoint.X, startDirectLinePoint.Y, 0), 
				label,columnLabel, columnNumber, rowLabel, rowNumber, dataValue, percent)
		{			
		}
		
		/// <summary>
        /// Gets an empty data point.
        /// </summary>
        public static DataPoint Empty
        {
            get
            {
                // Labels are string.Empty rather than null, which is what IsEmpty compares
                // against.
                return new DataPoint(Point3DF.Empty, Point3DF.Empty, string.Empty, 0, string.Empty, 0, 0, 0);
            }
        }

		/// <summary>
        /// Gets a value indicating whether this instance is empty.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
					// Label and StartDirecLinePoint are not checked. default(DataPoint) has null
					// labels, so it does not count as empty.
					if(ColumnNumber == 0 && RowNumber == 0 && Value==0 && Percent==0 
						&& ColumnLabel== string.Empty && RowLabel == string.Empty 
						&& Point.IsEmpty)
						return true;
					else
						return false;
            }
        }

		/// <summary>
		/// ToString.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// Only the value, formatted for the current culture.
			return Value.ToString();
		}
		
		/// <summary>
		/// ToString.
		/// </summary>
		/// <param name="format"></param>
		/// <returns></returns>
		public string ToString(DataPointFormat format)
		{
			// Every selected part ends with "\n", including the last one.
			string info = string.Empty;
			// An empty Label falls back to Value in "G" format. A null Label, as in
			// default(DataPoint), throws here.
			if(format.Label)
				if(Label.Equals(string.Empty))
					info +=(Value.ToString("G") + "\n");
				else
					info +=(Label + "\n");
			if(format.Column)
				info += (ColumnLabel + "\n");
			if(format.Row)			
				info += (RowLabel + "\n");
			// Two decimals, so 12.5 becomes "12.50% ".
			if(format.Percent)
				info += (Percent.ToString("F2")  + "% \n");
			if(format.Value)
				info += (Value + "\n");
			return info;
		}
	}
}
