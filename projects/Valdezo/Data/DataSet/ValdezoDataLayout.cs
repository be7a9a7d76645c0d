/*
 * Holds the options that decide how a ValdezoDataFilter views its source. These options cover
 * which first or numbered column or row holds labels, which column and row ranges hold data,
 * whether series run in columns or rows, and the small-value percentages. Most public setters
 * validate against the raw source size recorded by setRealDataRange and raise
 * ValdezoDataLayoutChanged only when the value changes; the percentage and internal setters raise
 * nothing. The filter calls setRealDataRange, createLayout, setColumnIndex and setRowIndex in that
 * order to store the view-to-source maps that GetColumnIndex and getRowIndex read.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Valdezo.Utils.TxtFormat;
using System.Text.RegularExpressions;


	
namespace Valdezo.Data.DataSet
{
    /// <summary>
    /// Summary description for ValdezoDataLayout.
    /// </summary>
    public class ValdezoDataLayout	
    {
        private bool firstColumnIsLabel;
        private bool firstRowIsLabel;
        private DemoDataType datatype;
        private bool selected_column_label;
        private bool selected_row_label;
        private bool selected_column_data;
        private bool selected_row_data;
        private bool datainRow;
        private bool datainColumn;
        /// <summary>
        /// Map from view column to source position, filled by setColumnIndex and indexed directly
        /// by GetColumnIndex.
        /// </summary>
        private int[] Index_Column;
        private int[] Index_Row;
        /// <summary>
        /// 1-based label column and row numbers, 0 when no numbered label is selected.
        /// </summary>
        private int selected_column_label_index;
        private int selected_row_label_index;
        /// <summary>
        /// Parsed data column and row numbers from the range strings, kept even after a range is
        /// cleared with an empty string.
        /// </summary>
        private int[] selected_column_data_index;
        private int[] selected_row_data_index;
        private string dataSelectedColumns;
        private string dataSelectedRows;
        /// <summary>
        /// Write cursors for setColumnIndex and setRowIndex; createLayout resets them to 0.
        /// </summary>
        private int cIndex  = 0;
        private int rIndex =0;
        /// <summary>
        /// Visible counts after filtering, set by createLayout.
        /// </summary>
        private int nColumn;
        private int nRow;
        /// <summary>
        /// Raw source size from setRealDataRange; it stays 0 until a filter is built, and 0
        /// disables the range length checks.
        /// </summary>
        private int realColumns;
        private int realRows;
        /// <summary>
        /// Read by the filter's GetValue; a minimumPercentage of 0 turns the substitution off.
        /// </summary>
        private float minimumPercentage  = 0;
        private float scalePercentage   = 0;
		/// <summary>
		/// Backing delegate for ValdezoDataLayoutChanged; null while no handler is attached.
		/// </summary>
		private EventHandler layoutChanged;
		
        /// <summary>
        /// The add and remove accessors are Synchronized, so subscription changes lock on this
        /// instance.
        /// </summary>
        public event EventHandler ValdezoDataLayoutChanged
        {
			 [MethodImpl(MethodImplOptions.Synchronized)]
			 add{layoutChanged += value;}
			 [MethodImpl(MethodImplOptions.Synchronized)]
			 remove{layoutChanged -= value;}
        }
		
	
        /// <summary>
        /// nColumn and nRow are still 0 here, so both maps start empty; InitValue then selects
        /// series in columns and clears every label and range flag.
        /// </summary>
        public ValdezoDataLayout()
        {
            Index_Column = new int[nColumn];
            Index_Row = new int[nRow];
            minimumPercentage = 0;
            scalePercentage = 0;
            InitValue();
        }
        
        /**
         * Create an ValdezoDataLayout instance
         * @param number represents the minimum percentage and scale percentage to use for display 
         **/
        public ValdezoDataLayout(float minimumPercentage, float scalePercentage) : this()
        {
            // Runs after the default constructor, so these values replace its zeros.
            this.minimumPercentage = minimumPercentage;
            this.scalePercentage = scalePercentage;
        }

        /// <summary>
        /// Sizes the maps for the given counts after the default constructor has run; InitValue
        /// runs again with the same defaults.
        /// </summary>
        internal ValdezoDataLayout(int ncolumn, int nrow):this()
        {
            nColumn = ncolumn;
            nRow = nrow;
            Index_Column = new int[nColumn];
            Index_Row = new int[nRow];
            InitValue();
        }
        
        /// <summary>
        /// Raises the change event without altering any option, so listeners can rebuild from the
        /// current state.
        /// </summary>
        public void ReCalculate()
        {
            ValdezoDataLayout_Changed(EventArgs.Empty);
        }
		
        #region ValdezoDataLayout properties

        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal DemoDataType DataType
        {
            get{return datatype;}
            set{if(datatype != value){datatype =value;ValdezoDataLayout_Changed(EventArgs.Empty);}}
        }
			
        /// <summary>
        /// The internal index and count setters below store values directly and raise no event.
        /// </summary>
        [	DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
        internal int [] ColumnsDataRangeIndex
        {
            get{return selected_column_data_index;}
            set{selected_column_data_index = value;}
        }

        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal int [] RowsDataRangeIndex
        {
            get{return selected_row_data_index;}
            set{selected_row_data_index = value;}
        }
				
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal bool  SelectedColumnLabel
        {
            get{return selected_column_label;}
            set{selected_column_label = value;}
        }

        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal bool  SelectedRowLabel
        {
            get{return selected_row_label;}
            set{selected_row_label = value;}
        }

        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal bool  SelectedColumnData
        {
            get{return selected_column_data;}
            set{selected_column_data = value;}
        }
		
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal bool  SelectedRowData
        {
            get{return selected_row_data;}
            set{selected_row_data = value;}
        }

				
        /// <summary>
        /// Setting the counts does not resize the maps; only createLayout does.
        /// </summary>
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal int  ColumnCount
        {
            get{return nColumn;}
            set{nColumn = value;}
        }
		
		
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal int RowCount
        {
            get{return nRow;}
            set{nRow = value;}
        }
        #region Custom Datafilter Option Properties
        
        /**
        * Minimum Percentage Option
        * This method is used to set the minimum percentage to dectect really small data vale from the Dataset. 
        **/
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public float MinimumPercentage
        {
            get{return minimumPercentage;}
            // Changing this raises no event; the filter reads it on each GetValue call.
            set{minimumPercentage = value;}
        }
		
        /**
        * Scale Percentage Option
        * This method is used to set the scale percentage of really small data value found from the Minimum Percentage. 
        **/
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public float ScalePercentage
        {
            get{return scalePercentage;}
            set{scalePercentage = value;}
        }
			
        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsDefault
        {
            // True only with no label numbers, exactly one of the two data-range flags set (they
            // must differ) and series in columns.
            get
            {
                if( (this.LabelColumnNumber==0) &&(this.LabelRowNumber == 0) &&
                    (this.selected_column_data!=this.selected_row_data) &&
                    (this.DataSeriesInColumns==true) && (this.DataSeriesInRows == false))
                    return true;
                else
                    return false;
            }
        }
        #endregion
        #endregion
        //_____________________________________________________________________________________			
        #region property 
				
        [NotifyParentProperty(true),Description("Enter column number for Label Axis. 0 for Disable this Option"),DefaultValue(0)]
        public int LabelColumnNumber
        {
            get{return selected_column_label_index;}
            // A value is silently ignored when the first column is already the label, when it
            // equals the current number, or when it lies outside 0 to realColumns; since
            // realColumns is 0 until setRealDataRange runs, only 0 is accepted before a filter has
            // been built. Example: with 4 raw columns, 2 sets the label flag and raises the event,
            // 5 is ignored and 0 turns the option off.
            set
            {
                if((!firstColumnIsLabel)&&(selected_column_label_index != value)&&((value>=0)&&(value <=realColumns)))
                {
                    selected_column_label_index = value;
                    if(value>=1 )
                        selected_column_label =true;
                    else
                        selected_column_label =false;
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        } 
			
				
        [NotifyParentProperty(true),Description("Enter row number for Label Axis. 0 for Disable this Option"),DefaultValue(0)]
        public int LabelRowNumber
        {
            get
            {
                return selected_row_label_index;
            }
            set
            {
                // Same rules as LabelColumnNumber, checked against firstRowIsLabel and realRows.
                if((!firstRowIsLabel)&&(selected_row_label_index != value)&&((value>=0)&&(value <=realRows)))
                {
                    selected_row_label_index = value;
                    if(value>=1)
                        selected_row_label =true;
                    else
                        selected_row_label =false;
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }
		
        [NotifyParentProperty(true), Description("Enter either a single data column number or a single data column data Range. For example, 1-3"),DefaultValue(null)]
        public string DataColumnsRange
        {
            get{return dataSelectedColumns;}
            set
            {
                if(dataSelectedColumns != value)
                {
                    // The text is stored before parsing, so it stays changed even when parsing or
                    // the length check below throws, and no event is raised in that case.
                    dataSelectedColumns = value;
                    // An empty string only clears the flag; null is not equal to String.Empty
                    // here, so it reaches CalculateDataRange.
                    if(value == String.Empty)
                        selected_column_data = false;
                    else
                    {
                        int[] temp;
                        temp =CalculateDataRange(value);
						
                        // Only the number of parsed indices is checked against the raw column
                        // count, not their values; a parsed [1,2,3] passes when at least 3 raw
                        // columns exist or the raw size is still unknown.
                        if((temp.Length <= realColumns) ||(realColumns==0))
                        {
                            selected_column_data = true;
                            selected_column_data_index = temp;
                        }
                        else
                            throw new  System.ArgumentOutOfRangeException(" CustomDataColumnsRange " + temp.Length.ToString() +
                                                                          " But Real DataRange is " + realColumns);										
                    }
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }

        [Description("Enter either a single data row number or a single data row data Range. For example, 1,2,3"),DefaultValue(null),
         NotifyParentProperty(true)]
        public string DataRowsRange
        {
            get{return dataSelectedRows;}
            set
            {
                // Row counterpart of DataColumnsRange, with the same ordering and checks made
                // against realRows.
                if(dataSelectedRows != value)
                {
                    dataSelectedRows = value;
                    if(value == String.Empty)
                        selected_row_data = false;
                    else
                    {
                        int[] temp;
                        temp =CalculateDataRange(value);
						
                        if((temp.Length <= realRows) ||(realRows==0))
                        {
                            selected_row_data = true;
                            selected_row_data_index = temp;
                        }
                        else
                            throw new  System.ArgumentOutOfRangeException(" CustomDataRowsRange " + temp.Length.ToString() +
                                                                          " But Real DataRange is " + realRows);										
                    }
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }

	
        [RefreshProperties(RefreshProperties.All),Description("Choose the display of your data series in columns."),NotifyParentProperty(true),DefaultValue(true)]
        public bool DataSeriesInColumns
        {
            get{return datainColumn;}
            set
            {
                // The two orientation flags are kept opposite, so setting either one also flips
                // the other and raises a single event.
                if(datainColumn != value)
                {
                    datainColumn = value;
                    datainRow = !value;
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }
			
        [DefaultValue(false),Description("Choose the display of your data series in rows."),RefreshProperties(RefreshProperties.All),
         NotifyParentProperty(true)]
        public bool DataSeriesInRows
        {			
            get{return datainRow;}
            set
            {
                // Mirror of DataSeriesInColumns; true here means false there.
                if(datainRow != value)
                {
                    datainRow = value;
                    datainColumn = !value;
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }
			
			
			
        [Description("Determines whether the first column is Axis Label"),DefaultValue(false),NotifyParentProperty(true)]
        public bool FirstColumnasLabel
        {
            get{return firstColumnIsLabel;}
            set
            {
                // While this is true, LabelColumnNumber rejects new values, but an existing label
                // number is left as it is.
                if(firstColumnIsLabel != value)
                {
                    firstColumnIsLabel = value;
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }

        [Description("Determines whether the first row is Axis Label"),DefaultValue(false),NotifyParentProperty(true)]
        public bool FirstRowasLabel
        {
            get{return firstRowIsLabel;}
            set
            {
                // While this is true, LabelRowNumber rejects new values, but an existing label
                // number is left as it is.
                if(FirstRowasLabel != value)
                {
                    firstRowIsLabel = value;
                    ValdezoDataLayout_Changed(EventArgs.Empty);
                }
            }
        }
        #endregion
        //_____________________________________________________________________________________
			
			
        #region Internal Var
        /**
         * Layout - Method
         **/
        private void InitValue()
        {
            // datainRow is not touched, so its field default of false is what pairs with
            // datainColumn being true.
            firstColumnIsLabel = false;
            firstRowIsLabel = false;			
            selected_column_label = false;
            selected_row_label = false;
            selected_column_data = false;
            selected_row_data = false;
            datainColumn = true;
            selected_column_label_index = 0;
            selected_row_label_index = 0;			

        }
        #endregion

        #region Internal Method

        /// <summary>
        /// The filter calls this first; the stored size is what the label and range setters
        /// validate against from then on.
        /// </summary>
        internal void setRealDataRange(int nColumns,int nRows)
        {
            this.realColumns = nColumns;
            this.realRows = nRows;
						

        }
        /**
         * CreateLayout
         **/
        internal void createLayout(int ncolumn,int nrow)
        {
            // Replaces both maps with zeroed arrays of the new sizes and resets the cursors, so
            // the set calls that follow start at position 0.
            nColumn = ncolumn;
            nRow = nrow;
            resetIndex();
            Index_Column = new int[nColumn];
            Index_Row = new int[nRow];
        }
        /// <summary>
        /// Throws IndexOutOfRangeException for an index outside the map; the filter's value getters
        /// catch this and return -1.
        /// </summary>
        internal int GetColumnIndex(int cIndex)
        {
            return Index_Column[cIndex];
        }
        /**
         * GetRowIndex
         **/ 
        internal int getRowIndex(int rIndex)
        {
            return Index_Row[rIndex];
        }
        private void resetIndex()
        {
            cIndex = 0;
            rIndex =0;
        }

        /// <summary>
        /// Appends at the cursor rather than at 0, so a second call after createLayout continues
        /// where the first stopped. Example: a 3-slot map filled by [0,2,3] leaves the cursor at 3,
        /// and any further non-empty call fails on its first element.
        /// </summary>
        internal void setColumnIndex(int[] RealIndex)
        {
            for (int i = 0; i <RealIndex.Length; i++)
            {
                Index_Column[cIndex]=RealIndex[i];
                cIndex++;
            }		
        }
        /// <summary>
        /// Row counterpart of setColumnIndex, with its own cursor.
        /// </summary>
        internal void setRowIndex(int[] RealIndex)
        {
            for (int i = 0; i <RealIndex.Length; i++)
            {
                Index_Row[rIndex]=RealIndex[i];
                rIndex++;
            }
        }
        /// <summary>
        /// Turns range text into integers in the order given, with duplicates kept and numbers
        /// stored exactly as written. Each word from CustomFormat.FindRangeWord is either a
        /// hyphenated range, expanded inclusively, or a single number. An empty word list gives an
        /// empty array.
        /// </summary>
        private int[] CalculateDataRange(string input)
        {
            string [] rWords = CustomFormat.FindRangeWord(input);
            int[] tmpData; 	
            System.Collections.ArrayList alData = new System.Collections.ArrayList();

            // The first pattern only detects a digit followed by a hyphen, while the second, which
            // allows multi-digit numbers, must then match a full start-stop pair. A word like "3-"
            // passes the first test, fails the second and throws. "2-4" adds 2, 3 and 4, while
            // "4-2" adds nothing.
            Regex r_range = new Regex(@"(\d)-(\d)?");	
            Regex r = new Regex(@"(?<start>[\d]+)-(?<stop>[\d]+)"); 
            Match rm;
			

            int start = 0; 
            int stop = 0;
			
            try
            {
                if(rWords.Length > 0) 
                {	
                    for(int i=0 ;i <rWords.Length ; i++)
                    {
                        if(r_range.IsMatch(rWords[i]))
                        {
                            rm = r.Match(rWords[i]);
                            if(rm.Success)
                            {
                                start = int.Parse(rm.Groups["start"].Value);
                                stop= int.Parse(rm.Groups["stop"].Value);
                                for(int j=start;j<=stop;j++)
                                    alData.Add(j);
                            }
                            else 
                            {
                                throw new Exception("Can't Convert this Statment to Data Range ");

                            }
                        }
                        else
                            alData.Add(int.Parse(rWords[i].Trim()));
                    }
                }
            }
            catch
            {
                // Any failure, including a non-numeric word, is replaced by a plain Exception with
                // a fixed message, so the original exception is not passed on.
                throw new Exception("Can't Convert this Statment to Data Range ");
            }
            // The ArrayList holds boxed ints, and CopyTo unboxes them into the typed array.
            tmpData = new int[alData.Count];
            alData.CopyTo(tmpData);
            return tmpData;
        }
        #endregion
				
        //_____________________________________________________________________________________
        private void ValdezoDataLayout_Changed(EventArgs e)
        {
            // Copying the delegate to a local means a handler removed on another thread between
            // the null check and the call cannot cause a null invocation.
            EventHandler handler = layoutChanged;
            if(handler != null)
            {
                handler(this , e);
            }
        }
    }
}
