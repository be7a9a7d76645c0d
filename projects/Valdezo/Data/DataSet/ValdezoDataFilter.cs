/*
 * Presents a filtered and optionally transposed view of another IValdezoData source, driven by a
 * ValdezoDataLayout. The constructor calls CreateDataLayout, which first counts the visible
 * columns and rows once label lines are removed or only selected ranges are kept. It swaps those
 * counts when series run in rows and stores maps from view positions to source positions in the
 * layout. GetValue, GetObjectValue and GetStringValue translate each request through those maps,
 * while the label getters compute their own offsets. Nothing in this class rebuilds the maps after
 * construction, so later changes to the layout's options are not reflected by an existing filter.
 */
using System;

namespace Valdezo.Data.DataSet
{
    /// <summary>
    /// Summary description for ValdezoDataFilter.
    /// </summary>
    public class ValdezoDataFilter : IValdezoData
    {
        /// <summary>
        /// Holds the view options and, after construction, the index maps and visible counts;
        /// CreateDataLayout writes into this same instance.
        /// </summary>
        private ValdezoDataLayout dataLayout = null;
        /// <summary>
        /// The wrapped source; every value and label is read from it.
        /// </summary>
        private IValdezoData dataSet = null;
        /// <summary>
        /// Cached maximum of the wrapped source for the minimum-percentage rule; 0 means not read
        /// yet, so a source whose maximum really is 0 is queried again on each call.
        /// </summary>
        private double dataMax;

        /// <summary>
        /// Leaves both the source and the layout null, so any member that reads them throws until
        /// they are set.
        /// </summary>
        protected ValdezoDataFilter()
        {
        }

        /// <summary>
        /// All index work happens here at once, so the layout must be fully configured before this
        /// call.
        /// </summary>
        public ValdezoDataFilter(IValdezoData dataset, ValdezoDataLayout layout)
        {
            dataSet = dataset;
            dataLayout = layout;
            CreateDataLayout();
        }
			
        #region Method

