/*
 * Lists a schedule's batches on two tabs of a user control, one for batches still processing and
 * one for those already processed, and lets the user view errors for, or reset attempts on,
 * selected batches. The host calls Initialize with the data access and configuration, sets
 * CurrentSchedule, and then calls RefreshControl; switching tabs or pressing a refresh button
 * calls it again. RefreshControl queries only for the visible tab and hands the table to
 * PopulateProcessing or PopulateProcessed, which turn each complete row into a list item tagged
 * with its batch ID. GetSelectedItems reads those tags back, while Reprocess reads the hidden
 * release queue ID column and calls a stored procedure. ListViewColumnSorter compares list items
 * by the text of one column.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Data.SqlClient;
using SortOrder = System.Windows.Forms.SortOrder;
using System.Data;
using System.Drawing;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    public partial class BatchControl : UserControl
    {
        /// <summary>
        /// Set only by Initialize. RefreshControl, ViewErrors and Reprocess all use it, so
        /// Initialize has to run before any of them.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Read only by Reprocess, to choose which of the two connection strings the reset
        /// procedure runs against.
        /// </summary>
        private SchedulerConfiguration m_oSchedConfig;
        /// <summary>
        /// Null until the host sets CurrentSchedule; RefreshControl checks it before running any
        /// query.
        /// </summary>
        private MasterSchedule m_oCurrentSchedule;
        /// <summary>
        /// Attached to lvBatch only; lvProcessed has no sorter. It starts with order None, under
        /// which every comparison returns 0.
        /// </summary>
        private ListViewColumnSorter m_oLVColumnSorter;

        // Raised to display the paperwork for the selected batches
        public event DisplayReportsEventHandler DisplayReports;

        /// <summary>
        /// Builds the child controls only; no data is loaded until Initialize, CurrentSchedule and
        /// RefreshControl have been used.
        /// </summary>
        public BatchControl()
        {
            InitializeComponent();
        }

        #region Interface

        /// <summary>
        /// Stores the dependencies and attaches a new sorter to the processing list. Calling it
        /// again replaces both references and the sorter.
        /// </summary>
        public void Initialize(BaseDataAccess oDataAccess, SchedulerConfiguration oConfig)
        {
            m_oDataAccess = oDataAccess;
            m_oSchedConfig = oConfig;

            //Sets the sorting 
            m_oLVColumnSorter = new ListViewColumnSorter();
            // Until an order is set on the sorter, its Compare returns 0 for every pair, so it
            // imposes no order of its own.
            lvBatch.ListViewItemSorter = m_oLVColumnSorter;
        }

        /// <summary>
        /// Reloads only the list on the selected tab. The other tab keeps what it last showed until
        /// it is selected, which fires SelectedIndexChanged and calls this again. Any exception
        /// from loading, including the one the Populate methods throw for a null table, is shown in
        /// an ErrorHandler dialog instead of propagating.
        /// </summary>
        public void RefreshControl()
        {
            // The finally block restores the default cursor whether loading succeeds or fails.
            this.Cursor = Cursors.WaitCursor;
            try
            {
                // Index 0 is the Processing page because the designer adds it first; any other
                // index loads the Processed page.
                if (tabProcessed.SelectedIndex == 0) //is processing tab
                {
                    // With no schedule set nothing happens, and the list keeps its previous items
                    // rather than being cleared.
                    if (m_oCurrentSchedule != null)
                    {
                        // BeginUpdate stops repainting while the list is cleared and refilled. The
                        // finally ensures EndUpdate runs even if the query or population throws,
                        // so the list does not stay frozen.
                        lvBatch.BeginUpdate();
                        try
                        {
                            // The list is cleared before the query runs, so a failing query leaves
                            // it empty rather than showing the earlier rows.
                            lvBatch.Items.Clear();

                            // Filtered by the current schedule's ID. PopulateProcessing then drops
                            // any row that is missing a required value.
                            DataTable dt = m_oDataAccess.GetBatchesProcessing(m_oCurrentSchedule.ScheduleID);
                            PopulateProcessing(dt);
                        }
                        finally
                        {
                            lvBatch.EndUpdate();
                        }
                    }
                    else
                    {
                    }
                }
                else
                {
                    if (m_oCurrentSchedule != null)
                    {
                        // Same clear-and-refill pattern as the processing branch, using the
                        // processed query and PopulateProcessed.
                        lvProcessed.BeginUpdate();
                        try
                        {
                            lvProcessed.Items.Clear();

                            DataTable dt = m_oDataAccess.GetBatchesProcessed(m_oCurrentSchedule.ScheduleID);
                            PopulateProcessed(dt);
                        }
                        finally
                        {
                            lvProcessed.EndUpdate();
                        }
                    }
                    else
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                // The dialog is modal and is disposed as soon as it closes.
                ErrorHandler err = new ErrorHandler(ex);
                err.ShowDialog();
                err.Dispose();
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <param name="Processed">True is processed; False is processing</param>
        public ArrayList GetSelectedItems(bool Processed)
        {
            // Returns the Tag strings of the selected rows on the chosen list, in SelectedItems
            // order. Both Populate methods set each Tag to the row's batch ID, so the result holds
            // batch ID strings. An empty list means nothing is selected.
            ArrayList alList = new ArrayList();
            ListViewItem lvi = null;
            string value = "";
            if (Processed)
            {
                if (lvProcessed.SelectedItems != null)
                {
                    for (int i = 0; i < lvProcessed.SelectedItems.Count; i++)
                    {
                        lvi = lvProcessed.SelectedItems[i];

                        if (lvi != null)
                        {
                            // Items added by PopulateProcessing or PopulateProcessed always carry
                            // a non-empty batch ID here, because rows with a blank ID are never
                            // added.
                            value = lvi.Tag.ToString();
                            if (value.Length > 0)
                            {
                                alList.Add(value);
                            }
                            else
                            {
                                //no release queue IDs are just skipped. Not much else can be done.
                            }
                        }
                        else
                        {
                        }
                    }
                }
            }
            else
            {
                // ViewErrors uses this branch, so error viewing always works from the Processing
                // list's selection.
                if (lvBatch.SelectedItems != null)
                {
                    for (int i = 0; i < lvBatch.SelectedItems.Count; i++)
                    {
                        lvi = lvBatch.SelectedItems[i];

                        if (lvi != null)
                        {
                            value = lvi.Tag.ToString();
                            if (value.Length > 0)
                            {
                                alList.Add(value);
                            }
                            else
                            {
                                //no release queue IDs are just skipped. Not much else can be done.
                            }
                        }
                        else
                        {
                        }
                    }
                }
            }
            return alList;
        }

        /// <summary>
        /// Write-only. Setting it does not reload anything, so the host calls RefreshControl
        /// afterwards to show the new schedule's batches.
        /// </summary>
        public MasterSchedule CurrentSchedule
        {
            set
            {
                m_oCurrentSchedule = value;
            }
        }

        #endregion Interface

        #region Toolbar events

        private void tsbRefresh_Click(object sender, EventArgs e)
        {
            RefreshControl();
        }

        private void tsbPaperwork_Click(object sender, EventArgs e)
        {
            // The event carries no arguments, so no selection is passed with it. With no
            // subscriber the click does nothing.
            if (DisplayReports != null) DisplayReports();
        }

        private void lvBatch_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Determine whether the column is the same as the last column clicked.
            if (e.Column == m_oLVColumnSorter.SortColumn)
            {
                // Reverse the current sort direction for this column.
                if (m_oLVColumnSorter.Order == SortOrder.Ascending)
                {
                    m_oLVColumnSorter.Order = SortOrder.Descending;
                }
                else
                {
                    m_oLVColumnSorter.Order = SortOrder.Ascending;
                }
            }
            else
            {
                // Set the column number that is to be sorted; default to ascending.
                m_oLVColumnSorter.SortColumn = e.Column;
                m_oLVColumnSorter.Order = SortOrder.Ascending;
            }

            // Perform the sort with these new sort options.
            lvBatch.Sort();
        }

        private void tsbViewErrors_Click(object sender, EventArgs e)
        {
            ViewErrors();
        }

        private void viewPaperworkToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (DisplayReports != null) DisplayReports();
        }

        private void viewErrorsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ViewErrors();
        }

        /// <summary>
        /// Reprocess catches and shows its own errors, so the refresh after it still runs when
        /// nothing was selected or the reset failed.
        /// </summary>
        private void tsbReprocess_Click(object sender, EventArgs e)
        {
            Reprocess();
            RefreshControl();
        }

        private void reprocessToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Reprocess();
            RefreshControl();
        }

        /// <summary>
        /// Loads the newly shown tab, since RefreshControl only fills the selected one.
        /// </summary>
        private void tabProcessed_SelectedIndexChanged(object sender, EventArgs e)
        {
            RefreshControl();
        }

        private void tsbProcRefresh_Click(object sender, EventArgs e)
        {
            RefreshControl();
        }

        #endregion Toolbar events

        #region Private methods

        /// <summary>
        /// Turns each row of the processing query into an lvBatch item with nine sub-items in
        /// designer column order, and puts the batch ID in Tag rather than in a column. Column
        /// names are checked with Contains, so a result set without a column does not throw, but a
        /// missing required column blanks that field and drops every row. An empty table adds
        /// nothing; a null table throws, and RefreshControl reports it.
        /// </summary>
        private void PopulateProcessing(DataTable resultsTable)
        {
            // These are declared outside the row loop and reset at the start of each row. A row
            // whose column is missing or DBNull therefore leaves that field blank, and the blank
            // check below rejects it.
            string strBatchId = "";
            string strBatchName = "";
            string strNumberOfAttempts = "";
            string strDateAdded = "";
            string strReleaseProcessed = "";
            string strReportProcessed = "";
            string strMachineProcessed = "";
            string strHasError = "";
            string strReleaseQueueId = "";
            string strNumAssemblies = "";

            if (resultsTable != null)
            {
                if (resultsTable.Rows != null)
                {
                    if (resultsTable.Rows.Count > 0)
                    {
                        for (int iRow = 0; iRow < resultsTable.Rows.Count; iRow++)
                        {
                            DataRow dr = resultsTable.Rows[iRow];
                            strBatchId = strBatchName = strNumberOfAttempts = strDateAdded = strReleaseProcessed = strReportProcessed = strMachineProcessed = strHasError = strReleaseQueueId = strNumAssemblies = "";

                            if (resultsTable.Columns.Contains("BatchID") && dr["BatchID"] != DBNull.Value)
                            {
                                strBatchId = dr["BatchID"].ToString();
                            }
                            if (resultsTable.Columns.Contains("Name") && dr["Name"] != DBNull.Value)
                            {
                                strBatchName = dr["Name"].ToString();
                            }
                            if (resultsTable.Columns.Contains("NumberOfAttempts") && dr["NumberOfAttempts"] != DBNull.Value)
                            {
                                strNumberOfAttempts = dr["NumberOfAttempts"].ToString();
                            }
                            if (resultsTable.Columns.Contains("DateAdded") && dr["DateAdded"] != DBNull.Value)
                            {
                                strDateAdded = dr["DateAdded"].ToString();
                            }
                            if (resultsTable.Columns.Contains("ReleaseProcessed") && dr["ReleaseProcessed"] != DBNull.Value)
                            {
                                strReleaseProcessed = dr["ReleaseProcessed"].ToString();
                            }
                            if (resultsTable.Columns.Contains("ReportsProcessed") && dr["ReportsProcessed"] != DBNull.Value)
                            {
                                strReportProcessed = dr["ReportsProcessed"].ToString();
                            }
                            if (resultsTable.Columns.Contains("MachinesProcessed") && dr["MachinesProcessed"] != DBNull.Value)
                            {
                                strMachineProcessed = dr["MachinesProcessed"].ToString();
                            }
                            if (resultsTable.Columns.Contains("ReleaseQueueID") && dr["ReleaseQueueID"] != DBNull.Value)
                            {
                                strReleaseQueueId = dr["ReleaseQueueID"].ToString();
                            }
                            // HasError depends only on whether ErrorID is null, not on its value:
                            // ErrorID 42 gives Yes and DBNull gives No. If the column is missing
                            // altogether the field stays blank and the row is rejected below.
                            if (resultsTable.Columns.Contains("ErrorID"))
                            {
                                if (dr["ErrorID"] != DBNull.Value)
                                {
                                    strHasError = "Yes";
                                }
                                else
                                {
                                    strHasError = "No";
                                }
                            }
                            if (resultsTable.Columns.Contains("NumAssemblies") && dr["NumAssemblies"] != DBNull.Value)
                            {
                                strNumAssemblies = dr["NumAssemblies"].ToString();
                            }

                            // DateAdded is the one field not required here, so a row with a null
                            // DateAdded still appears with an empty Queue Date cell. A row that is
                            // complete except for a DBNull ReleaseQueueID is skipped.
                            if (strBatchId.Length > 0 &&
                                strBatchName.Length > 0 &&
                                strNumberOfAttempts.Length > 0 &&
                                strReleaseProcessed.Length > 0 &&
                                strReportProcessed.Length > 0 &&
                                strMachineProcessed.Length > 0 &&
                                strHasError.Length > 0 &&
                                strReleaseQueueId.Length > 0 &&
                                strNumAssemblies.Length > 0)
                            {
                                // The sub-item order must match the lvBatch columns. Reprocess
                                // reads index 7, the zero-width ReleaseQueueID column, so
                                // inserting a value before it changes what Reprocess sends.
                                ListViewItem lvi = new ListViewItem(new string[] {strBatchName,
                                    strNumberOfAttempts,
                                    strDateAdded,
                                    strReleaseProcessed,
                                    strReportProcessed,
                                    strMachineProcessed,
                                    strHasError,
                                    strReleaseQueueId,
                                    strNumAssemblies});
                                lvi.Tag = strBatchId;

                                // A row with any ErrorID is painted red across its full width.
                                if (strHasError == "Yes")
                                {
                                    lvi.BackColor = Color.Red;
                                }

                                lvBatch.Items.Add(lvi);
                            }
                            else
                            {
                                //skip this value due to blank data
                            }
                        }
                    }
                    else
                    {
                        //no rows
                    }
                }
                else
                {
                    //rows collection is null
                }
            }
            else
            {
                //table is null
                throw new Exception("An error occurred while retrieving batches. Please try refreshing to see if that resolves the issue. ");
            }
        }

        /// <summary>
        /// Fills lvProcessed with name, start date, completion date and assembly count, and tags
        /// each item with the batch ID. All five values are required, so a batch without a
        /// CompletionDate is left out. An empty table adds nothing; a null table throws.
        /// </summary>
        private void PopulateProcessed(DataTable resultsTable)
        {
            string strBatchId = "";
            string strName = "";
            string strNumAssemblies = "";
            string strStartDate = "";
            string strCompDate = "";

            if (resultsTable != null)
            {
                if (resultsTable.Rows != null)
                {
                    if (resultsTable.Rows.Count > 0)
                    {
                        for (int iRow = 0; iRow < resultsTable.Rows.Count; iRow++)
                        {
                            DataRow dr = resultsTable.Rows[iRow];
                            strBatchId = strName = strNumAssemblies = strStartDate = strCompDate = "";

                            // BID takes precedence. BatchID is read only when BID is missing or
                            // null in this row. The values are reset for each row here as in
                            // PopulateProcessing.
                            if (resultsTable.Columns.Contains("BID") && dr["BID"] != DBNull.Value)
                            {
                                strBatchId = dr["BID"].ToString();
                            }
                            else if (resultsTable.Columns.Contains("BatchID") && dr["BatchID"] != DBNull.Value)
                            {
                                strBatchId = dr["BatchID"].ToString();
                            }
                            if (resultsTable.Columns.Contains("Name") && dr["Name"] != DBNull.Value)
                            {
                                strName = dr["Name"].ToString();
                            }
                            if (resultsTable.Columns.Contains("StartDate") && dr["StartDate"] != DBNull.Value)
                            {
                                strStartDate = dr["StartDate"].ToString();
                            }
                            if (resultsTable.Columns.Contains("CompletionDate") && dr["CompletionDate"] != DBNull.Value)
                            {
                                strCompDate = dr["CompletionDate"].ToString();
                            }
                            if (resultsTable.Columns.Contains("NumAssemblies") && dr["NumAssemblies"] != DBNull.Value)
                            {
                                strNumAssemblies = dr["NumAssemblies"].ToString();
                            }

                            if (strBatchId.Length > 0 &&
                                strName.Length > 0 &&
                                strStartDate.Length > 0 &&
                                strCompDate.Length > 0 &&
                                strNumAssemblies.Length > 0)
                            {
                                ListViewItem lvi = new ListViewItem(new string[] {strName,
                                    strStartDate,
                                    strCompDate,
                                    strNumAssemblies});
                                lvi.Tag = strBatchId;
                                lvProcessed.Items.Add(lvi);
                            }
                            else
                            {
                                //skip this value due to blank data
                            }
                        }
                    }
                    else
                    {
                        //no rows
                    }
                }
                else
                {
                    //rows collection is null
                }
            }
            else
            {
                //table is null
                throw new Exception("An error occurred while retrieving batches. Please try refreshing to see if that resolves the issue. ");
            }
        }

        /// <summary>
        /// Collects batch IDs from the Processing list only and opens a modal error form for them.
        /// For example, selecting two rows tagged 101 and 104 passes an ArrayList holding "101" and
        /// "104".
        /// </summary>
        private void ViewErrors()
        {
            ArrayList alBatchIDs = GetSelectedItems(false);
            // With nothing selected, the user gets a warning and no form is created.
            if (alBatchIDs.Count > 0)
            {
                FormViewBatchErrors frmViewErrors = new FormViewBatchErrors();
                // The form receives the data access and the ID list; it is shown modally and
                // disposed as soon as it closes.
                frmViewErrors.Initialize(m_oDataAccess, alBatchIDs);
                frmViewErrors.ShowDialog();
                frmViewErrors.Dispose();
            }
            else
            {
                MessageBox.Show("Please select a batch to view errors for.", "View Errors", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Joins the ReleaseQueueID cells of the selected processing rows into one comma-separated
        /// string and passes it to the ResetReleaseQueueNumberOfAttempts stored procedure. All
        /// exceptions are caught and shown in a dialog, and the finally block closes the connection
        /// whether or not the call succeeds.
        /// </summary>
        private void Reprocess()
        {
            SqlConnection cxnDb = null;
            try
            {
                string strReleaseQueueIDs = "";

                //build a string
                if (lvBatch.SelectedItems != null)
                {
                    if (lvBatch.SelectedItems.Count > 0)
                    {
                        for (int i = 0; i < lvBatch.SelectedItems.Count; i++)
                        {
                            ListViewItem lvi = lvBatch.SelectedItems[i];

                            // A comma goes before every ID except the first, so selected rows with
                            // IDs 12, 15 and 20 produce "12,15,20".
                            if (i != 0)
                            {
                                strReleaseQueueIDs += ",";
                            }
                            // Index 7 is the ReleaseQueueID sub-item set by PopulateProcessing. It
                            // is read from the cell text, not from Tag, which holds the batch ID.
                            strReleaseQueueIDs += lvi.SubItems[7].Text;
                        }

                        #region reset number of attempts

                        // The configuration flag picks the database. The connection is opened only
                        // once at least one row is selected, so an empty selection never touches
                        // the database.
                        if (m_oSchedConfig.UseFENMEROSchema)
                        {
                            cxnDb = new SqlConnection(m_oDataAccess.FENMEROConnectionString);
                        }
                        else
                        {
                            cxnDb = new SqlConnection(m_oDataAccess.CalnovioConnectionString);
                        }
                        cxnDb.Open();

                        string strSql = "ResetReleaseQueueNumberOfAttempts";
                        SqlCommand cmd = new SqlCommand(strSql, cxnDb);
                        cmd.CommandType = CommandType.StoredProcedure;

                        // The whole ID list goes in a single VarChar parameter.
                        cmd.Parameters.Add("@ReleaseQueueIDs", SqlDbType.VarChar);
                        cmd.Parameters["@ReleaseQueueIDs"].Value = strReleaseQueueIDs;

                        cmd.ExecuteNonQuery();  //return results not expected

                        cmd.Dispose();

                        #endregion reset number of attempts

                    }
                    else
                    {
                        // Only the warning is shown; the caller's refresh still runs afterwards.
                        MessageBox.Show("Please select a row to reprocess.", "Reprocess", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }

            }
            catch (Exception ex)
            {
                ErrorHandler err = new ErrorHandler(ex);
                err.ShowDialog();
                err.Dispose();
            }
            finally
            {
                // The connection is still null when nothing was selected or its creation failed,
                // so Close is called only on one that was created.
                if (cxnDb != null)
                {
                    cxnDb.Close();
                }
            }
        }

        #endregion Private methods
        
        /// <summary>
        /// Shared by the Processed toolbar button and its context menu item; like the other
        /// paperwork handlers, it only raises DisplayReports.
        /// </summary>
        private void tsbProcPaperwork_Click(object sender, EventArgs e)
        {
            if (DisplayReports != null) DisplayReports();
        }
    }

    /// <summary>
    /// This class is an implementation of the 'IComparer' interface.
    /// </summary>
    public class ListViewColumnSorter : IComparer
    {
        /// <summary>
        /// Index into SubItems. Compare uses it directly, so it must be less than the sub-item
        /// count of every item compared.
        /// </summary>
        private int ColumnToSort;
        /// <summary>
        /// None makes Compare return 0 for every pair. Ascending returns the comparer's result and
        /// Descending returns its negation.
        /// </summary>
        private SortOrder OrderOfSort;
        /// <summary>
        /// Compares the cell strings without regard to case, using the current culture.
        /// </summary>
        private CaseInsensitiveComparer ObjectCompare;

        /// <summary>
        /// Class constructor.  Initializes various elements
        /// </summary>
        public ListViewColumnSorter()
        {
            // Initialize the column to '0'
            ColumnToSort = 0;

            // Initialize the sort order to 'none'
            OrderOfSort = SortOrder.None;

            // Initialize the CaseInsensitiveComparer object
            ObjectCompare = new CaseInsensitiveComparer();
        }

        /// <summary>
        /// This method is inherited from the IComparer interface.  It compares the two objects passed using a case insensitive comparison.
        /// </summary>
        /// <param name="x">First object to be compared</param>
        /// <param name="y">Second object to be compared</param>
        /// <returns>The result of the comparison. "0" if equal, negative if 'x' is less than 'y' and positive if 'x' is greater than 'y'</returns>
        public int Compare(object x, object y)
        {
            // Sorting is by cell text only: numbers and dates compare as strings, so "10" sorts
            // before "9", and "Abc" equals "abc".
            int compareResult;
            ListViewItem listviewX, listviewY;
            
            // Cast the objects to be compared to ListViewItem objects
            listviewX = (ListViewItem)x;
            // Both arguments must be ListViewItems, or the cast throws InvalidCastException.
            listviewY = (ListViewItem)y;
            
            // Compare the two items
            compareResult = ObjectCompare.Compare(listviewX.SubItems[ColumnToSort].Text, listviewY.SubItems[ColumnToSort].Text);

            // Calculate correct return value based on object comparison
            if (OrderOfSort == SortOrder.Ascending)
            {
                // Ascending sort is selected, return normal result of compare operation
                return compareResult;
            }
            else if (OrderOfSort == SortOrder.Descending)
            {
                // Descending sort is selected, return negative result of compare operation
                return (-compareResult);
            }
            else
            {
                // Return '0' to indicate they are equal
                return 0;
            }
        }

        /// <summary>
        /// Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
        /// </summary>
        public int SortColumn
        {
            // Setting the column does not re-sort; the list's Sort has to be called afterwards.
            set
            {
                ColumnToSort = value;
            }
            get
            {
                return ColumnToSort;
            }
        }

        /// <summary>
        /// Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
        /// </summary>
        public SortOrder Order
        {
            // As with SortColumn, a new order takes effect only at the next sort. With Descending,
            // comparing "2" with "5" gives a negative result, which is negated, so "5" comes
            // first.
            set
            {
                OrderOfSort = value;
            }
            get
            {
                return OrderOfSort;
            }
        }
    }
}
