using System;
using System.Data;

namespace Valdezo.Data.DataSet
{
	/// <summary>
	/// This is the default Chart data type
	/// </summary>
	public class ValdezoSingleArray : IValdezoSingleDataSet
	{
		/// <summary>
		/// Gets/Sets wether to use the first column as row label
		/// </summary>
		public bool UseRowLabel
		{
			get { return userowlabel; }
			set { userowlabel = value; }
		}
		/// <summary>
		/// Gets the max index available in data structure
		/// </summary>
		public int DataMax
		{
			// This is the upper bound of the first dimension, the column index, not a row count.
			// For the array built by the constructor it is 0.
			get { return ar.GetUpperBound(0); }
		}
		/// <summary>
		/// Gets/Sets the DataSet bucket, you can use only one of the two DataBuckets
		/// </summary>
		public System.Data.DataSet DataSetBucket
		{
			// The getter always returns null and the setter discards its value; this class keeps
			// data only in ArrayBucket.
			get { return null; }
			set { }
		}
		/// <summary>
		/// Gets/Sets the Array bucket, you can use only one of the two DataBuckets
		/// </summary>
		public double[,] ArrayBucket
		{
			get { return ar; }
			// Setting a new array resizes Rlabel and RSize to its row count, so GetRowCount
			// reports the new count.
			set
			{
				ar = value;
				if (value != null)
				{
					RSize = value.GetLength(1);
					Array.Resize(ref Rlabel, RSize);
				}
			}
		}
		/// <summary>
		/// Gets a column Style
		/// </summary>
		/// <param name="cIndex"></param>
		/// <returns>
		// Numeric
		///  e     = Exponential 1.05E+003. 
		///  f     = Fixed       1250. 
		///  n     = Number      1,250. 
		///  d     = Decimal     1250. 
		///  p     = Percent     125,000.00% 
		///  c     = Currency    $1,250.00 
		//  
		// DateTime
		//  d     = d  "2/3/2006" 
		//  D     = D  "Friday, February 03, 2006" 
		//  t     = t  "11:10 PM" 
		//  T     = T  "11:10:30 PM" 
		//  m     = m  "Month day pattern" 
		//  y     = y  "Month year pattern" 
		// 
		//  f     = "D" + "t"    "Friday, February 03, 2006 11:10 PM" 
		//  F     = "D" + "T"    "Friday, February 03, 2006 11:10:30 PM" 
		//  g     = "D" + "t"    "2/3/2006 11:10 PM" 
		//  G     = "D" + "T"    "2/3/2006 11:10:30 PM" 
		//  o     = "u"          "2006-02-03 23:10:30Z" 
		//  s     = s            "2006-02-03T23:10:30" 
		//  u     =              "2006-02-03 23:10:30Z" 
		//  U     = F            "Saturday, February 04, 2006 5:10:30 AM" 
		///  r & R = r            "Fri, 03 Feb 2006 23:10:30 GMT" 
		///  </returns>
		public string GetColumnType(int cIndex)
		{
			return CType[cIndex];
		}
		/// <summary>
		/// Sets a column style
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="cType">
		// Numeric
		///  e     = Exponential 1.05E+003. 
		///  f     = Fixed       1250. 
		///  n     = Number      1,250. 
		///  d     = Decimal     1250. 
		///  p     = Percent     125,000.00% 
		///  c     = Currency    $1,250.00 
		//  
		// DateTime 
		//  d     = d  "2/3/2006" 
		//  D     = D  "Friday, February 03, 2006" 
		//  t     = t  "11:10 PM" 
		//  T     = T  "11:10:30 PM" 
		//  m     = m  "Month day pattern" 
		//  y     = y  "Month year pattern" 
		// 
		//  f     = "D" + "t"    "Friday, February 03, 2006 11:10 PM" 
		//  F     = "D" + "T"    "Friday, February 03, 2006 11:10:30 PM" 
		//  g     = "D" + "t"    "2/3/2006 11:10 PM" 
		//  G     = "D" + "T"    "2/3/2006 11:10:30 PM" 
		//  o     = "u"          "2006-02-03 23:10:30Z" 
		//  s     = s            "2006-02-03T23:10:30" 
		//  u     =              "2006-02-03 23:10:30Z" 
		//  U     = F            "Saturday, February 04, 2006 5:10:30 AM" 
		///  r & R = r            "Fri, 03 Feb 2006 23:10:30 GMT" 
		///  </param>
		public void setColumnType(int cIndex, string cType)
		{
			CType[cIndex] = cType;
		}
		/// <summary>
		/// Gets the minimum data value from a specific column
		/// </summary>
		/// <param name="cIndex">the column value</param>
		/// <returns>the minimum data value as double type</returns>
		public double GetDataMinColumn(int cIndex)
		{
			// The seed is row 0, so an array with no rows throws. cIndex selects the first
			// dimension, which only has index 0 here.
			double r = ar[cIndex, 0];
			// The bound is inclusive because GetUpperBound returns the last valid index. With 5
			// rows the loop visits rows 1 to 4.
			for (int row = 1; row <= ar.GetUpperBound(1); row++)
				if (ar[cIndex, row] < r)
					r = ar[cIndex, row];
			return r;
		}
		/// <summary>
		/// Gets the maximum data value from a specific column
		/// </summary>
		/// <param name="cIndex">the column value</param>
		/// <returns>the maximum value as double type</returns>
		public double GetDataMaxColumn(int cIndex)
		{
			double r = ar[cIndex, 0];
			for (int row = 1; row <= ar.GetUpperBound(1); row++)
				if (ar[cIndex, row] > r)
					r = ar[cIndex, row];
			return r;
		}
		/// <summary>
		/// Gets the column count
		/// </summary>
		/// <returns>number of columns avialble in data structure</returns>
		public int GetColumnCount()
		{
			return 1;
		}
		/// <summary>
		/// Gets the column label
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <returns>the column label as string type</returns>
		public string GetColumnLabel(int cIndex)
		{
			return Clabel[cIndex];
		}
		/// <summary>
		/// Sets a column label
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="label">the column label</param>
		public void setColumnLabel(int cIndex, string label)
		{
			// A null, empty or whitespace label is stored as an empty string. A slot never set
			// stays null.
			if (label == null || label.Trim().Length == 0)
				this.Clabel[cIndex] = string.Empty;
			else
				this.Clabel[cIndex] = label;
		}
		/// <summary>
		/// Gets the row count available
		/// </summary>
		/// <returns>number of rows available in data structure</returns>
		public int GetRowCount()
		{
			return this.RSize;
		}
		/// <summary>
		/// Gets the row label
		/// </summary>
		/// <param name="rIndex">the row index</param>
		/// <returns>the row label as string type</returns>
		public string GetRowLabel(int rIndex)
		{
			// This returns null for any row whose label was never set through setRowLabel.
			return this.Rlabel[rIndex];
		}
		/// <summary>
		/// Sets the row label
		/// </summary>
		/// <param name="rIndex">the row index></param>
		/// <param name="label">the row label</param>
		public void setRowLabel(int rIndex, string label)
		{
			// Same rule as column labels: blank input becomes an empty string, never null.
			if (label == null || label.Trim().Length == 0)
				this.Rlabel[rIndex] = string.Empty;
			else
				this.Rlabel[rIndex] = label;
		}
		/// <summary>
		/// Gets the minimum data value
		/// </summary>
		/// <returns>the minimum data value as double type</returns>
		public double GetDataMin()
		{
			// The seed is [0,0], so an empty array throws. Comparisons with NaN are always false,
			// so a NaN is returned only when it sits at [0,0].
			double r = ar[0, 0];
			double v;
			// foreach walks every element of the two-dimensional array, whatever its shape.
			foreach (double m in ar)
			{
				v = (double)m;
				if (v < r)
					r = v;
			}
			return r;
		}
		/// <summary>
		/// Gets the maximum data value
		/// </summary>
		/// <returns>the maximum data value as double</returns>
		public double GetDataMax()
		{
			// Same seed and NaN rule as GetDataMin, with the comparison reversed.
			double r = ar[0, 0];
			double v;
			foreach (double m in ar )
			{
				v = (double)m;
				if (v > r)
					r = v;
			}
			return r;
		}
		/// <summary>
		/// Gets the data value
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="rIndex">the row index</param>
		/// <returns>the data value as double type</returns>
		public double GetValue(int cIndex, int rIndex)
		{
			cIndex = 0;
			return ar[cIndex,rIndex];
		}
		/// <summary>
		/// Gets the data value
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="rIndex">the row index</param>
		/// <returns>the data value as string type</returns>
		public string GetStringValue(int cIndex, int rIndex)
		{
			cIndex = 0;
			return ar[cIndex, rIndex].ToString();
		}
		/// <summary>
		/// Gets the data value
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="rIndex">the row index</param>
		/// <returns>the value as object type</returns>
		public object GetObjectValue(int cIndex, int rIndex)
		{
			cIndex = 0;
			return ar[cIndex,rIndex];
		}

		private double[,] ar = null;
		private string[] Rlabel = null;
		/// <summary>
		/// There are two label slots and two type slots whatever aSize is, so a column index above
		/// 1 throws IndexOutOfRangeException.
		/// </summary>
		private string[] Clabel = new string[2];
		private string[] CType = new string[2];
		private bool userowlabel = true;
		private int RSize = 0;
		/// <summary>
		/// Create an instance of ValdezoSingleArray
		/// </summary>
		public ValdezoSingleArray(int aSize)
		{
			// The array holds exactly one column. The first dimension is fixed at 1 and the second
			// is aSize rows. For aSize 5 this gives ar[0..0, 0..4], DataMax 0, GetRowCount 5, and
			// five row label slots.
			ar = new double[1,aSize];
			Rlabel = new string[aSize];
			RSize = aSize;
		}
	}
}