        /// <summary>
        /// Builds the view-to-source maps. Example with 4 source columns, 10 rows,
        /// LabelColumnNumber 2 and series in columns: tmpnColumn becomes 3,
        /// SelectedColumnLabelIndex is 1 and RealColumnIndex is [0,2,3], so view column 1 reads
        /// source column 2 and the label column is skipped.
        /// </summary>
        private void CreateDataLayout()
        {	
            #region Init
            
            int tmpnColumn = dataSet.GetColumnCount();
            int tmpnRow = dataSet.GetRowCount();
            // Records the raw source size before any reduction; the layout's label and range
            // setters validate against it from then on.
            dataLayout.setRealDataRange(tmpnColumn,tmpnRow);
            // A selected data range replaces the raw count with the number of chosen indices.
            if(dataLayout.SelectedColumnData)
                tmpnColumn = dataLayout.ColumnsDataRangeIndex.Length;
            if(dataLayout.SelectedRowData)
                tmpnRow = dataLayout.RowsDataRangeIndex.Length;
			
            //display
            if((dataLayout.FirstColumnasLabel)||(dataLayout.SelectedColumnLabel))
                if(!dataLayout.SelectedColumnData)
                    tmpnColumn--;
            // A label column or row takes one slot away from the data, except when an explicit
            // data range already decides which lines are data.
            if((dataLayout.FirstRowasLabel)||(dataLayout.SelectedRowLabel))
                if(!dataLayout.SelectedRowData)
                    tmpnRow--;

            int s;        
            // When series run in rows the view is the transpose, so the visible column and row
            // counts trade places, and the label settings below are applied to the swapped axis.
            if(dataLayout.DataSeriesInRows)
            {
                s = tmpnColumn;
                tmpnColumn = tmpnRow;
                tmpnRow = s;
            }
			
            // Allocates zeroed maps of the final sizes and resets the layout's write cursors,
            // which the set calls below depend on.
            dataLayout.createLayout(tmpnColumn,tmpnRow);
            int RowIncrement = 0;
            int ColumnIncrement = 0;
            int SelectedColumnLabelIndex = -1;
            int SelectedRowLabelIndex = -1;

            int[] RealRowIndex = new int[tmpnRow];
            int[] RealColumnIndex = new int[tmpnColumn];

            // The increments shift each view index one past a leading label line; after
            // transposition a first-column label offsets rows and a first-row label offsets
            // columns.
            if(dataLayout.FirstColumnasLabel && dataLayout.DataSeriesInColumns)
                ColumnIncrement = 1;
            if(dataLayout.FirstColumnasLabel && dataLayout.DataSeriesInRows)
                RowIncrement =1;
            if(dataLayout.FirstRowasLabel && dataLayout.DataSeriesInRows==false)
                RowIncrement =1;
            if(dataLayout.FirstRowasLabel && dataLayout.DataSeriesInRows) 
                ColumnIncrement = 1;
            // Label numbers in the layout are 1-based and only set the flag when 1 or more, so
            // subtracting 1 gives the 0-based position to skip; with no selected label the index
            // stays -1.
            if(dataLayout.SelectedColumnLabel)
                if(dataLayout.DataSeriesInRows==false)
                    SelectedColumnLabelIndex=dataLayout.LabelColumnNumber-1;
                else
                    SelectedRowLabelIndex=dataLayout.LabelColumnNumber-1;
            if(dataLayout.SelectedRowLabel)
                if(dataLayout.DataSeriesInRows==false)
                    SelectedRowLabelIndex=dataLayout.LabelRowNumber-1;
                else
                    SelectedColumnLabelIndex=dataLayout.LabelRowNumber-1;
			
            #endregion	
			
            #region CalIndex
			
            // From the label position onward each view index maps one further along to step over
            // the label; before it, only the leading-label increment applies.
            for(int c=0;c<tmpnColumn;c++)
                if((c>=SelectedColumnLabelIndex)&&(SelectedColumnLabelIndex!=-1))
                    RealColumnIndex[c]=c+1;
                else
                    RealColumnIndex[c]=c+ColumnIncrement;
            for(int r=0;r<tmpnRow;r++)
                if((r>=SelectedRowLabelIndex)&&(SelectedRowLabelIndex!=-1))
                    RealRowIndex[r]=r+1;
                else
                    RealRowIndex[r]=r+RowIncrement;
			
            #region set Index to Layout
						
            // Selected range indices go into the maps exactly as parsed, without the offsets
            // computed above; with series in rows the row range feeds the column map and the
            // column range feeds the row map. Each set call appends at the layout's cursor, so its
            // array must fit the size allocated by createLayout.
            if(dataLayout.DataSeriesInColumns)
            {
                if(dataLayout.SelectedColumnData)
                    dataLayout.setColumnIndex(dataLayout.ColumnsDataRangeIndex);
                else
                    dataLayout.setColumnIndex(RealColumnIndex); 
				
                if(dataLayout.SelectedRowData)
                    dataLayout.setRowIndex(dataLayout.RowsDataRangeIndex);
                else
                    dataLayout.setRowIndex(RealRowIndex);
            }
            else
            {
                if(dataLayout.SelectedRowData)
                    dataLayout.setColumnIndex(dataLayout.RowsDataRangeIndex);
                else
                    dataLayout.setColumnIndex(RealColumnIndex);
                if(dataLayout.SelectedColumnData)
                    dataLayout.setRowIndex(dataLayout.ColumnsDataRangeIndex);
                else
                    dataLayout.setRowIndex(RealRowIndex);
            }
            #endregion			
            #endregion	
        }
		

        #endregion //Method End
		
        #region Interface.GetData
		
