/*
 * Adapts the first table of a System.Data.DataSet to the column-and-row interface, with DataTable
 * columns as columns and DataRows as rows. Cells are read as text and converted with double.Parse,
 * so numeric results depend on the cells holding parseable text in the current culture. Column 0
 * is treated as the label column by GetRowLabel, the row scans and the whole-table minimum and
 * maximum, while GetValue and the column scans accept it like any other column. DataSetBucket must
 * be assigned before any data call, because nothing else sets the table.
 */
using System;

namespace Valdezo.Data.DataSet
{
    /// <summary>
    /// Summary description for ValdezoMultiDataSet.
    /// </summary>
    public class ValdezoMultiDataSet : IValdezoMultiDataSet
    {
        /// <summary>
        /// Only the first table is read; a null or table-less set throws on every access.
        /// </summary>
        private System.Data.DataSet ds=null;
        /// <summary>
        /// Defaults to true here, unlike the array source, which defaults to false.
        /// </summary>
        private bool userowlabel = true;

        /// <summary>
        /// The DataSet stays null until DataSetBucket is assigned.
        /// </summary>
        public ValdezoMultiDataSet()
        {
        }

        public bool UseRowLabel
        {
            get{return userowlabel;}
            set{userowlabel = value;}
        }

        public int DataMax
        {
            get
            {
                // Counts every cell, including the label column; it is not the largest value.
                int nRow = ds.Tables[0].Rows.Count;
                int nColumn = ds.Tables[0].Columns.Count;
                return(nRow*nColumn);
            }
        }
			
        public System.Data.DataSet DataSetBucket
        {
            get{return ds;}
            // Stores the reference itself, so later changes to the DataSet's first table show
            // through every accessor.
            set{ds =value;}
        }

        public double[,] ArrayBucket
        {
            // Always returns null and ignores assignment, since this source reads only the
            // DataSet.
            get{return null;}
            set{}
        }
			
        /// <summary>
        /// Ignores its argument and always returns the same fixed text.
        /// </summary>
        public String GetColumnType(int cIndex)
        {
            cIndex =1;
            return "Hello"; 
        }
			
        public void setColumnType(int cIndex,String cType)
        {

        }
			
				
        /// <summary>
        /// Values are parsed from their text form, so a non-numeric or null cell makes double.Parse
        /// throw.
        /// </summary>
        public double GetDataMinColumn(int cIndex)
        {
            // Row 0 seeds the result, so an empty table throws at this read before the loop runs.
            double tmpMin = double.Parse(ds.Tables[0].Rows[0][cIndex].ToString());
            double tmpData	=0;
            // GetRowCount rereads Rows.Count on each pass, so rows added to the table mid-scan are
            // included.
            for(int i =1 ;i <GetRowCount();i++)
            {
                tmpData = double.Parse(ds.Tables[0].Rows[i][cIndex].ToString());
                if(tmpData < tmpMin)
                    tmpMin =tmpData;
            }
            return tmpMin;	
        }		
		
        public double GetDataMaxColumn(int cIndex)
        {
            double tmpMax = double.Parse(ds.Tables[0].Rows[0][cIndex].ToString());
            double tmpData =0;
            for(int i =1 ;i <GetRowCount();i++)
            {
                tmpData = double.Parse(ds.Tables[0].Rows[i][cIndex].ToString());
                if(tmpData > tmpMax)
                    tmpMax =tmpData;
            }
            return tmpMax;	
        }
		
        public int GetColumnCount()
        { 
            return ds.Tables[0].Columns.Count; 
        }
		
        public String GetColumnLabel(int cIndex)
        {
            // The label comes from the column's schema name, not from any cell.
            return ds.Tables[0].Columns[cIndex].ColumnName;
        }		

        public String GetRowLabel(int rIndex)
        {
            // The row label is the text in the row's first column.
            return ds.Tables[0].Rows[rIndex][0].ToString();
        }
		
        public int GetRowCount()
        {	
            return ds.Tables[0].Rows.Count;
        }
		
        public double GetDataMinRow(int rIndex)
        {
            // The seed is column 1 and the loop also starts at 1, so the label column never takes
            // part. For a row [label, 4, 2] the result is 2. A one-column table throws at this
            // read.
            double tmpMin = double.Parse(ds.Tables[0].Rows[rIndex][1].ToString());
            double tmpData = 0;
            for(int i =1 ;i <GetColumnCount();i++)
            {
                tmpData = double.Parse(ds.Tables[0].Rows[rIndex][i].ToString());
                if(tmpData < tmpMin)
                    tmpMin =tmpData;
            }
            return tmpMin;		
        }
		
