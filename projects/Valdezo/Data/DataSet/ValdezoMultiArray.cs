/*
 * Stores a grid of doubles indexed column first, then row, along with per-column labels and types
 * and per-row labels. Sizes come from the constructor or from assigning a new array through
 * ArrayBucket, which resizes the label and type arrays to match. The minimum and maximum methods
 * scan one column, one row or the whole grid, each seeding from the first cell it reads, so an
 * empty dimension throws. Value accessors read the grid directly with no mapping, and an
 * out-of-range index throws IndexOutOfRangeException.
 */
using System;

namespace Valdezo.Data.DataSet
{
    /// <summary>
    /// Summary description for ValdezoMultiArray.
    /// </summary>
    public class ValdezoMultiArray : IValdezoMultiDataSet
    {
        /// <summary>
        /// First index is the column, second the row; labels and types are sized to match.
        /// </summary>
        private double[,] ar = null;
        /// <summary>
        /// One row label per row and one column label and type per column; every entry is null
        /// until set.
        /// </summary>
        private string[] Rlabel = null;
        private string[] Clabel = null;
        private string[] CType = null;
        private bool userowlabel = false;
        /// <summary>
        /// These counts mirror the grid's lengths, and GetColumnCount and GetRowCount return them
        /// instead of reading the grid.
        /// </summary>
        private int RSize = 0;
        private int CSize = 0;
        /// <summary>
        /// aSize is the column count and bSize the row count: (3,5) gives 3 columns of 5 rows, 3
        /// column labels and 5 row labels.
        /// </summary>
        public ValdezoMultiArray(int aSize ,int bSize)
        {
            ar = new double [aSize,bSize];
            Rlabel = new String[bSize];
            Clabel = new String[aSize];
            CType = new String[aSize];
            RSize = bSize;
            CSize = aSize;
        }

        public bool UseRowLabel
        {
            get{return userowlabel;}
            set{userowlabel = value;}
        }

        /// <summary>
        /// Cell count, not the largest value.
        /// </summary>
        public int DataMax
        {
            get{return (RSize*CSize);}
        }
			
        /// <summary>
        /// Always returns null and ignores assignment, since this source holds only array data.
        /// </summary>
        public System.Data.DataSet DataSetBucket
        {
            get{return null;}
            set{}
        }

        public double[,] ArrayBucket
        {
            get{return ar;}
            set
            {
                ar = value;
                // The sizes, labels and types follow the new array's columns and rows.
                if(value != null)
                {
                    CSize = value.GetLength(0);
                    RSize = value.GetLength(1);
                    // Array.Resize keeps existing labels up to the new length and leaves any added
                    // slots null.
                    Array.Resize(ref Clabel, CSize);
                    Array.Resize(ref CType, CSize);
                    Array.Resize(ref Rlabel, RSize);
                }
            }
        }
			
        public String GetColumnType(int cIndex)
        {
            // No bounds check here, so an index outside the column count throws
            // IndexOutOfRangeException.
            return CType[cIndex];
        }
			
        public void setColumnType(int cIndex,String cType)
        {
            CType[cIndex] = cType;
        }
				
        public double GetDataMinColumn(int cIndex)
        {
            double tmpMin = ar[cIndex,0];
            // Scans every row of one column; a column with one row returns that cell.
            for(int i =1 ;i <=ar.GetUpperBound(1);i++)
                if(ar[cIndex,i] < tmpMin)
                    tmpMin =ar[cIndex,i];
            return tmpMin;	
        }		
		
        public double GetDataMaxColumn(int cIndex)
        {
            double tmpMax = ar[cIndex,0];
            // GetUpperBound(1) is the last row index, so the loop runs to it inclusively; it
            // starts at 1 because row 0 seeded the result.
            for(int i =1 ;i <=ar.GetUpperBound(1);i++)
                if(ar[cIndex,i] > tmpMax)
                    tmpMax =ar[cIndex,i];
            return tmpMax;	
        }
		
        public int GetColumnCount()
        {
            return CSize;
        }
		
        public String GetColumnLabel(int cIndex)
        {
            return Clabel[cIndex];
        }
		
        public void setColumnLabel(int cIndex,String label)
        {
            Clabel[cIndex] = label;
        }
			
        public int GetRowCount()
        {
            return RSize;
        }
		
		
        public String GetRowLabel(int rIndex)
        {
            return Rlabel[rIndex];
        }
		
        public void setRowLabel(int rIndex , String label)
        {
            Rlabel[rIndex] = label;
        }
		
        /// <summary>
        /// Scans every column of one row.
        /// </summary>
        public double GetDataMinRow(int rIndex)
        {
            double tmpMin = ar [0 , rIndex];
            // Same pattern across columns: GetUpperBound(0) is the last column index, and column 0
            // seeds the result.
            for(int i =1 ;i <=ar.GetUpperBound(0);i++)
                if(ar[i,rIndex] < tmpMin)
                    tmpMin =ar[i,rIndex];
            return tmpMin;		
        }
		
        public double GetDataMaxRow(int rIndex)
        {
            double tmpMax = ar [0 , rIndex ];
            for(int i =1 ;i <=ar.GetUpperBound(0);i++)
                if(ar[i,rIndex] > tmpMax)
                    tmpMax =ar[i,rIndex];
            return tmpMax;		
        }

        /// <summary>
        /// Walks every cell, starting from cell (0,0); an empty array throws on that first read.
        /// </summary>
        public double GetDataMin()
        {
            double datamin = ar[0,0];
            double data;
            // foreach visits every element of the rectangular array, including (0,0) again, which
            // cannot change the result.
            foreach (double d in ar)
            {
                data=d;
                if (data<datamin)
                    datamin =data;
            }
            return datamin;
        }

        public double GetDataMax()
        {
            double datamax = ar[0,0];
            double data;
            foreach (double d in ar)
            {
                data=d;
                if (data>datamax)
                    datamax =data;
            }
            return datamax;
        }

        public double GetValue(int cIndex,int rIndex)
        {
            return ar[cIndex,rIndex];
        }
		
        public String GetStringValue(int cIndex,int rIndex)
        {
            // double.ToString uses the current culture, so the decimal separator depends on the
            // thread's culture.
            return ar[cIndex,rIndex].ToString();
        }
		
        public Object GetObjectValue(int cIndex,int rIndex)
        {
            // The double is boxed, so callers must unbox it as double.
            return ar[cIndex,rIndex];
        }
    }
}
