using System;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;

using ZedGraph;
using Label = System.Windows.Forms.Label;

using ZALDETIA.SchedulerNET;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Charts the standard cost of inventory items against their cost and purchase history.
    /// </summary>
    public class FormStandardCostReport : System.Windows.Forms.Form
    {
        #region Form Level Variables and Constants

        /// <summary>
        /// The help provider for all the help for this form.
        /// </summary>
        private HelpProvider hpHelpProvider;

        /// <summary>
        /// The help file name
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";

        /// <summary>
        /// The key word for help
        /// </summary>
        private const string HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Standard_Cost_Report.htm";

        //the scheduler configuration
        private SchedulerConfiguration    m_oSchedConfig;

        //the data access object to pass on to the list control
        private BaseDataAccess m_oDataAccess;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.ToolStrip tsSearch;
        private System.Windows.Forms.TabControl tcItems;

        private Label lblCategory;
        private ComboBox cboCategory;
        private Label lblGroup;
        private ComboBox cboGroup;
        private Label lblCode;
        private TextBox txtCode;
        private ToolStripButton tsbtnSearch;
        private Label lblFrom;
        private DateTimePicker dtpFrom;
        private Label lblTo;
        private DateTimePicker dtpTo;
        private GroupBox grpDisplayOptions;
        private RadioButton optBoth;
        private RadioButton optPurchaseHistory;
        private RadioButton optCostHistory;
        private Label lblMessage;

        #endregion

        #region Constructors

        /// <summary>
        /// Formal constructor
        /// </summary>
        public FormStandardCostReport()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            hpHelpProvider = new HelpProvider();

            //Set the help properties for form
            HelpButton = true;
            // Help opens the given topic in the compiled help file when the user asks for help on
            // this form.
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }
        #endregion

        #region Form level methods

        /// <summary>
        /// Initializes the form level variables
        /// </summary>
        /// <param name="oDA">Configured data access object which allows this form to talk to the database</param>
        /// <param name="oSchedConfig">Scheduler configuration stored in an xml file.  We're expecting it to have a valid FENMERO connection</param>        
        public void Initialize(BaseDataAccess oDA, SchedulerConfiguration oSchedConfig)
        {
            // The configuration must be assigned before InitComboBoxes, which opens its connection
            // from it.
            m_oSchedConfig = oSchedConfig;
            m_oDataAccess = oDA;
            this.InitComboBoxes();
        }

        /// <summary>
        /// Initializes the combo boxes
        /// </summary>
        private void InitComboBoxes()
        {
            SqlConnection oConnection = null;
            DataSet dsData = new DataSet();

            try
            {
                // Any failure while loading the lists is shown in the error dialog and leaves the
                // combos unbound. The connection is still closed in finally.
                oConnection = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
                oConnection.Open();

                //create the command object
                SqlDataAdapter da = new SqlDataAdapter("SELECT DISTINCT Category" +
                    " FROM dbo.ItemMasters WITH (NOLOCK)" +
                    " WHERE ISNULL(IsDeleted,0) = 0 " +
                    " AND ISNULL(Category,'') <> ''" +
                    " ORDER BY Category " +
                    "SELECT IG.GroupID, IG.Name" +
                    " FROM dbo.ItemGroups IG WITH (NOLOCK)" +
                    " ORDER BY Name",

                    oConnection);
                
                da.SelectCommand.CommandTimeout = m_oSchedConfig.CommandTimeOut;
                da.Fill(dsData);

                if(dsData != null)
                {
                    if (dsData.Tables != null && dsData.Tables[0] != null)
                    {
                        // A blank row at index 0 makes "no category" the first choice in the list.
                        DataRow defaultRow = dsData.Tables[0].NewRow();
                        defaultRow["Category"] = "";
                        dsData.Tables[0].Rows.InsertAt(defaultRow, 0);

                        this.cboCategory.DataSource = dsData.Tables[0];
                        this.cboCategory.DisplayMember = "Category";
                        this.cboCategory.ValueMember = "Category";
                    }

                    if (dsData.Tables != null && dsData.Tables[1] != null)
                    {
                        DataRow defaultRow = dsData.Tables[1].NewRow();
                        // GroupID 0 is the "no group" value that CheckFilterCriteria and the
                        // search treat as unset.
                        defaultRow["GroupID"] = 0;
                        defaultRow["Name"] = "";
                        dsData.Tables[1].Rows.InsertAt(defaultRow, 0);

                        this.cboGroup.DataSource = dsData.Tables[1];
                        this.cboGroup.DisplayMember = "Name";
                        this.cboGroup.ValueMember = "GroupID";
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler oErrorHandler = new ErrorHandler(ex);
                oErrorHandler.ShowDialog();
                oErrorHandler.Dispose();
            }
            finally
            {
                if (oConnection != null)
                {
                    oConnection.Close();
                }
            }
        }

        /// <summary>
        /// Determines if the user's selected filter criteria meets the minimum amount of information
        /// necessary to retrieve the list of inventory items
        /// </summary>
        /// <returns>True if the filter criteria is acceptable for retrieval, false otherwise.</returns>
        private bool CheckFilterCriteria()
        {
            // Any one filter is enough, and checking stops at the first one that is set. A
            // category of "" and a group of "" or "0" count as unset.
            bool bRetVal = false;

            //ensure that the user has selected at least one filter option before performing retrieval
            if (this.cboCategory.SelectedValue != null && this.cboCategory.SelectedValue.ToString() != "")
            {
                bRetVal = true;
            }

            if (bRetVal == false)
            {
                if (this.cboGroup.SelectedValue != null)
                {
                    string sId = this.cboGroup.SelectedValue.ToString();
                    if (sId != "" && sId != "0")
                    {
                        bRetVal = true;
                    }
                }
            }

            if (bRetVal == false)
            {
                // Any text counts here, including spaces.
                if (this.txtCode.Text != "")
                {
                    bRetVal = true;
                }
            }

            if (bRetVal == false)
            {
                if (this.dtpFrom.Checked)
                {
                    bRetVal = true;
                }
            }

            if (bRetVal == false)
            {
                if (this.dtpTo.Checked)
                {
                    bRetVal = true;
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// Gets the list of inventory items and their associated cost/purchase history log and creates a
        /// history chart for each item.  The collection/history charts are added to tab pages in the
        /// TabControl.
        /// </summary>
        private void SearchForParts()
        {
            SqlConnection conn = null;
            SqlCommand cmd = null;
            DataSet dsData = new DataSet();

            // The cursor is put back in finally, so it is restored even when the search fails.
            this.Cursor = Cursors.WaitCursor;

            try
            {
                conn = new SqlConnection(this.m_oSchedConfig.FENMEROConnectionString);
                conn.Open();

                cmd = new SqlCommand("StandardCostReportSearch", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandTimeout = this.m_oSchedConfig.CommandTimeOut;

                //
                // add the parameters for the stored procedure
                //

                if (this.cboCategory.SelectedValue != null)
                {
                    // After InitComboBoxes, the blank first row sends an empty category here and a
                    // GroupID of 0 below. These are the same "no filter" values that
                    // CheckFilterCriteria ignores.
                    cmd.Parameters.Add("@Category", SqlDbType.VarChar);
                    cmd.Parameters["@Category"].Value = this.cboCategory.SelectedValue.ToString();
                }

                if (this.cboGroup.SelectedValue != null)
                {
                    cmd.Parameters.Add("@GroupID", SqlDbType.Int);
                    cmd.Parameters["@GroupID"].Value = this.cboGroup.SelectedValue;
                }

                // Code is always sent, as an empty string when the box is blank.
                cmd.Parameters.Add("@Code", SqlDbType.VarChar);
                cmd.Parameters["@Code"].Value = this.txtCode.Text;

                if (this.dtpFrom.Checked)
                {
                    cmd.Parameters.Add("@FromDate", SqlDbType.DateTime);
                    // Formatting and parsing back through ToShortDateString drops the time of day,
                    // so the parameter holds midnight of the chosen day. The round trip relies on
                    // the current culture parsing what it formatted.
                    cmd.Parameters["@FromDate"].Value = Convert.ToDateTime(this.dtpFrom.Value.ToShortDateString());
                }

                if (this.dtpTo.Checked)
                {
                    cmd.Parameters.Add("@ToDate", SqlDbType.DateTime);
                    cmd.Parameters["@ToDate"].Value = Convert.ToDateTime(this.dtpTo.Value.ToShortDateString());
                }

                //create the data adapter and fill the data set
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dsData);

                //store the tables that contain cost history and purchase log info
                DataTable dtEffective = null;
                DataTable dtCurrentPart = null;
                DataTable dtPurchaseLots = null;
                if (dsData != null)
                {
                    //get the effective date history
                    if (dsData.Tables != null && dsData.Tables[0].Rows != null && dsData.Tables[0].Rows.Count > 0)
                    {
                        dtEffective = dsData.Tables[0];
                    }

                    //get the cost table
                    if (dsData.Tables != null && dsData.Tables.Count > 1 && dsData.Tables[1].Rows.Count > 0)
                    {
                        dtCurrentPart = dsData.Tables[1];
                    }

                    //get the purchase lot history
                    if (dsData.Tables != null && dsData.Tables.Count > 2 && dsData.Tables[2].Rows.Count > 0)
                    {
                        dtPurchaseLots = dsData.Tables[2];
                    }
                }

                DataRow[] effectiveRows = null;
                DataRow[] purchaseRows = null;

                // Both an effective-date set and a cost set are needed to draw anything. Purchase
                // lots are optional.
                if (dtEffective != null && dtCurrentPart != null)
                {
                    //now that we know we've met our criteria, enable the tab control to display the charts
                    this.tcItems.Visible = true;

                    //Need to do one part at a time
                    //Initialize the current part information
                    string sCurrentPart = dtCurrentPart.Rows[0]["Code"].ToString();
                    int iCurrentPartID = Convert.ToInt32(dtCurrentPart.Rows[0]["ItemMasterID"]);

                    // Clone copies only the schema, which gives an empty table to collect one
                    // part's cost rows.
                    DataTable dtCurrentCostTable = dtCurrentPart.Clone();

                    // Rows are grouped by Code, so all rows for one part must be consecutive. A
                    // code that shows up again later starts a new group and gets its own tab. The
                    // group's ItemMasterID is taken from its first row and used to pick its
                    // effective and purchase rows.
                    for (int i = 0; i < dtCurrentPart.Rows.Count; i++)
                    {
                        //when we're not comparing with the current part - create the table and tab for
                        //the current part
                        if (sCurrentPart != dtCurrentPart.Rows[i]["Code"].ToString())
                        {
                            // DataTable.Select filter text, e.g. "ItemMasterID = '42'" for part
                            // 42.
                            effectiveRows = dtEffective.Select("ItemMasterID = '" + iCurrentPartID.ToString() + "'");
                            if (dtPurchaseLots != null)
                            {
                                // purchaseRows stays null when no purchase result set came back.
                                // CreatePartTabAndChart accepts null for this argument.
                                purchaseRows = dtPurchaseLots.Select("ItemMasterID = '" + iCurrentPartID.ToString() + "'");
                            }

                            //However, there might be an item that has been defined for an effective date and it 
                            //will have no cost history yet, only purchase lot data.  Data will return for
                            //dtCurrentPart but no rows for dtEffective for this item so if searching,etc
                            //need to skip this part if there are no effective rows because effective rows 
                            //contain the standard cost and tooltip into the effective window
                            if (effectiveRows != null && effectiveRows.Length > 0)
                            {
                                CreatePartTabAndChart(dtCurrentCostTable, effectiveRows, purchaseRows, iCurrentPartID);
                            }

                            //re-initialize the table and part codes
                            dtCurrentCostTable.Rows.Clear();
                            sCurrentPart = dtCurrentPart.Rows[i]["Code"].ToString();
                            iCurrentPartID = Convert.ToInt32(dtCurrentPart.Rows[i]["ItemMasterID"]);
                        }
                        dtCurrentCostTable.ImportRow(dtCurrentPart.Rows[i]);
                    }
                    //create the last part tab, the for loop ends before getting to this one
                    effectiveRows = dtEffective.Select("ItemMasterID = '" + iCurrentPartID.ToString() + "'");
                    if (dtPurchaseLots != null)
                    {
                        purchaseRows = dtPurchaseLots.Select("ItemMasterID = '" + iCurrentPartID.ToString() + "'");
                    }
                    //However, there might be an item that has been defined for an effective date and it 
                    //will have no cost history yet, only purchase lot data.  Data will return for
                    //dtCurrentPart but no rows for dtEffective for this item so if searching,etc
                    //need to skip this part if there are no effective rows because effective rows 
                    //contain the standard cost and tooltip into the effective window
                    if (effectiveRows != null && effectiveRows.Length > 0)
                    {
                        CreatePartTabAndChart(dtCurrentCostTable, effectiveRows, purchaseRows, iCurrentPartID);
                    }
                }
                else
                {
                    //no data exists
                    this.lblMessage.Text = "There are no parts with a standard cost or cost history entries set for the criteria specified";
                }
            }
            catch (Exception ex)
            {
                // A failed search is reported in the dialog. Any tabs already added stay in place.
                ErrorHandler oErrorHandler = new ErrorHandler(ex);
                oErrorHandler.ShowDialog();
                oErrorHandler.Dispose();
            }
            finally
            {
                if (conn != null)
                {
                    conn.Close();
                }

                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Creates the tab and the chart that shows the standard cost history for one part.
        /// </summary>
        /// <param name="dtCurrentPartTable">The cost history table used to create the chart</param>
        /// <param name="oEffectiveRows">The standard cost rows by effective date</param>
        /// <param name="oPurchaseLotRows">The purchase lot rows, may be null</param>
        /// <param name="itemMasterID">The id of the part</param>
        private void CreatePartTabAndChart(DataTable dtCurrentPartTable, DataRow[] oEffectiveRows, DataRow[] oPurchaseLotRows, int itemMasterID)
        {
            //grab the part code from the table as that is what we want on the tab
            string sTabText = dtCurrentPartTable.Rows[0]["Code"].ToString();

            this.tcItems.TabPages.Add(sTabText, sTabText);

            //create the graph
            ZedGraphControl zgc = new ZedGraphControl();
            zgc.Dock = DockStyle.Fill;
            // Hover display is needed for the purchase point tooltips to show.
            zgc.IsShowPointValues = true;
            // Adding the chart to the tab page below re-parents it away from the form.
            zgc.Parent = this;

            //create the toolstrip to control the page
            ToolStrip tsButtonBar = new ToolStrip();
            tsButtonBar.Dock = DockStyle.Top;
            tsButtonBar.GripStyle = ToolStripGripStyle.Hidden;

            //add print button
            ToolStripButton tsButton = new ToolStripButton();
            tsButton.Image = ZALDETIA.ItemMasterControl.Properties.Resources.XPPrint;
            // Magenta pixels in the button images are drawn as transparent.
            tsButton.ImageTransparentColor = Color.Magenta;
            tsButton.Name = "tsbtnPrint";
            tsButton.Size = new System.Drawing.Size(60, 22);
            tsButton.Text = "Print";
            tsButton.Click += new System.EventHandler(this.tsbtnPrint_Click);
            tsButtonBar.Items.Add(tsButton);

            //add print preview button
            ToolStripButton tsButton2 = new ToolStripButton();
            tsButton2.Image = ZALDETIA.ItemMasterControl.Properties.Resources.XPPrint;
            tsButton2.ImageTransparentColor = Color.Magenta;
            tsButton2.Name = "tsbtnPrintPreview";
            tsButton2.Size = new System.Drawing.Size(60, 22);
            tsButton2.Text = "Print Preview";
            tsButton2.Click += new System.EventHandler(this.tsbtnPrintPreview_Click);
            tsButtonBar.Items.Add(tsButton2);

            //add cost history button
            ToolStripButton tsButton3 = new ToolStripButton();
            tsButton3.Image = ZALDETIA.ItemMasterControl.Properties.Resources.XPHistory;
            tsButton3.ImageTransparentColor = Color.Magenta;
            tsButton3.Name = "tsbtnPrintPreview";
            tsButton3.Size = new System.Drawing.Size(60, 22);
            tsButton3.Text = "Cost History";
            tsButton3.Click += new System.EventHandler(this.tsbtnCostHistory_Click);
            tsButtonBar.Items.Add(tsButton3);

            //add the controls to the tab
            TabPage tpCurrentPart = this.tcItems.TabPages[sTabText];
            // The chart is added first so it is Controls[0], which the print, preview and display
            // option handlers cast to ZedGraphControl. Docking also goes from the last-added
            // control backward, so the toolbar takes the top strip before the chart fills the
            // rest.
            tpCurrentPart.Controls.Add(zgc);
            tpCurrentPart.Controls.Add(tsButtonBar);
            // The cost-history handler unboxes this Tag as an int.
            tpCurrentPart.Tag = itemMasterID;

            //get a refernce to the pane
            GraphPane zp = zgc.GraphPane;
            // Backgrounds
            zp.Chart.Fill = new Fill(Color.Goldenrod, Color.FromArgb(255,255,166), 45.0f);
            zp.Fill = new Fill(Color.White, Color.MediumSlateBlue, 45.0f);
            // Text
            zp.Title.Text = "Cost History vs Standard Cost: " + sTabText;
            zp.XAxis.Title.Text = "Date";
            zp.YAxis.Title.Text = "Cost ($)";

            // All chart points
            PointPairList dateCostList = new PointPairList();

            //the list of standard cost points
            PointPairList standardCostList = new PointPairList();

            //the list of purchase log points
            PointPairList purchaseLotList = new PointPairList();

            double x = 0, y = 0;
            // Starting max at MinValue and min at MaxValue lets the first date replace both.
            DateTime maxDateRange = DateTime.MinValue;
            DateTime minDateRange = DateTime.MaxValue;
            for (int i = 0; i < dtCurrentPartTable.Rows.Count; i++)
            {
                DateTime currentDT = Convert.ToDateTime(dtCurrentPartTable.Rows[i]["DateTimeCalculated"].ToString());
                // Building the XDate from year, month and day drops the time of day, so every
                // point lands on a whole day.
                x = new XDate(currentDT.Year, currentDT.Month, currentDT.Day);

                y = Convert.ToDouble(dtCurrentPartTable.Rows[i]["Cost"].ToString());
                dateCostList.Add(x, y);

                //update min/max
                if (currentDT.CompareTo(maxDateRange) > 0)
                {
                    maxDateRange = currentDT;
                }

                if (currentDT.CompareTo(minDateRange) < 0)
                {
                    minDateRange = currentDT;
                }
            }

            //if there is purchase log data then add it to the appropriate list
            if (oPurchaseLotRows != null)
            {
                foreach (DataRow dr in oPurchaseLotRows)
                {
                    //add the X and Y points
                    DateTime currentDT = Convert.ToDateTime(dr["DateTimeReceived"].ToString());
                    x = new XDate(currentDT.Year, currentDT.Month, currentDT.Day);
                    y = Convert.ToDouble(dr["ReceivedCost"].ToString());

                    string sToolTip = "";
                    if (dr["ToolTip"] != System.DBNull.Value)
                    {
                        sToolTip = dr["ToolTip"].ToString();
                    }

                    string sQty = "";
                    if (dr["ReceivedQty"] != System.DBNull.Value)
                    {
                        sQty = dr["ReceivedQty"].ToString();
                    }

                    // Example: quantity "10" and tooltip "A1" give "<date>, $12.5( Recvd: 10 PO
                    // Number: A1 )". With neither value, only the date and cost remain and no
                    // parentheses are added.
                    string sPointTooltip = currentDT.ToShortDateString() + ", $" + y.ToString();
                    if (sQty != "" || sToolTip != "")
                    {
                        sPointTooltip += "(";
                    }

                    if (sQty != "")
                    {
                        sPointTooltip += " Recvd: " + sQty;
                    }

                    if (sToolTip != "")
                    {
                        sPointTooltip += " PO Number: " + sToolTip;
                    }

                    if (sQty != "" || sToolTip != "")
                    {
                        sPointTooltip += " )";
                    }

                    //add the point to the plist
                    purchaseLotList.Add(x, y, sPointTooltip);

                    //update min/max
                    if (currentDT.CompareTo(maxDateRange) > 0)
                    {
                        maxDateRange = currentDT;
                    }

                    if (currentDT.CompareTo(minDateRange) < 0)
                    {
                        minDateRange = currentDT;
                    }
                }
            }

            // If no effective row beats MinValue, the closing point uses a cost of 0.
            DateTime lastStandardCostDate = DateTime.MinValue;
            double lastStandardCost = 0;
            
            bool bFoundFirstCostDateBeforeMinRange = false;
            //add in the list of effectivity rows identifying the standard cost over time
            foreach (DataRow dr in oEffectiveRows)
            {
                DateTime currentDT = Convert.ToDateTime(dr["EffectiveDate"].ToString());
                x = new XDate(currentDT.Year, currentDT.Month, currentDT.Day);
                y = Convert.ToDouble(dr["StandardCost"].ToString());

                // The first effective row is the only one checked (the flag is set at the end of
                // each pass). When it falls after the earliest cost or receipt date, its cost is
                // also plotted at that earliest date so the step line spans the whole chart. For
                // example, with a first effective date of 1 March, a cost of 5.00 and the earliest
                // receipt on 10 January, a point (10 January, 5.00) is added before (1 March,
                // 5.00).
                if (bFoundFirstCostDateBeforeMinRange == false && currentDT.CompareTo(minDateRange) > 0)
                { 
                    //means that there is a rate change that precedes the  first date in the cost history list 
                    //for this part so we need to add that rate in or we'll only have a point out to the 
                    //latest cost date

                    //but don't update the lastStandardCostDate or lastStandardCost - is okay to expect either
                    //of those values to not show where they should if this little section is used.
                    double rangeX = new XDate(minDateRange.Year, minDateRange.Month, minDateRange.Day);
                    standardCostList.Add(rangeX, y);
                }

                //add in the point
                standardCostList.Add(x, y);

                // The newest standard cost is tracked by date, not by row order.
                if (currentDT.CompareTo(lastStandardCostDate) > 0)
                {
                    lastStandardCostDate = currentDT;
                    lastStandardCost = y;
                }

                bFoundFirstCostDateBeforeMinRange = true;
            }

            // A forward-step line ends at its last point. So the newest standard cost is repeated
            // at the latest cost or receipt date to carry the line to the right edge. If the
            // newest effective date is already at or beyond that date, no point is added.
            if (lastStandardCostDate.CompareTo(maxDateRange) < 0)
            {
                //then need to add one last point for purposes of validly drawing a line
                x = new XDate(maxDateRange.Year, maxDateRange.Month, maxDateRange.Day);
                standardCostList.Add(x, lastStandardCost);
            }

            //add the curve and the two bar sets.
            LineItem dataItem = zp.AddCurve("Standard Cost", standardCostList, Color.Red, SymbolType.Circle);
            // ForwardStep holds each standard cost flat until the next effective date, so a cost
            // applies from its effective date onward.
            dataItem.Line.StepType = StepType.ForwardStep;
            dataItem.Symbol.Size = 8;
            dataItem.Symbol.Fill = new Fill(Color.White);
            dataItem.Line.Width = 2;

            // Bars are added after the line, and their labels are what the display option handlers
            // look up.
            BarItem costHistoryItem = zp.AddBar("Cost History", dateCostList, Color.Blue);
            BarItem purchaseHistoryItem = zp.AddBar("Purchase History", purchaseLotList, Color.Green);

            //updates the graph settings
            if (this.optCostHistory.Checked)
            {
                costHistoryItem.IsVisible = true;
                purchaseHistoryItem.IsVisible = false;
            }
            else if (this.optPurchaseHistory.Checked)
            {
                costHistoryItem.IsVisible = false;
                purchaseHistoryItem.IsVisible = true;
            }

            // Set the XAxis to Date type
            zp.XAxis.Type = AxisType.Date;

            // turn on major and minor grids
            zp.YAxis.MajorGrid.IsVisible = true;
            zp.YAxis.MinorGrid.IsVisible = true;

            // recalculate the axis ranges
            zgc.AxisChange();

            //gotta add some extra width to the range, called magic numbers because 
            // these are defaults that seem to work well.  There is a graph setting for this
            //but the cost history graph just didn't respond to it.  Wanted to line up the xvalues withh axis
            zp.XAxis.Scale.Min = new XDate(minDateRange.Year, minDateRange.Month, minDateRange.Day) - 50.0;
            zp.XAxis.Scale.Max = new XDate(maxDateRange.Year, maxDateRange.Month, maxDateRange.Day) + 50;
        }

        #endregion

        private void tsbtnSearch_Click(object sender, EventArgs e)
        {
            //perform a search when all the filter criteria is met
            if (this.CheckFilterCriteria())
            {
                //reset the tab control to blank slate
                List<TabPage> oOldPages = new List<TabPage>();
                foreach (TabPage tp in this.tcItems.TabPages)
                {
                    oOldPages.Add(tp);
                }
                this.tcItems.TabPages.Clear();
                foreach (TabPage tp in oOldPages)
                {
                    tp.Dispose();
                }
                this.tcItems.Visible = false;

                this.SearchForParts();
            }
            else
            {
                MessageBox.Show("Please enter at least one filter before searching.", "Standard Cost", 
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        private void tsbtnPrintPreview_Click(object sender, EventArgs e)
        {
            // The sender's Owner is the per-tab ToolStrip, and its Parent is the tab page that
            // holds the chart.
            TabPage parentTab = (TabPage) (((ToolStripButton) sender).Owner.Parent);
            ZedGraphControl zgc = (ZedGraphControl) parentTab.Controls[0];
            if (zgc != null)
            {
                zgc.DoPrintPreview();
            }
        }

        private void tsbtnCostHistory_Click(object sender, EventArgs e)
        {
            TabPage parentTab = (TabPage)(((ToolStripButton)sender).Owner.Parent);
            // The tab Tag holds the ItemMasterID stored when the tab was built.
            int masterID = (int)parentTab.Tag;

            InventoryItem oItem = new InventoryItem();
            oItem.ItemID = masterID;

            FormCostHistory oFormNew = new FormCostHistory();
            oFormNew.Initialize(oItem,  this.m_oDataAccess);

            oFormNew.ShowDialog();
            oFormNew.Dispose();
        }

        private void tsbtnPrint_Click(object sender, EventArgs e)
        {
            TabPage parentTab = (TabPage)(((ToolStripButton)sender).Owner.Parent);
            ZedGraphControl zgc = (ZedGraphControl)parentTab.Controls[0];
            if (zgc != null)
            {
                zgc.DoPrint();
            }
        }

        private void optCostHistory_CheckedChanged(object sender, EventArgs e)
        {
            if (this.optCostHistory.Checked)
            {
                //show only the cost history bars for all tabs
                foreach (TabPage tp in this.tcItems.TabPages)
                {
                    ZedGraphControl zgc = (ZedGraphControl)tp.Controls[0];
                    GraphPane oPane = zgc.GraphPane;
                    // Curves are looked up by label, so these strings must match the names passed
                    // to AddBar in CreatePartTabAndChart.
                    BarItem costHistoryItem = (BarItem)oPane.CurveList["Cost History"];
                    BarItem purchaseHistoryItem = (BarItem)oPane.CurveList["Purchase History"];
                    costHistoryItem.IsVisible = true;
                    purchaseHistoryItem.IsVisible = false;
                    zgc.Refresh();
                }
            }
        }

        private void optPurchaseHistory_CheckedChanged(object sender, EventArgs e)
        {
            if (this.optPurchaseHistory.Checked)
            {
                //show only the purchase history bars for all tabs
                foreach (TabPage tp in this.tcItems.TabPages)
                {
                    ZedGraphControl zgc = (ZedGraphControl)tp.Controls[0];
                    GraphPane oPane = zgc.GraphPane;
                    BarItem costHistoryItem = (BarItem)oPane.CurveList["Cost History"];
                    BarItem purchaseHistoryItem = (BarItem)oPane.CurveList["Purchase History"];
                    costHistoryItem.IsVisible = false;
                    purchaseHistoryItem.IsVisible = true;
                    zgc.Refresh();
                }
            }
        }

        private void optBoth_CheckedChanged(object sender, EventArgs e)
        {
            if (this.optBoth.Checked)
            {
                //toggle on all the curve lines for all tabs
                foreach (TabPage tp in this.tcItems.TabPages)
                {
                    ZedGraphControl zgc = (ZedGraphControl)tp.Controls[0];
                    GraphPane oPane = zgc.GraphPane;
                    BarItem costHistoryItem = (BarItem)oPane.CurveList["Cost History"];
                    BarItem purchaseHistoryItem = (BarItem)oPane.CurveList["Purchase History"];
                    costHistoryItem.IsVisible = true;
                    purchaseHistoryItem.IsVisible = true;
                    zgc.Refresh();
                }
            }
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The charts and toolbars built at run time sit in the tab pages, not in components.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormStandardCostReport));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.grpDisplayOptions = new System.Windows.Forms.GroupBox();
            this.optBoth = new System.Windows.Forms.RadioButton();
            this.optPurchaseHistory = new System.Windows.Forms.RadioButton();
            this.optCostHistory = new System.Windows.Forms.RadioButton();
            this.lblTo = new System.Windows.Forms.Label();
            this.dtpTo = new System.Windows.Forms.DateTimePicker();
            this.lblFrom = new System.Windows.Forms.Label();
            this.dtpFrom = new System.Windows.Forms.DateTimePicker();
            this.lblCode = new System.Windows.Forms.Label();
            this.txtCode = new System.Windows.Forms.TextBox();
            this.lblCategory = new System.Windows.Forms.Label();
            this.cboCategory = new System.Windows.Forms.ComboBox();
            this.lblGroup = new System.Windows.Forms.Label();
            this.cboGroup = new System.Windows.Forms.ComboBox();
            this.tsSearch = new System.Windows.Forms.ToolStrip();
            this.tsbtnSearch = new System.Windows.Forms.ToolStripButton();
            this.tcItems = new System.Windows.Forms.TabControl();
            this.lblMessage = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.grpDisplayOptions.SuspendLayout();
            this.tsSearch.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.grpDisplayOptions);
            this.splitContainer1.Panel1.Controls.Add(this.lblTo);
            this.splitContainer1.Panel1.Controls.Add(this.dtpTo);
            this.splitContainer1.Panel1.Controls.Add(this.lblFrom);
            this.splitContainer1.Panel1.Controls.Add(this.dtpFrom);
            this.splitContainer1.Panel1.Controls.Add(this.lblCode);
            this.splitContainer1.Panel1.Controls.Add(this.txtCode);
            this.splitContainer1.Panel1.Controls.Add(this.lblCategory);
            this.splitContainer1.Panel1.Controls.Add(this.cboCategory);
            this.splitContainer1.Panel1.Controls.Add(this.lblGroup);
            this.splitContainer1.Panel1.Controls.Add(this.cboGroup);
            this.splitContainer1.Panel1.Controls.Add(this.tsSearch);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.tcItems);
            this.splitContainer1.Panel2.Controls.Add(this.lblMessage);
            this.splitContainer1.Size = new System.Drawing.Size(823, 645);
            this.splitContainer1.SplitterDistance = 209;
            this.splitContainer1.TabIndex = 2;
            // 
            // grpDisplayOptions
            // 
            this.grpDisplayOptions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpDisplayOptions.Controls.Add(this.optBoth);
            this.grpDisplayOptions.Controls.Add(this.optPurchaseHistory);
            this.grpDisplayOptions.Controls.Add(this.optCostHistory);
            this.grpDisplayOptions.Location = new System.Drawing.Point(8, 164);
            this.grpDisplayOptions.Name = "grpDisplayOptions";
            this.grpDisplayOptions.Size = new System.Drawing.Size(196, 92);
            this.grpDisplayOptions.TabIndex = 11;
            this.grpDisplayOptions.TabStop = false;
            this.grpDisplayOptions.Text = "Display Options";
            // 
            // optBoth
            // 
            this.optBoth.AutoSize = true;
            this.optBoth.Checked = true;
            this.optBoth.Location = new System.Drawing.Point(4, 64);
            this.optBoth.Name = "optBoth";
            this.optBoth.Size = new System.Drawing.Size(47, 17);
            this.optBoth.TabIndex = 2;
            this.optBoth.TabStop = true;
            this.optBoth.Text = "Both";
            this.optBoth.UseVisualStyleBackColor = true;
            this.optBoth.CheckedChanged += new System.EventHandler(this.optBoth_CheckedChanged);
            // 
            // optPurchaseHistory
            // 
            this.optPurchaseHistory.AutoSize = true;
            this.optPurchaseHistory.Location = new System.Drawing.Point(4, 40);
            this.optPurchaseHistory.Name = "optPurchaseHistory";
            this.optPurchaseHistory.Size = new System.Drawing.Size(103, 17);
            this.optPurchaseHistory.TabIndex = 1;
            this.optPurchaseHistory.Text = "Purchase history";
            this.optPurchaseHistory.UseVisualStyleBackColor = true;
            this.optPurchaseHistory.CheckedChanged += new System.EventHandler(this.optPurchaseHistory_CheckedChanged);
            // 
            // optCostHistory
            // 
            this.optCostHistory.AutoSize = true;
            this.optCostHistory.Location = new System.Drawing.Point(4, 16);
            this.optCostHistory.Name = "optCostHistory";
            this.optCostHistory.Size = new System.Drawing.Size(79, 17);
            this.optCostHistory.TabIndex = 0;
            this.optCostHistory.Text = "Cost history";
            this.optCostHistory.UseVisualStyleBackColor = true;
            this.optCostHistory.CheckedChanged += new System.EventHandler(this.optCostHistory_CheckedChanged);
            // 
            // lblTo
            // 
            this.lblTo.AutoSize = true;
            this.lblTo.Location = new System.Drawing.Point(12, 140);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new System.Drawing.Size(23, 13);
            this.lblTo.TabIndex = 10;
            this.lblTo.Text = "To:";
            // 
            // dtpTo
            // 
            this.dtpTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dtpTo.Checked = false;
            this.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpTo.Location = new System.Drawing.Point(68, 140);
            this.dtpTo.Name = "dtpTo";
            this.dtpTo.ShowCheckBox = true;
            this.dtpTo.Size = new System.Drawing.Size(135, 20);
            this.dtpTo.TabIndex = 9;
            // 
            // lblFrom
            // 
            this.lblFrom.AutoSize = true;
            this.lblFrom.Location = new System.Drawing.Point(12, 116);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new System.Drawing.Size(33, 13);
            this.lblFrom.TabIndex = 8;
            this.lblFrom.Text = "From:";
            // 
            // dtpFrom
            // 
            this.dtpFrom.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dtpFrom.Checked = false;
            this.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpFrom.Location = new System.Drawing.Point(68, 116);
            this.dtpFrom.Name = "dtpFrom";
            this.dtpFrom.ShowCheckBox = true;
            this.dtpFrom.Size = new System.Drawing.Size(135, 20);
            this.dtpFrom.TabIndex = 7;
            // 
            // lblCode
            // 
            this.lblCode.AutoSize = true;
            this.lblCode.Location = new System.Drawing.Point(12, 92);
            this.lblCode.Name = "lblCode";
            this.lblCode.Size = new System.Drawing.Size(35, 13);
            this.lblCode.TabIndex = 6;
            this.lblCode.Text = "Code:";
            // 
            // txtCode
            // 
            this.txtCode.AcceptsReturn = true;
            this.txtCode.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCode.Location = new System.Drawing.Point(68, 92);
            this.txtCode.Name = "txtCode";
            this.txtCode.Size = new System.Drawing.Size(135, 20);
            this.txtCode.TabIndex = 5;
            // 
            // lblCategory
            // 
            this.lblCategory.AutoSize = true;
            this.lblCategory.Location = new System.Drawing.Point(12, 64);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new System.Drawing.Size(52, 13);
            this.lblCategory.TabIndex = 4;
            this.lblCategory.Text = "Category:";
            // 
            // cboCategory
            // 
            this.cboCategory.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCategory.FormattingEnabled = true;
            this.cboCategory.Location = new System.Drawing.Point(68, 64);
            this.cboCategory.Name = "cboCategory";
            this.cboCategory.Size = new System.Drawing.Size(136, 21);
            this.cboCategory.TabIndex = 3;
            // 
            // lblGroup
            // 
            this.lblGroup.AutoSize = true;
            this.lblGroup.Location = new System.Drawing.Point(12, 36);
            this.lblGroup.Name = "lblGroup";
            this.lblGroup.Size = new System.Drawing.Size(39, 13);
            this.lblGroup.TabIndex = 2;
            this.lblGroup.Text = "Group:";
            // 
            // cboGroup
            // 
            this.cboGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboGroup.FormattingEnabled = true;
            this.cboGroup.Location = new System.Drawing.Point(68, 36);
            this.cboGroup.Name = "cboGroup";
            this.cboGroup.Size = new System.Drawing.Size(136, 21);
            this.cboGroup.TabIndex = 1;
            // 
            // tsSearch
            // 
            this.tsSearch.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsSearch.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnSearch});
            this.tsSearch.Location = new System.Drawing.Point(0, 0);
            this.tsSearch.Name = "tsSearch";
            this.tsSearch.Size = new System.Drawing.Size(209, 25);
            this.tsSearch.TabIndex = 0;
            this.tsSearch.Text = "toolStrip1";
            // 
            // tsbtnSearch
            // 
            this.tsbtnSearch.Image = ZALDETIA.ItemMasterControl.Properties.Resources.XPSearch;
            this.tsbtnSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSearch.Name = "tsbtnSearch";
            this.tsbtnSearch.Size = new System.Drawing.Size(62, 22);
            this.tsbtnSearch.Text = "Search";
            this.tsbtnSearch.Click += new System.EventHandler(this.tsbtnSearch_Click);
            // 
            // tcItems
            // 
            this.tcItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tcItems.Location = new System.Drawing.Point(0, 0);
            this.tcItems.Name = "tcItems";
            this.tcItems.SelectedIndex = 0;
            this.tcItems.Size = new System.Drawing.Size(610, 645);
            this.tcItems.TabIndex = 0;
            this.tcItems.Visible = false;
            // 
            // lblMessage
            // 
            this.lblMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblMessage.Location = new System.Drawing.Point(4, 292);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(604, 23);
            this.lblMessage.TabIndex = 1;
            this.lblMessage.Text = "Please enter filter criteria and click \"Search\" to generate the report";
            this.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // FormStandardCostReport
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(823, 645);
            this.Controls.Add(this.splitContainer1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(831, 679);
            this.Name = "FormStandardCostReport";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Standard Cost";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.grpDisplayOptions.ResumeLayout(false);
            this.grpDisplayOptions.PerformLayout();
            this.tsSearch.ResumeLayout(false);
            this.tsSearch.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