        public void CheckDataType()
        {
			
		
        }
        /// <summary>
        /// Without a selected column range the index is first shifted past a leading label column,
        /// or past a selected label column when series run in columns; with a range, the layout map
        /// gives the source line instead, through the row map when series run in rows. The text
        /// comes from the label row (row 0 or LabelRowNumber-1) when one is set, otherwise from the
        /// source's own column labels. For example, with both FirstColumnasLabel and
        /// FirstRowasLabel, view column 0 reads source cell (1, 0).
        /// </summary>
        public String GetColumnLabel(int cIndex)
        {
            if(dataLayout.FirstColumnasLabel && !dataLayout.SelectedColumnData)
                cIndex++;
            else if(dataLayout.SelectedColumnLabel && dataLayout.DataSeriesInColumns && !dataLayout.SelectedColumnData && cIndex>=dataLayout.LabelColumnNumber-1)
                cIndex++;
			
            if(dataLayout.FirstRowasLabel)
                if(!dataLayout.SelectedColumnData)
                    return dataSet.GetStringValue(cIndex,0);
                else
                    if(dataLayout.DataSeriesInColumns)
                        return dataSet.GetStringValue(dataLayout.GetColumnIndex(cIndex),0);
                    else
                        return dataSet.GetStringValue(dataLayout.getRowIndex(cIndex),0);
            else
                if(dataLayout.SelectedRowLabel)
                    if(!dataLayout.SelectedColumnData)
                        return dataSet.GetStringValue(cIndex,dataLayout.LabelRowNumber-1);
                    else
                        if(dataLayout.DataSeriesInColumns)
                            return dataSet.GetStringValue(dataLayout.GetColumnIndex(cIndex),dataLayout.LabelRowNumber-1);
                        else
                            return dataSet.GetStringValue(dataLayout.getRowIndex(cIndex),dataLayout.LabelRowNumber-1);
                else
                    if(dataLayout.SelectedColumnData)
                        if(dataLayout.DataSeriesInColumns)
                            return dataSet.GetColumnLabel(dataLayout.GetColumnIndex(cIndex));
                        else
                            return dataSet.GetColumnLabel(dataLayout.getRowIndex(cIndex));
                    else
                        return dataSet.GetColumnLabel(cIndex);
        }

        /// <summary>
        /// Mirror of GetColumnLabel for rows: the index skips a leading or selected label row when
        /// no row range is selected, and the text comes from the label column (column 0 or
        /// LabelColumnNumber-1) or else from the source's row labels.
        /// </summary>
        public String GetRowLabel(int rIndex)
        {
            if(dataLayout.FirstRowasLabel && !dataLayout.SelectedRowData)
                rIndex++;
            else if(dataLayout.SelectedRowLabel && dataLayout.DataSeriesInColumns && !dataLayout.SelectedRowData && rIndex>=dataLayout.LabelRowNumber-1)
                rIndex++;
			
            if(dataLayout.FirstColumnasLabel)
                if(!dataLayout.SelectedRowData)
                    return dataSet.GetStringValue(0,rIndex);
                else
                    if(dataLayout.DataSeriesInColumns)
                        return dataSet.GetStringValue(0,dataLayout.getRowIndex(rIndex));
                    else
                        return dataSet.GetStringValue(0,dataLayout.GetColumnIndex(rIndex));
            else
                if(dataLayout.SelectedColumnLabel)
                    if(!dataLayout.SelectedRowData)
                        return dataSet.GetStringValue(dataLayout.LabelColumnNumber-1,rIndex);
                    else
                        if(dataLayout.DataSeriesInColumns)
                            return dataSet.GetStringValue(dataLayout.LabelColumnNumber-1,dataLayout.getRowIndex(rIndex));
                        else
                            return dataSet.GetStringValue(dataLayout.LabelColumnNumber-1,dataLayout.GetColumnIndex(rIndex));
                else
                    if(dataLayout.SelectedRowData)
                        if(dataLayout.DataSeriesInColumns)
                            return dataSet.GetRowLabel(dataLayout.getRowIndex(rIndex));
                        else
                            return dataSet.GetRowLabel(dataLayout.GetColumnIndex(rIndex));
                    else
                        return dataSet.GetRowLabel(rIndex);
        }

