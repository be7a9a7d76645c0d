using System;
using System.Data;

namespace Valdezo.Data.DataSet
{
	/// <summary>
	/// This is the default Chart data type
	/// </summary>
	public class ValdezoSingleDataSet : IValdezoSingleDataSet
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
		public int DataMax{ get { return ds.Tables[0].Rows.Count; } }
		/// <summary>
		/// Gets/Sets the DataSet bucket, you can use only one of the two DataBuckets
		/// </summary>
		public System.Data.DataSet DataSetBucket
		{
			// This must be assigned before any other member is read, because every getter
			// dereferences Tables[0].
			get { return ds; }
			set { ds = value; }
		}
		/// <summary>
		/// Gets/Sets the Array bucket, you can use only one of the two DataBuckets
		/// </summary>
		public double[,] ArrayBucket
		{
			// The getter always returns null and the setter discards its value; this class keeps
			// data only in DataSetBucket.
			get { return null; }
			set { }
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
			cIndex = 1;
			return "Hello";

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
		}
		/// <summary>
		/// Gets the minimum data value from a specific column
		/// </summary>
		/// <param name="cIndex">the column value</param>
		/// <returns>the minimum data value as double type</returns>
		public double GetDataMinColumn(int cIndex)
		{
			// Each cell passes through ToString and then double.Parse with the current culture. A
			// DBNull cell gives an empty string and a FormatException. Row 0 is the seed, so an
			// empty table throws.
			double r = (double.Parse(ds.Tables[0].Rows[0][cIndex].ToString()));
			double v = 0;
			// Row 0 is already counted in the seed, so the scan starts at 1.
			for (int row = 1; row < this.GetRowCount(); row++)
			{
				v = double.Parse(ds.Tables[0].Rows[row][cIndex].ToString());
				if (v < r)
					r = v;
			}
			return r;
		}
		/// <summary>
		/// Gets the maximum data value from a specific column
		/// </summary>
		/// <param name="cIndex">the column value</param>
		/// <returns>the maximum value as double type</returns>
		public double GetDataMaxColumn(int cIndex)
		{
			double r = (double.Parse(ds.Tables[0].Rows[0][cIndex].ToString()));
			double v = 0;
			for (int row = 1; row < this.GetRowCount(); row++)
			{
				v = double.Parse(ds.Tables[0].Rows[row][cIndex].ToString());
				if (v > r)
					r = v;
			}
			return r;
		}
		/// <summary>
		/// Gets the column count
		/// </summary>
		/// <returns>number of columns avialble in data structure</returns>
		public int GetColumnCount()
		{
			return 2;
		}
		/// <summary>
		/// Gets the column label
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <returns>the column label as string type</returns>
		public string GetColumnLabel(int cIndex)
		{
			// This reads the column's name from the table schema.
			return ds.Tables[0].Columns[cIndex].ColumnName;
		}
		/// <summary>
		/// Gets the row label
		/// </summary>
		/// <param name="rIndex">the row index</param>
		/// <returns>the row label as string type</returns>
		public string GetRowLabel(int rIndex)
		{
			// Column 0 of each row is read as that row's label.
			return ds.Tables[0].Rows[rIndex][0].ToString();
		}
		/// <summary>
		/// Gets the row count available
		/// </summary>
		/// <returns>number of rows available in data structure</returns>
		public int GetRowCount()
		{
			return ds.Tables[0].Rows.Count;
		}
		/// <summary>
		/// Gets the minimum data value
		/// </summary>
		/// <returns>the minimum data value as double type</returns>
		public double GetDataMin()
		{
			try
			{
				// The seed is row 0, column 1. The loops then scan columns 1 up to GetColumnCount,
				// which is fixed at 2, so only column 1 of every row is compared against that
				// seed.
				double r = (double.Parse(ds.Tables[0].Rows[0][1].ToString()));
				double v = 0;
				// The column loop is outside the row loop, so the table is walked column by
				// column.
				for (int column = 1; column < this.GetColumnCount(); column++)
					for (int row = 0; row < this.GetRowCount(); row++)
					{
						v = double.Parse(ds.Tables[0].Rows[row][column].ToString());
						if (v < r)
							r = v;
					}
				return r;
			}
            catch (System.NotFiniteNumberException e)
			{
				// The rethrow keeps only the message, so the stack trace and inner exception are
				// lost. NotFiniteNumberException keeps its type; anything else becomes a plain
				// Exception.
				throw new System.NotFiniteNumberException(e.Message.ToString());
			}
			catch (Exception e)
			{
				throw new Exception(e.Message.ToString());
			}
		}
		/// <summary>
		/// Gets the maximum data value
		/// </summary>
		/// <returns>the maximum data value as double</returns>
		public double GetDataMax()
		{
			try
			{
				// The seed and scan order are the same as in GetDataMin, with the comparison
				// reversed.
				double r =  (double.Parse(ds.Tables[0].Rows[0][1].ToString()));
				double v = 0;
				for (int column = 1; column < this.GetColumnCount(); column++)
					for(int row = 0; row < this.GetRowCount(); row++)
					{
						v = double.Parse(ds.Tables[0].Rows[row][column].ToString());
						if ( v > r)
							r = v;
					}
				return r;
			}
            catch (System.NotFiniteNumberException e)
			{
				throw new System.NotFiniteNumberException(e.Message.ToString());
			}
			catch (Exception e)
			{
				throw new Exception(e.Message.ToString());
			}
		}
		/// <summary>
		/// Gets the data value
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="rIndex">the row index</param>
		/// <returns>the data value as double type</returns>
		public double GetValue(int cIndex, int rIndex)
		{
            cIndex = 1;
			try
			{
				double r = (double)  double.Parse(ds.Tables[0].Rows[rIndex][cIndex].ToString());
				return r;
			}
            catch (System.NotFiniteNumberException e)
			{
				// The indices are added to the message to locate the failing cell. A parse failure
				// raises FormatException, which goes to the general handler below instead.
				throw new System.NotFiniteNumberException("Column number " + cIndex + 
					" Row number " + rIndex + "Error " +e.Message.ToString());
			}
			catch (Exception e)
			{
				throw new Exception(e.Message.ToString());
			}
		}
		/// <summary>
		/// Gets the data value
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="rIndex">the row index</param>
		/// <returns>the data value as string type</returns>
		public string GetStringValue(int cIndex, int rIndex)
		{
			return ds.Tables[0].Rows[rIndex][cIndex].ToString();
		}
		/// <summary>
		/// Gets the data value
		/// </summary>
		/// <param name="cIndex">the column index</param>
		/// <param name="rIndex">the row index</param>
		/// <returns>the value as object type</returns>
		public object GetObjectValue(int cIndex, int rIndex)
		{
			return ds.Tables[0].Rows[rIndex][cIndex];
		}

		/// <summary>
		/// This is null until DataSetBucket is set.
		/// </summary>
		private System.Data.DataSet ds = null;
		private bool userowlabel = true;

		public ValdezoSingleDataSet()
		{
		}
	}
}