        public double GetDataMaxRow(int rIndex)
        {
            double tmpMax = double.Parse(ds.Tables[0].Rows[rIndex][1].ToString());
            double tmpData=0;
            for(int i =1 ;i <GetColumnCount();i++)
            {
                tmpData = double.Parse(ds.Tables[0].Rows[rIndex][i].ToString());
                if(tmpData > tmpMax)
                    tmpMax =tmpData;
            }
            return tmpMax;
        }
				
        /// <summary>
        /// Column 0 is left out of the loop, treated as the label column; an unreadable cell counts
        /// as double.MaxValue so it never becomes the minimum. The search starts from
        /// double.MaxValue.
        /// </summary>
        public double GetDataMin()
        {
            try
            {
                // With no data columns, or none of the cells parsing, the result stays
                // double.MaxValue.
                double dataminimum = double.MaxValue;
				
                double tmpValue = 0;
                for(int columnNumber=1;columnNumber<GetColumnCount();columnNumber++)    
                {
                    for(int rowNumber=0;rowNumber<GetRowCount();rowNumber++)
                    {
                        try
                        {				
                            tmpValue = double.Parse(ds.Tables[0].Rows[rowNumber][columnNumber].ToString());
                        }
                        catch
                        {
                            tmpValue = double.MaxValue;
                        }
                        if (tmpValue < dataminimum)
                            dataminimum = tmpValue;
                    }	
                }
                return dataminimum;
            }
            catch(System.NotFiniteNumberException Fex)
            {
                // The outer handlers rethrow only the message, so other failure types, such as a
                // missing table, surface as a plain Exception.
                throw new System.NotFiniteNumberException(Fex.Message.ToString());
            }
            catch(Exception ex)
                
            {
                throw new Exception(ex.Message.ToString());
            };

        }
		
        /// <summary>
        /// Mirror of GetDataMin: unreadable cells become double.MinValue so they never win, and
        /// column 0 is left out.
        /// </summary>
        public double GetDataMax()
        {
            try
            {
				// Despite its name, this variable holds the running maximum; it starts at
				// double.MinValue, the most negative double, which is also the result when no cell
				// parses.
				double dataminimum = double.MinValue;

                double data = 0;
				
                for(int i=1;i<GetColumnCount();i++)
                {
                    for(int j=0;j<GetRowCount();j++)
                    {
                        try
                        { 
                            data = double.Parse(ds.Tables[0].Rows[j][i].ToString());
                        }
                        catch
                        {
                            data = double.MinValue;
                        }	
                        if(data>dataminimum)
                            dataminimum = data;
                    }			
                }		
				
				
                return dataminimum;
            }
            catch(System.NotFiniteNumberException Fex)
            {
                throw new System.NotFiniteNumberException(Fex.Message.ToString());
            }
            catch(Exception ex)				
            {	
                throw new Exception(ex.Message.ToString());		
            };
        }

        public double GetValue(int cIndex,int rIndex)
        {
            double tmpData;
            try
            {
                // Rows are indexed first in a DataTable, so the arguments are swapped to keep the
                // column-then-row order of the interface.
                tmpData = double.Parse(ds.Tables[0].Rows[rIndex][cIndex].ToString());
            }
            catch(System.NotFiniteNumberException Fex)
            {
                throw new System.NotFiniteNumberException("Column number " + cIndex + " Row number " + rIndex + "Error " + Fex.Message.ToString());
            }
            catch(Exception ex)
            {
                // A bad index or an unparseable cell is rethrown as a plain Exception that carries
                // only the original message.
                throw new Exception(ex.Message.ToString());		
				

            }
            return tmpData;		
        }
		
        public String GetStringValue(int cIndex,int rIndex)
        {	
            // A DBNull cell yields an empty string here rather than throwing.
            return ds.Tables[0].Rows[rIndex][cIndex].ToString();

        }	

        public Object GetObjectValue(int cIndex,int rIndex)
        {
            // Returns the raw cell object, which may be DBNull.Value or a non-numeric type.
            return ds.Tables[0].Rows[rIndex][cIndex]; 
        }
    }
}