        /**
         * GetValue
         **/
        public double GetValue(int cIndex,int rIndex)
        {
            // Any failure, such as a view index outside the layout maps, ends in the catch and
            // returns -1, which callers cannot tell apart from a stored -1.
            try
            {
                double result ;
                // With series in rows the row map supplies the source's first argument and the
                // column map its second, so view columns correspond to source rows.
                if(dataLayout.DataSeriesInColumns) 
                    result =	dataSet.GetValue(dataLayout.GetColumnIndex(cIndex),
                                                 dataLayout.getRowIndex(rIndex));
                else
                    result =	dataSet.GetValue(dataLayout.getRowIndex(rIndex),
                                                 dataLayout.GetColumnIndex(cIndex));
				
                // Values below MinimumPercentage of the source maximum are replaced by
                // ScalePercentage of it. Example: maximum 200, MinimumPercentage 5 and
                // ScalePercentage 2 give a threshold of 10, so 3 is returned as 4 while 12 is
                // returned unchanged; a MinimumPercentage of 0 turns the rule off.
                if((dataLayout != null)&&(dataLayout.MinimumPercentage!=0)) 
                {
                    // While dataMax is nonzero the stored value is reused, so later changes to the
                    // source maximum are not seen by this filter.
                    if(dataMax==0)
                        dataMax = dataSet.GetDataMax();
                    if((dataLayout.MinimumPercentage  !=0)&&(result<dataMax*(dataLayout.MinimumPercentage/100)))
                        result = dataMax*(dataLayout.ScalePercentage/100f);
					
                }
			
                return result;
            }
            catch(Exception ex)
            {
                string message = ex.Message;
                return -1;
            }        
        }

        public Object GetObjectValue(int cIndex,int rIndex)
        {
            try
            {
                // Same index translation as GetValue without the percentage rule; the -1 returned
                // here is a boxed int, not a double.
                if(dataLayout.DataSeriesInColumns)
                    return dataSet.GetObjectValue(dataLayout.GetColumnIndex(cIndex),
                                                  dataLayout.getRowIndex(rIndex)); 
                
                else
                    if(dataLayout.DataSeriesInRows)
                        return dataSet.GetObjectValue(dataLayout.getRowIndex(rIndex),
                                                      dataLayout.GetColumnIndex(cIndex));
                    else
                        return -1;                       
            }
            catch 
            { 
                return -1; 
            }
        }
		
        public String GetStringValue(int cIndex,int rIndex)
        {
            try
            {
                // Same translation as GetObjectValue; failures give the string "-1".
                if(dataLayout.DataSeriesInColumns)  
                    return  dataSet.GetStringValue(dataLayout.GetColumnIndex(cIndex),
                                                   dataLayout.getRowIndex(rIndex));
                else
                    if (dataLayout.DataSeriesInRows)
                        return  dataSet.GetStringValue(dataLayout.getRowIndex(rIndex),
                                                       dataLayout.GetColumnIndex(cIndex));
                    else
                        return "-1";
            }
            catch{ return "-1"; }
        }
		
        public int GetColumnCount()
        {
            // These are the visible counts from CreateDataLayout, after label removal, range
            // selection and transposition.
            return dataLayout.ColumnCount;
        }

        public int GetRowCount()
        {
            return dataLayout.RowCount;
        }


        /// <summary>
        /// Scans every visible cell through GetValue, so the percentage substitution applies and a
        /// failing cell counts as -1; with an empty layout GetValue(0,0) already fails and the
        /// result is -1.
        /// </summary>
        public double GetDataMin()
        {
            double tmpValue = 0;
            double dataminimum= 0;
            dataminimum = GetValue(0,0);
            for(int cNum=0;cNum<dataLayout.ColumnCount;cNum++)    
            {
                for(int rNum=0;rNum<dataLayout.RowCount;rNum++)
                {            
                    tmpValue = GetValue(cNum,rNum);
		
                    if (tmpValue < dataminimum)
                        dataminimum = tmpValue;
                }//row
            }//column
		
            return dataminimum;			
        }		
		
        /// <summary>
        /// Same scan as GetDataMin with the opposite comparison; the source maximum enters only
        /// indirectly, through the percentage rule in GetValue.
        /// </summary>
        public double GetDataMax()
        {
            double tmpValue =0;
            double datamaximum=0;
			
            datamaximum = GetValue(0,0);
            for(int cNum=0;cNum<dataLayout.ColumnCount;cNum++)    
            {
                for(int rNum=0;rNum<dataLayout.RowCount;rNum++)
                {            
                    tmpValue = GetValue(cNum,rNum);
		
                    if (tmpValue > datamaximum)
                        datamaximum = tmpValue;
                }//row
            }//column
            return datamaximum;
        }
        #endregion //Interface End
    }
}
