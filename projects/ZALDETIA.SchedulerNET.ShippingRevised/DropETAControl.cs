/*
 * Searches work-order group drops for a date range and optional shipment numbers, lets the drop
 * number and ETA be edited in a grid, saves them and opens the send dialog. RefreshData loads rows
 * from GetDropETAPerWOG into m_oDataPerWOG, adds helper columns, removes rows outside the shipment
 * filter and groups the rest by shipment and address. The grid binds to that one table, and
 * SetRowVisibility switches between a per-row view and a grouped view that shows one master row
 * per group. Edits go back into the same table and, in the grouped view, are copied to every row
 * of the group. SaveETADataPerWOG writes all rows through SessionValues, and btnFax_Click builds a
 * recipient table with GetClientShippingTable for frmSendETA. Initialize must run before any of
 * this, because every database step reads the configuration it stores.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;

#endregion

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// Lists work-order group drops for a date range, lets staff edit drop numbers and ETAs, saves
    /// them and opens the send dialog. The grouped view shows one row per shipment and delivery
    /// address.
    /// </summary>
    public class DropETAControl : System.Windows.Forms.UserControl
    {
        #region Fields

        /// <summary>
        /// Data access object from Initialize; it supplies the scheduler configuration and is
        /// passed on to frmSendETA.
        /// </summary>
        BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Configuration used for the connection string, the alternate row colour and the report ID
        /// checked before sending; null until Initialize runs.
        /// </summary>
        SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// Application object from Initialize, only passed on to frmSendETA.
        /// </summary>
        ApplicationObject.clsApplicationObject m_clsAppObject;
        /// <summary>
        /// Rows of the last search, bound to dgvETA; null until the first search.
        /// </summary>
        DataTable m_oDataPerWOG;
        /// <summary>
        /// Icon from Initialize, only passed on to frmSendETA.
        /// </summary>
        Icon m_Icon;
        /// <summary>
        /// Backing field for IsDirty.
        /// </summary>
        bool m_IsDirty;
        /// <summary>
        /// Last ETA committed in CellEndEdit; CellBeginEdit fills an empty ETA cell with it, and
        /// RefreshData clears it.
        /// </summary>
        DateTime? m_dtLastDate;

        /// <summary>
        /// These indexes follow the column order given to dgvETA.Columns.AddRange. DROP_NUMBER_COL
        /// is compared with the clicked column index.
        /// </summary>
        const int DROP_NUMBER_COL = 0;
        /// <summary>
        /// The header handler compares e.ColumnIndex, which is the column's place in the Columns
        /// collection and not its DisplayIndex, so a user dragging columns
        /// (AllowUserToOrderColumns) does not shift these values.
        /// </summary>
        const int ETA_COL = 1;
        const int SHIPMENT_NUMBER_COL = 2;
        const int WO_NUMBER_COL = 3;
        const int SO_NUMBER_COL = 4;
        const int LINE_NUMBR_COL = 5;
        const int STATUS_COL = 6;
        const int QTY_COL = 7;
        const int QTY_LOADED_COL = 8;
        const int WINDOW_COUNT_COL = 9;
        const int SHIPPING_NAME_COL = 10;
        const int ADDRESS_ONE_COL = 11;
        const int ADDRESS_TWO_COL = 12;
        const int ADDRESS_THREE_COL = 13;
        const int CITY_COL = 14;
        const int STATE_COL = 15;
        const int SHIP_ZONE_COL = 16;
        const int SHIP_METHOD_COL = 17;

        /// <summary>
        /// Index of the last header clicked since the last refresh, null after RefreshData; a
        /// second click on the same index flips the drop number order.
        /// </summary>
        int? m_iCurrentColumn;
        /// <summary>
        /// Current drop number sort direction; read only when the drop number header is clicked
        /// twice in a row.
        /// </summary>
        bool m_bDropNumberAscendingOrder;

        // Chars used to identify new entry in the cell string for Send ETA form.
        const string QUOTES_COL_DELIMITER = ", ";

        /// <summary>
        /// Serves both as the message of the exception thrown during validation and as the text
        /// shown to the user; RefreshData tells the two failures apart by comparing against it.
        /// </summary>
        const string INVALID_SHMT_MSG = "Invalid Shimpent Number! Please use numeric Shipment Numbers seperated by a comma or space.";

        #endregion

        #region Designer Fields

        /// <summary>
        /// Container that owns the tooltip; Dispose releases it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Bound to m_oDataPerWOG by RefreshData; its columns come only from InitializeComponent.
        /// </summary>
        private System.Windows.Forms.DataGridView dgvETA;
        private System.Windows.Forms.Label lblFrom;
        private System.Windows.Forms.DateTimePicker dtpFrom;
        private System.Windows.Forms.Label lblTo;
        private System.Windows.Forms.DateTimePicker dtpTo;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton btnRefresh;
        /// <summary>
        /// Its Checked state is the grouped-view flag read by SetRowVisibility and CellEndEdit; the
        /// click handler flips it.
        /// </summary>
        private System.Windows.Forms.ToolStripButton btnAlternateView;
        /// <summary>
        /// Save button, wired to btnSave_Click.
        /// </summary>
        private System.Windows.Forms.ToolStripButton toolStripButton1;
        /// <summary>
        /// Send button, wired to btnFax_Click.
        /// </summary>
        private System.Windows.Forms.ToolStripButton toolStripButton2;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGDropNumber;
        private TormeVex.CalendarWithTimeColumn colWOGShippingETA;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGShipmentNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGWONumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGSONumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGLineNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGStatusString;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGQtyLoaded;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGQty;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGWindowCount;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGShippingName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGAddress1;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGAddress2;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGAddress3;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGCity;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGState;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGShipZone;
        private System.Windows.Forms.DataGridViewTextBoxColumn colWOGShipMethod;
        /// <summary>
        /// Holds the shipment numbers RefreshData filters on, split at commas and spaces.
        /// </summary>
        private System.Windows.Forms.TextBox tbShippingId;
        private System.Windows.Forms.Label labelShippingId;
        private System.Windows.Forms.ToolTip toolTipShipmentNumber;

        #endregion

        #region Constructors

        public DropETAControl()
        {
            // Creates dgvETA and the other controls, so it must run before any member touches
            // them.
            InitializeComponent();
            // Columns come only from the designer, so the helper columns added to the table, such
            // as identifiers and totals, stay out of the grid.
            dgvETA.AutoGenerateColumns = false;
        }

        #endregion

        #region Public Methods

        #region Data handling

        /// <summary>
        /// Must run before any search or save, since those read the configuration taken from
        /// dataAccess. The date range defaults to today, 00:00:00 through 23:59:59.
        /// </summary>
        public void Initialize(ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, Icon Icon)
        {
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;
            m_oSchedulerConfig = m_oDataAccess.SchedulerConfiguration;
            m_Icon = Icon;

            // Both bounds take the date part of DateTime.Now; dtpTo ends one second before
            // midnight, so the default range covers the whole day as the stored procedure receives
            // it.
            dtpFrom.Value = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);
            dtpTo.Value = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);

            // hh is the 12-hour clock and tt adds AM or PM; the designer already sets Format to
            // Custom so this pattern takes effect, and dgvETA_CellFormatting uses the same pattern
            // for the ETA column.
            dtpFrom.CustomFormat = "MM/dd/yyyy hh:mm tt";
            dtpTo.CustomFormat = "MM/dd/yyyy hh:mm tt";

            // Only the alternating rows get the configured colour; other rows keep the grid's
            // default cell style.
            dgvETA.AlternatingRowsDefaultCellStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;
        }

        /// <summary>
        /// Builds the recipient list for the send dialog: one row per client, address and email/fax
        /// pair. It uses the same address rule as the grouping in RefreshData, keyed by client
        /// instead of shipment. Each row lists its sales orders joined with QUOTES_COL_DELIMITER,
        /// without repeats; orders 100, 101, 100 give "100, 101". It makes one database lookup per
        /// row in m_oDataPerWOG.
        /// </summary>
        private DataTable GetClientShippingTable()
        {
            // Columns added without a type hold strings; only the two flags are made Boolean.
            DataTable dtClientShipping = new DataTable();
            bool bCreate = true;
            dtClientShipping.Columns.Add("ClientID");
            dtClientShipping.Columns.Add("ClientName");
            dtClientShipping.Columns.Add("chkEmail");
            dtClientShipping.Columns["chkEmail"].DataType = Type.GetType("System.Boolean");
            dtClientShipping.Columns.Add("EmailAddress");
            dtClientShipping.Columns.Add("chkFax");
            dtClientShipping.Columns["chkFax"].DataType = Type.GetType("System.Boolean");
            dtClientShipping.Columns.Add("FaxNumber");
            dtClientShipping.Columns.Add("Address1");
            dtClientShipping.Columns.Add("Address2");
            dtClientShipping.Columns.Add("Address3");
            dtClientShipping.Columns.Add("City");
            dtClientShipping.Columns.Add("State");
            dtClientShipping.Columns.Add("ClientShippingID");
            dtClientShipping.Columns.Add("AddressOverride");
            dtClientShipping.Columns.Add("SalesOrders");


            // Every row of m_oDataPerWOG is read, including rows hidden in the grouped view, so
            // the list follows the loaded rows and not what is visible. The table must exist,
            // which btnFax_Click ensures by returning when the grid has no rows.
            foreach (DataRow dr in m_oDataPerWOG.Rows)
            {
                // Reset for each source row, so a row creates a recipient unless it merges into an
                // existing one below.
                bCreate = true;
                // The email and fax come from the row's quote shipping ID; the lookup runs for
                // every row, before any match is tried.
                DataRow drShipping = GetShippingEmailFax(Convert.ToString(dr["WOGQuoteShippingID"]));
                // No break follows a match, so a row whose client, address and contact match two
                // recipient rows adds its order to each of them.
                foreach (DataRow dr2 in dtClientShipping.Rows)
                {
                    if (Convert.ToString(dr["WOGClientID"]) == Convert.ToString(dr2["ClientID"]))
                    {
                        // Same address means either all five address fields are equal, or neither
                        // row has AddressOverride "1" and both share ClientShippingID. Example:
                        // two rows with the same ClientShippingID but different Address2 text
                        // still match when neither is overridden.
                        if ((Convert.ToString(dr["WOGAddress1"]) == Convert.ToString(dr2["Address1"]) &&
                            Convert.ToString(dr["WOGAddress2"]) == Convert.ToString(dr2["Address2"]) &&
                            Convert.ToString(dr["WOGAddress3"]) == Convert.ToString(dr2["Address3"]) &&
                            Convert.ToString(dr["WOGCity"]) == Convert.ToString(dr2["City"]) &&
                            Convert.ToString(dr["WOGState"]) == Convert.ToString(dr2["State"])) ||
                            (Convert.ToString(dr["WOGAddressOverride"]) != "1" &&
                            Convert.ToString(dr2["AddressOverride"]) != "1" &&
                            Convert.ToString(dr["WOGClientShippingID"]) == Convert.ToString(dr2["ClientShippingID"])))
                        {
                            // Same client and address with a different email or fax makes its own
                            // recipient row.
                            if (Convert.ToString(drShipping["Email"]) == Convert.ToString(dr2["EmailAddress"]) &&
                                Convert.ToString(drShipping["Fax"]) == Convert.ToString(dr2["FaxNumber"]))
                            {
                                // append the sales orders for this WO group if already exists in the set.
                                string sOrders = Convert.ToString(dr2["SalesOrders"]);
                                if (!String.IsNullOrEmpty(sOrders))
                                {
                                    // Splitting at QUOTES_COL_DELIMITER turns "100, 101" back into
                                    // 100 and 101 for the repeat check.
                                    List<string> orders = new List<string>(sOrders.Split(new string[] { QUOTES_COL_DELIMITER },
                                                                                    StringSplitOptions.RemoveEmptyEntries));
                                    if (!orders.Contains(Convert.ToString(dr["WOGSONumber"])))
                                    {
                                        dr2["SalesOrders"] = dr2["SalesOrders"]?.ToString() + QUOTES_COL_DELIMITER +
                                                                                            Convert.ToString(dr["WOGSONumber"]);
                                    }
                                }
                                else // else set it to the latest if none exists.
                                {
                                    dr2["SalesOrders"] = Convert.ToString(dr["WOGSONumber"]);
                                }
                                // Marks the row as merged so no new recipient is created; the scan
                                // still goes on over the remaining recipients.
                                bCreate = false;
                            }

                        }
                    }
                }

                if (bCreate)
                {
                    // A new recipient keeps this row's address, ClientShippingID and override
                    // flag, and later rows are compared against these values.
                    DataRow drNewRow = dtClientShipping.NewRow();
                    drNewRow["ClientID"] = Convert.ToString(dr["WOGClientID"]);
                    drNewRow["ClientName"] = Convert.ToString(drShipping["ClientName"]);
                    // Email starts selected; the fax flag is left unset.
                    drNewRow["chkEmail"] = true;
                    drNewRow["EmailAddress"] = Convert.ToString(drShipping["Email"]);
                    drNewRow["FaxNumber"] = Convert.ToString(drShipping["Fax"]);
                    drNewRow["Address1"] = Convert.ToString(dr["WOGAddress1"]);
                    drNewRow["Address2"] = Convert.ToString(dr["WOGAddress2"]);
                    drNewRow["Address3"] = Convert.ToString(dr["WOGAddress3"]);
                    drNewRow["City"] = Convert.ToString(dr["WOGCity"]);
                    drNewRow["State"] = Convert.ToString(dr["WOGState"]);
                    drNewRow["ClientShippingID"] = Convert.ToString(dr["WOGClientShippingID"]);
                    drNewRow["AddressOverride"] = Convert.ToString(dr["WOGAddressOverride"]);
                    drNewRow["SalesOrders"] = Convert.ToString(dr["WOGSONumber"]);
                    dtClientShipping.Rows.Add(drNewRow);
                }
            }
            return dtClientShipping;
        }

        private DataRow GetShippingEmailFax(string sQuoteShippingID)
        {
            // Fill adds the ShipEmailFax table only when the query succeeds.
            DataSet OutPut = new DataSet();
            SqlConnection SQLConn = null;
            // The connection opens before the try, so a failure to open is not caught here and
            // reaches the caller.
            SQLConn = GetFENMEROConn();//Get connection to fenmero db
            try
            {
                SqlCommand SQLCmd = new SqlCommand("GetClientEmailFaxByAddressAndID", SQLConn);
                SQLCmd.CommandType = CommandType.StoredProcedure;
                SQLCmd.Parameters.Add("@QuoteShipID", SqlDbType.VarChar);
                // The ID goes in as text, matching the Convert.ToString value
                // GetClientShippingTable passes.
                SQLCmd.Parameters["@QuoteShipID"].Value = sQuoteShippingID;
                SqlDataAdapter SQLda = new SqlDataAdapter(SQLCmd);
                SQLda.Fill(OutPut, "ShipEmailFax");
            }
            catch (Exception exc_error)
            {
                // Each failed lookup shows its own modal error box, and GetClientShippingTable
                // calls this once per loaded row.
                ErrorHandler ErrBox = new ErrorHandler(exc_error);
                ErrBox.ShowDialog();
                ErrBox.Dispose();
                // When Fill failed before adding the table, an empty table with the three columns
                // callers read is added, so the code after the finally still finds it.
                if (OutPut.Tables["ShipEmailFax"] == null)
                {
                    DataTable dtEmpty = OutPut.Tables.Add("ShipEmailFax");
                    dtEmpty.Columns.Add("ClientName");
                    dtEmpty.Columns.Add("Email");
                    dtEmpty.Columns.Add("Fax");
                }
            }
            finally
            {
                if (SQLConn != null)
                {
                    SQLConn.Close();
                    SQLConn.Dispose();
                    SQLConn = null;
                }
            }
            // When the lookup returns no row, a blank row of the same table is returned, so
            // callers read empty text for client name, email and fax.
            DataRow row = OutPut.Tables["ShipEmailFax"].NewRow();
            if (OutPut.Tables["ShipEmailFax"].Rows.Count > 0)
            {
                // Only the first row is used when the procedure returns several.
                row = OutPut.Tables["ShipEmailFax"].Rows[0];
            }
            return row;
        }

        /// <summary>
        /// Saves in two steps that share one GUID. Every row's drop number and ETA goes into
        /// SessionValues under that GUID, then SaveDropETAPerWOG applies the rows of that session.
        /// All loaded rows are sent, edited or not.
        /// </summary>
        public void SaveETADataPerWOG()
        {
            SqlConnection SQLConn = null;
            List<SqlCommand> inserts = new List<SqlCommand>();

            // The connection opens before any command is built and is closed in the finally; a
            // failure to open is not caught by this method.
            SQLConn = GetFENMEROConn();

            // Guid to be used with both SQL statements - as sessionID
            Guid g = Guid.NewGuid();

            // Commands are built for every row before any of them runs, so a value that fails to
            // convert stops the save before anything is written.
            foreach (DataRow row in m_oDataPerWOG.Rows)
            {
                // Get the quote order detail id
                string sQuoteOrderDetailID = Convert.ToString(row["WOGWorkOrderGroupID"]);
                int? DropNumber = null;

                // RefreshData and CellEndEdit leave this field as an integer or DBNull, so
                // Convert.ToInt32 receives digits here.
                if (row["WOGDropNumber"] != DBNull.Value && row["WOGDropNumber"].ToString() != string.Empty)
                {
                    DropNumber = Convert.ToInt32(row["WOGDropNumber"]);
                }

                SqlCommand SQLCmdInsert = new SqlCommand(
                    "INSERT INTO SessionValues (SessionID, GenericGUID, IntValue, DateTimeValue) VALUES(@SessionID, @GenericGUID, @IntValue, @DateTimeValue)",
                    SQLConn);
                SQLCmdInsert.Parameters.AddWithValue("@SessionID", g.ToString());
                SQLCmdInsert.Parameters.AddWithValue("@GenericGUID", sQuoteOrderDetailID);
                // An empty drop number is sent as 0, which RefreshData reads back as empty.
                SQLCmdInsert.Parameters.AddWithValue("@IntValue", DropNumber.HasValue ? DropNumber.Value : 0);

                // Convert.ToDateTime accepts either a DateTime already in the cell or text a date
                // parse can read.
                if (row["WOGShippingETA"] != DBNull.Value && row["WOGShippingETA"].ToString() != string.Empty)
                {
                    DateTime ETA = Convert.ToDateTime(row["WOGShippingETA"]);
                    SQLCmdInsert.Parameters.AddWithValue("@DateTimeValue", ETA);
                }
                else
                {
                    // An empty ETA is sent as NULL.
                    SQLCmdInsert.Parameters.AddWithValue("@DateTimeValue", DBNull.Value);
                }
                inserts.Add(SQLCmdInsert);
            }

            try
            {
                // First insert all the drop# and ETA values into
                // the SessionValues table.
                foreach (SqlCommand SQLCmdInsert in inserts)
                {
                    // If any insert throws, the later inserts and the stored procedure are skipped
                    // and IsDirty stays true.
                    SQLCmdInsert.ExecuteNonQuery();
                }

                // Then execute the sproc to actually update
                // the fields that need to be updated
                SqlCommand SQLCmd = new SqlCommand("SaveDropETAPerWOG", SQLConn);

                SQLCmd.CommandType = CommandType.StoredProcedure;
                // The procedure receives the GUID as a uniqueidentifier, while the inserts sent
                // its text form.
                SQLCmd.Parameters.Add("@SessionID", SqlDbType.UniqueIdentifier);
                SQLCmd.Parameters["@SessionID"].Value = g;

                SQLCmd.ExecuteNonQuery();
                // Cleared only after both steps ran without an exception.
                IsDirty = false;
            }
            catch (Exception exc_error)
            {
                // Errors are shown here and are not passed on to the caller.
                ErrorHandler ErrBox = new ErrorHandler(exc_error); ErrBox.ShowDialog(); ErrBox.Dispose();
            }
            finally
            {
                if (SQLConn != null)
                {
                    SQLConn.Close();
                    SQLConn.Dispose();
                    SQLConn = null;
                }
            }
        }

        /// <summary>
        /// Returns an open connection; the caller owns it and must close it.
        /// </summary>
        private SqlConnection GetFENMEROConn()
        {
            // Every caller shown releases the result in a finally or using block.
            SqlConnection tmpConn = new SqlConnection();
            tmpConn.ConnectionString = m_oSchedulerConfig.FENMEROConnectionString;
            // Open runs here, so callers get a live connection; m_oSchedulerConfig must already be
            // set by Initialize.
            tmpConn.Open();
            return tmpConn;
        }

        private void btnRefresh_Click(object sender, EventArgs e)
        {
            RefreshData();
        }

        private void RefreshData()
        {
            // The outer finally resets the cursor on every path, including the early returns.
            Cursor.Current = Cursors.WaitCursor;

            // The remembered ETA and header click are reset before the query, even when the search
            // then fails.
            m_dtLastDate = null;
            m_iCurrentColumn = null;

            try
            {
                DataSet OutPut = new DataSet();

                // Store the shipment numbers
                List<int> shipmentNumbers = new List<int>();

                // The using blocks release the connection and command on every path, the early
                // returns included.
                using (SqlConnection SQLConn = GetFENMEROConn())
                {
                    using (SqlCommand SQLCmd = new SqlCommand("GetDropETAPerWOG", SQLConn))
                    {
                        try
                        {
                            SQLCmd.CommandType = CommandType.StoredProcedure;
                            SQLCmd.Parameters.Add("@StartDate", SqlDbType.DateTime);
                            // The picker values go in exactly, time part included; with the
                            // defaults from Initialize the range ends at 23:59:59.
                            SQLCmd.Parameters["@StartDate"].Value = dtpFrom.Value;
                            SQLCmd.Parameters.Add("@EndDate", SqlDbType.DateTime);
                            SQLCmd.Parameters["@EndDate"].Value = dtpTo.Value;

                            // Split the shipment numbers
                            try
                            {
                                // Any token that is not a positive integer rejects the whole
                                // entry, e.g. "2014 abc" or "0". The return leaves RefreshData
                                // before the grid is rebound, so the previous results stay on
                                // screen. Empty text means no filter.
                                int shipmentNumber;

                                // Split at spaces or commas. Ex; 2014, 2015, 2016 or 2014 2015 2016
                                foreach (string number in tbShippingId.Text.Split(new char[] { ',', ' ' }, StringSplitOptions.RemoveEmptyEntries))
                                {
                                    // Check if the string is a positive number.
                                    // If an above condtion is not met, clear the list
                                    // and throw an exception so that a message can be shown to user.
                                    if (int.TryParse(number, out shipmentNumber) && shipmentNumber > 0)
                                    {
                                        // Duplicates are kept; Contains below gives the same
                                        // result either way.
                                        shipmentNumbers.Add(shipmentNumber);
                                    }
                                    else
                                    {
                                        shipmentNumbers.Clear();
                                        // Any other exception raised in this block goes to the
                                        // outer catch, which shows it and returns.
                                        throw new Exception(INVALID_SHMT_MSG);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // The validation failure is recognised by its message text, so
                                // INVALID_SHMT_MSG must differ from any message another failure
                                // could carry.
                                if (ex.Message == INVALID_SHMT_MSG)
                                {
                                    //Respective error message along with caption passed in show method
                                    MessageBox.Show(
                                            INVALID_SHMT_MSG,
                                            "Validation Error", 
                                            MessageBoxButtons.OK, 
                                            MessageBoxIcon.Exclamation);

                                    //Stopping further execution of the code in try block
                                    return;
                                }
                                else
                                {
                                    // Rethrow any other exception
                                    throw ex;
                                }
                            }

                            // Fill runs only when the shipment text passed validation.
                            SqlDataAdapter SQLda = new SqlDataAdapter(SQLCmd);
                            SQLda.Fill(OutPut, "GetDropETA");
                        }
                        catch (Exception exc_error)
                        {
                            ErrorHandler ErrBox = new ErrorHandler(exc_error);
                            ErrBox.ShowDialog();
                            ErrBox.Dispose();
                            // Returning here leaves the grid bound to the previous table, and the
                            // outer finally restores the cursor.
                            return;
                        }
                    }
                }

                // WOGWONumbers holds a group's space-joined WO numbers, and WOGDropNumberInt holds
                // an integer copy of the drop number for sorting.
                m_oDataPerWOG = OutPut.Tables["GetDropETA"];
                // WOGStatusString is added without a type and so holds strings; the other helper
                // columns are typed.
                m_oDataPerWOG.Columns.Add("WOGStatusString");
                m_oDataPerWOG.Columns.Add("WOGWONumbers", typeof(string));
                m_oDataPerWOG.Columns.Add("WOGTotalQtyLoaded", typeof(int));	//Sum of the quantity loaded in the group
                m_oDataPerWOG.Columns.Add("WOGTotalQty", typeof(int));			//Sum of the quantity in the group
                m_oDataPerWOG.Columns.Add("WOGTotalWindowCount", typeof(int));	//Sum of the window count in the group
                m_oDataPerWOG.Columns.Add("WOGIdentifier", typeof(int));		//Unique identifier for each row (used for the filtering)
                m_oDataPerWOG.Columns.Add("WOGMasterIdentifier", typeof(int));	//The identifier of one of the lines in the group. This identifier is the same for each line in the group. (used for the filtering)
                m_oDataPerWOG.Columns.Add("WOGDropNumberInt", typeof(int));

                // Create distance between composite lines (used for the WOGMasterIdentifier)
                int i = 1;
                // Rows failing the shipment filter are collected here and removed after the loop.
                List<DataRow> wrongROws = new List<DataRow>();
                // With no shipment numbers every row is kept; otherwise only rows whose
                // WOGShipmentNumber is in the list are kept.
                foreach (DataRow row in m_oDataPerWOG.Rows)
                {
                    // Do not hide this row if any of the shipment numbers match.
                    if (shipmentNumbers.Count > 0 && !shipmentNumbers.Contains(Convert.ToInt32(row["WOGShipmentNumber"])))
                    {
                        wrongROws.Add(row);
                        continue;
                    }

                    // Identifiers go only to rows that pass the shipment filter, counting from 1.
                    // Grouping and visibility compare these numbers, so they must stay unique
                    // among kept rows.
                    row["WOGIdentifier"] = i++;

                    // A stored drop number of 0 means no drop, and the save writes 0 for an empty
                    // drop, so both ends must agree. Zero or non-numeric values are cleared and
                    // get -1 in WOGDropNumberInt, which puts empty drops first in an ascending
                    // sort.
                    if (row["WOGDropNumber"].ToString() == "0")
                    {
                        row["WOGDropNumber"] = DBNull.Value;
                    }
                    if (row["WOGDropNumber"] != DBNull.Value)
                    {
                        int dropNumberInt = 0;
                        // Example: "12" gives 12; "abc" fails TryParse, leaves 0 and is cleared. A
                        // stored -3 passes this test and is kept here, whereas CellEndEdit keeps
                        // only positive values.
                        int.TryParse(row["WOGDropNumber"].ToString(), out dropNumberInt);
                        if (dropNumberInt != 0)
                        {
                            row["WOGDropNumberInt"] = dropNumberInt;
                        }
                        else
                        {
                            row["WOGDropNumberInt"] = -1;
                            row["WOGDropNumber"] = DBNull.Value;
                        }
                    }
                    else
                    {
                        row["WOGDropNumberInt"] = -1;
                        row["WOGDropNumber"] = DBNull.Value;
                    }

                    // Keeps only the text before the first space, e.g. "1234 A" becomes "1234".
                    // Grouped rows join WO numbers with spaces, so each entry in that list stays a
                    // single word.
                    string sWOqty = Convert.ToString(row["WOGWONumber"]);
                    if (sWOqty.IndexOf (" ") >= 0)
                    {
                        row["WOGWONumber"] = sWOqty.Substring (0, sWOqty.IndexOf (" "));
                    }
                    // Shows the ScheduledStatus name. A number with no matching member shows as
                    // its digits.
                    row["WOGStatusString"] = Convert.ToString ((ScheduledStatus)Convert.ToInt32 (row["WOGStatus"]));

                }

                // Filtered rows are removed after the loop because the row collection cannot
                // change while foreach walks it.
                foreach (DataRow row in wrongROws)
                {
                    // After removal the table holds only kept rows, so the grouping loop below
                    // indexes them from 0.
                    m_oDataPerWOG.Rows.Remove(row);
                }

                // Automatic mode lets each header click sort the grid; for the drop number column,
                // dgvETA_ColumnHeaderMouseClick also sets DefaultView.Sort to WOGDropNumberInt.
                foreach (DataGridViewColumn column in dgvETA.Columns)
                {
                    column.SortMode = DataGridViewColumnSortMode.Automatic;
                }

                // Each kept row is compared with every earlier row, so the work grows with the
                // square of the row count. The first earlier row that matches receives this row's
                // WO number and quantities.
                for (int rowCount = 0; rowCount < m_oDataPerWOG.Rows.Count; rowCount++)
                {
                    bool createNewGroup = true;
                    DataRow rowToTest = m_oDataPerWOG.Rows[rowCount];
                    for (int previousRow = 0; previousRow < rowCount; previousRow++)
                    {
                        DataRow previousRowTable = m_oDataPerWOG.Rows[previousRow];
                        // Rows group only within the same WOGShipmentID.
                        if (Convert.ToString(rowToTest["WOGShipmentID"]) == Convert.ToString(previousRowTable["WOGShipmentID"]))
                        {
                            // Same address rule as GetClientShippingTable: all five fields equal,
                            // or neither row overridden and the same WOGClientShippingID.
                            if ((Convert.ToString(rowToTest["WOGAddress1"]) == Convert.ToString(previousRowTable["WOGAddress1"])
                                && Convert.ToString(rowToTest["WOGAddress2"]) == Convert.ToString(previousRowTable["WOGAddress2"])
                                && Convert.ToString(rowToTest["WOGAddress3"]) == Convert.ToString(previousRowTable["WOGAddress3"])
                                && Convert.ToString(rowToTest["WOGCity"]) == Convert.ToString(previousRowTable["WOGCity"])
                                && Convert.ToString(rowToTest["WOGState"]) == Convert.ToString(previousRowTable["WOGState"]))
                                || (Convert.ToString(rowToTest["WOGAddressOverride"]) != "1"
                                && Convert.ToString(previousRowTable["WOGAddressOverride"]) != "1"
                                && Convert.ToString(rowToTest["WOGClientShippingID"]) == Convert.ToString(previousRowTable["WOGClientShippingID"])))
                            {
                                createNewGroup = false;
                                // The row points at the matched row's identifier, which
                                // SetRowVisibility and CellEndEdit use to find the group.
                                rowToTest["WOGMasterIdentifier"] = previousRowTable["WOGIdentifier"];
                                // Example: an earlier WOGWONumbers of "1001" and this row's "1002"
                                // give "1001 1002".
                                previousRowTable["WOGWONumbers"] = previousRowTable["WOGWONumbers"]?.ToString() + " " + rowToTest["WOGWONumber"]?.ToString();
                                // Missing values count as 0. Example: an earlier total of 5 loaded
                                // and this row's 3 give 8.
                                int QtyLoaded = 0;
                                if (rowToTest["WOGQtyLoaded"] != DBNull.Value)
                                {
                                    QtyLoaded = QtyLoaded + Convert.ToInt32(rowToTest["WOGQtyLoaded"]);
                                }
                                if (previousRowTable["WOGTotalQtyLoaded"] != DBNull.Value)
                                {
                                    QtyLoaded = QtyLoaded + Convert.ToInt32(previousRowTable["WOGTotalQtyLoaded"]);
                                }
                                previousRowTable["WOGTotalQtyLoaded"] = QtyLoaded;

                                int Qty = 0;
                                if (rowToTest["WOGQty"] != DBNull.Value)
                                {
                                    Qty = Qty + Convert.ToInt32(rowToTest["WOGQty"]);
                                }
                                if (previousRowTable["WOGTotalQty"] != DBNull.Value)
                                {
                                    Qty = Qty + Convert.ToInt32(previousRowTable["WOGTotalQty"]);
                                }
                                previousRowTable["WOGTotalQty"] = Qty;

                                int WindowCount = 0;
                                if (rowToTest["WOGWindowCount"] != DBNull.Value)
                                {
                                    WindowCount = WindowCount + Convert.ToInt32(rowToTest["WOGWindowCount"]);
                                }
                                if (previousRowTable["WOGTotalWindowCount"] != DBNull.Value)
                                {
                                    WindowCount = WindowCount + Convert.ToInt32(previousRowTable["WOGTotalWindowCount"]);
                                }
                                previousRowTable["WOGTotalWindowCount"] = WindowCount;
                                // Stops at the first match so the row joins one group only.
                                break;
                            }
                        }
                    }
                    // A row with no earlier match starts its own group, so its totals start from
                    // its own values and it is its own master.
                    if (createNewGroup)
                    {
                        // DBNull values are copied as they are; the merge above treats them as 0.
                        rowToTest["WOGWONumbers"] = rowToTest["WOGWONumber"];
                        rowToTest["WOGTotalQtyLoaded"] = rowToTest["WOGQtyLoaded"];
                        rowToTest["WOGTotalQty"] = rowToTest["WOGQty"];
                        rowToTest["WOGTotalWindowCount"] = rowToTest["WOGWindowCount"];
                        rowToTest["WOGMasterIdentifier"] = rowToTest["WOGIdentifier"];
                    }
                }

                // Binding replaces the previous table; SetRowVisibility then applies the current
                // view to the new rows.
                dgvETA.DataSource = m_oDataPerWOG;
                SetRowVisibility();
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        #endregion

        #region Widget event handling

        private void chkAlternateView_CheckedChanged(object sender, EventArgs e)
        {
            // This guard also means SetRowVisibility never runs from here before a table is bound.
            if (dgvETA.Rows.Count == 0)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            // The pending edit is committed before the toggle because CellEndEdit copies values to
            // group members only while the grouped view is on.
            FinalizeCurrentEdit();

            // The button does not check itself on click, so its state is flipped here. With no
            // rows the click does nothing and the view stays as it was.
            btnAlternateView.Checked = !btnAlternateView.Checked; // toggle.
            SetRowVisibility();

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Runs after binding, on each toggle and after each sort; dgvETA.DataSource must already
        /// be set for the BindingContext lookup.
        /// </summary>
        private void SetRowVisibility()
        {
            bool IsChecked = btnAlternateView.Checked;

            // Binding is suspended while rows are hidden because the grid refuses to hide the row
            // at the currency manager's current position.
            CurrencyManager cm = (CurrencyManager)BindingContext[dgvETA.DataSource];
            cm.SuspendBinding();

            // The grouped view rebinds the WO number and count columns to the group totals and
            // shows only rows whose identifier equals their master identifier. The plain view
            // shows every row with its own values.
            string binding = IsChecked ? "WOGWONumbers" : "WOGWONumber";
            // Each column is rebound only when its property differs from the wanted one.
            if (binding != colWOGWONumber.DataPropertyName)
            {
                colWOGWONumber.DataPropertyName = binding;
            }
            binding = IsChecked ? "WOGTotalQty" : "WOGQty";
            if (binding != colWOGQty.DataPropertyName)
            {
                colWOGQty.DataPropertyName = binding;
            }
            binding = IsChecked ? "WOGTotalQtyLoaded" : "WOGQtyLoaded";
            if (binding != colWOGQtyLoaded.DataPropertyName)
            {
                colWOGQtyLoaded.DataPropertyName = binding;
            }
            binding = IsChecked ? "WOGTotalWindowCount" : "WOGWindowCount";
            if (binding != colWOGWindowCount.DataPropertyName)
            {
                colWOGWindowCount.DataPropertyName = binding;
            }

            foreach (DataGridViewRow oRow in dgvETA.Rows)
            {
                bool bDisplay;
                if (IsChecked)
                {
                    // Visibility is decided from the bound DataRow, so it follows the row through
                    // any sort.
                    DataRow oDataRow = ((DataRowView)oRow.DataBoundItem).Row;
                    bDisplay = Convert.ToInt32(oDataRow["WOGIdentifier"]) == Convert.ToInt32(oDataRow["WOGMasterIdentifier"]);
                }
                else
                {
                    bDisplay = true;
                }

                oRow.Visible = bDisplay;
            }
            // Resuming after all rows are set lets the currency manager track the position again.
            cm.ResumeBinding();
        }

        private void dgvETA_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // EditOnEnter starts an edit whenever a cell gets focus, so this check runs on every
            // cell the user enters.
            DataGridViewColumn oColumn = dgvETA.Columns[e.ColumnIndex];
            // Only the drop number and ETA columns can be edited. The empty drop number branch
            // lets that edit go ahead unchanged.
            if (oColumn == colWOGDropNumber)
            {
            }
            else if (oColumn == colWOGShippingETA)
            {
                DataGridViewRow oRow = dgvETA.Rows[e.RowIndex];
                object oValue = oRow.Cells[e.ColumnIndex].Value;
                // m_dtLastDate is cleared on each refresh, so the first empty ETA edited after a
                // search opens at the current time.
                if ((oValue == DBNull.Value) || (oValue == null))
                {
                    // apply the last used date to a null
                    oRow.Cells[e.ColumnIndex].Value = m_dtLastDate.HasValue ? m_dtLastDate.Value : DateTime.Now;
                }
            }
            else
            {
                // Any other column, read-only or not, never enters edit mode.
                e.Cancel = true;
            }
        }

        private void dgvETA_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            DataGridViewColumn oColumn = dgvETA.Columns[e.ColumnIndex];
            if (oColumn == colWOGDropNumber || oColumn == colWOGShippingETA)
            {
                object oValue = null;

                // The committed cell value is what the cascade copies, unchanged, to the other
                // rows.
                oValue = dgvETA.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;

                // cascade down if checked
                if (btnAlternateView.Checked)
                {
                    // sColumn names the DataRow field behind the edited column, since the cascade
                    // writes DataRows directly.
                    string sColumn = null;
                    if (oColumn == colWOGDropNumber)
                    {
                        sColumn = "WOGDropNumber";
                    }
                    else if (oColumn == colWOGShippingETA)
                    {
                        sColumn = "WOGShippingETA";
                    }

                    // In the grouped view only master rows are visible, so an edit there is copied
                    // to every row whose WOGMasterIdentifier equals this row's identifier. In the
                    // plain view the edit stays on its own row.
                    DataRow oMasterRow = ((DataRowView)dgvETA.Rows[e.RowIndex].DataBoundItem).Row;
                    // In the grouped view the visible row is a master, so its own identifier is
                    // the value its group members carry as WOGMasterIdentifier.
                    int MasterIdentifier = Convert.ToInt32(oMasterRow["WOGIdentifier"]);

                    foreach (DataRow oRow in m_oDataPerWOG.Rows)
                    {
                        // Equals compares references here, so the edited row itself is skipped and
                        // only the other rows of its group are written.
                        if (!Equals(oMasterRow, oRow) && Convert.ToInt32(oRow["WOGMasterIdentifier"]) == MasterIdentifier)
                        {
                            oRow[sColumn] = oValue;
                        }
                    }
                }

                if (oColumn == colWOGDropNumber)
                {
                    // Every row is rechecked because the cascade may have changed several of them.
                    // Only positive drop numbers are kept; anything else is cleared and its sort
                    // copy set to -1.
                    foreach (DataRow dr in m_oDataPerWOG.Rows)
                    {
                        if (dr["WOGDropNumber"] != DBNull.Value)
                        {
                            // Example: "7" is kept with 7 as its sort copy; "-2" or "x" is cleared
                            // and sorts as -1.
                            int dropNumberInt = 0;
                            int.TryParse(dr["WOGDropNumber"].ToString(), out dropNumberInt);
                            if (dropNumberInt > 0)
                            {
                                dr["WOGDropNumberInt"] = dropNumberInt;
                            }
                            else
                            {
                                dr["WOGDropNumberInt"] = -1;
                                dr["WOGDropNumber"] = DBNull.Value;
                            }
                        }
                        else
                        {
                            dr["WOGDropNumberInt"] = -1;
                            dr["WOGDropNumber"] = DBNull.Value;
                        }
                    }
                }
                else if (oColumn == colWOGShippingETA)
                {
                    // Remembers the latest ETA so the next empty ETA cell opens with it.
                    if (oValue != null && oValue != DBNull.Value)
                    {
                        m_dtLastDate = ((DateTime)oValue);
                    }
                }
                IsDirty = true; // flags last edit
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // With no rows there is nothing to save; this also keeps SaveETADataPerWOG from
            // reading a table that was never loaded.
            if (dgvETA.Rows.Count == 0)
            {
                return;
            }

            // Commits the cell still being edited so its value is part of the save.
            FinalizeCurrentEdit();
            Cursor.Current = Cursors.WaitCursor;
           
            // IsDirty tells afterwards whether the save completed.
            SaveETADataPerWOG();
            
            Cursor.Current = Cursors.Default;
        }
        #endregion

        #region Widget event handling

        private void btnFax_Click(object sender, EventArgs e)
        {
            // Same guard as Save: with no rows there is no table for GetClientShippingTable to
            // read.
            if (dgvETA.Rows.Count == 0)
            {
                return;
            }

            // Edits are committed first so the recipient list and the dialog see the current drop
            // numbers and ETAs.
            FinalizeCurrentEdit();
            // Sending needs a configured report; the client list is built only when one is set.
            if (m_oSchedulerConfig.ShippingETAEmailFaxReportID.Length < 1)
            {
                MessageBox.Show("A report must be configured in order to send E-mail or fax messages for the shipping ETA", "Shipping", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            else
            {
                // The dialog gets both the recipient table and the full row table, rows hidden by
                // the grouped view included.
                frmSendETA dlgSendETA = new frmSendETA(GetClientShippingTable(), m_oDataAccess, m_oDataPerWOG, m_clsAppObject, m_Icon);
                dlgSendETA.ShowDialog();
            }
        }

        #endregion

        #region Cell Event handling

        /// <summary>
        /// Clearing the current cell also leaves the current row, which pushes the edited value
        /// into the bound DataRow before it is read.
        /// </summary>
        private void FinalizeCurrentEdit()
        {
            // EndEdit commits the editor's value and raises CellEndEdit, so the cascade and drop
            // number cleanup run before the caller goes on.
            dgvETA.EndEdit();
            dgvETA.CurrentCell = null;
        }

        private void dgvETA_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (dgvETA.Columns[e.ColumnIndex] == colWOGShippingETA)
            {
                // DBNull is left unformatted so the cell shows empty.
                if (e.Value == DBNull.Value)
                {
                    return;
                }
                if (e.Value != null && e.Value.ToString() != "")
                {
                    // ETA text is shown in the same format as the date pickers, and empty text
                    // becomes a null value.
                    DateTime dtDate = DateTime.Parse(Convert.ToString(e.Value));
                    e.Value = String.Format("{0:MM/dd/yyyy hh:mm tt}", dtDate);
                }
                else
                {
                    e.Value = DBNull.Value;
                }
            }
        }

        private void dgvETA_Sorted(object sender, EventArgs e)
        {
            // Sorting rebuilds the bound grid rows, which loses their hidden state, so visibility
            // is applied again.
            SetRowVisibility();
        }

        #endregion

        #endregion

        #region Properties

        /// <summary>
        /// True after any drop number or ETA edit, until the next save that completes without an
        /// exception.
        /// </summary>
        public bool IsDirty
        {
            get { return m_IsDirty; }
            set { m_IsDirty = value; }
        }

        #endregion

        private void dgvETA_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Before the first search there is no table to sort.
            if (m_oDataPerWOG == null)
            {
                return;
            }

            // The drop number column sorts by the integer copy, so 2 comes before 10 and empty
            // drops (-1) come first when ascending. A click on a new column always starts
            // ascending for drop numbers, and a repeat click on that column flips the order.
            // m_iCurrentColumn is cleared on each refresh, so the next click starts over.
            if (e.ColumnIndex != m_iCurrentColumn)
            {
                // Only the drop number column gets a DefaultView sort here; a click on any other
                // column just records its index.
                if (e.ColumnIndex == DROP_NUMBER_COL)
                {
                    m_oDataPerWOG.DefaultView.Sort = "WOGDropNumberInt ASC";
                    m_bDropNumberAscendingOrder = true;
                }
                m_iCurrentColumn = e.ColumnIndex;
            }
            else
            {
                if (e.ColumnIndex == DROP_NUMBER_COL)
                {
                    // Repeat clicks alternate between ascending and descending on the integer
                    // copy.
                    m_bDropNumberAscendingOrder = !m_bDropNumberAscendingOrder;
                    if (m_bDropNumberAscendingOrder)
                    {
                        m_oDataPerWOG.DefaultView.Sort = "WOGDropNumberInt ASC";
                    }
                    else
                    {
                        m_oDataPerWOG.DefaultView.Sort = "WOGDropNumberInt DESC";
                    }
                }
            }
        }

        /// <summary>
        /// Releases the tooltip container before the base control disposes the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: the grid columns in the order the index constants follow, the grid
        /// events for begin and end edit, formatting, header click and sort, and the Search, Group
        /// by Address, Save and Send buttons with their handlers. EditOnEnter, the ETA column's
        /// checkbox picker with its date bounds, and turning off row adding and deleting are set
        /// here, so rows change only through RefreshData.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.dgvETA = new System.Windows.Forms.DataGridView();
            this.colWOGDropNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGShippingETA = new TormeVex.CalendarWithTimeColumn();
            this.colWOGShipmentNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGWONumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGSONumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGLineNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGStatusString = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGQtyLoaded = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGWindowCount = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGShippingName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGAddress1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGAddress2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGAddress3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGCity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGState = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGShipZone = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colWOGShipMethod = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.lblFrom = new System.Windows.Forms.Label();
            this.dtpFrom = new System.Windows.Forms.DateTimePicker();
            this.lblTo = new System.Windows.Forms.Label();
            this.dtpTo = new System.Windows.Forms.DateTimePicker();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.btnRefresh = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnAlternateView = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton2 = new System.Windows.Forms.ToolStripButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tbShippingId = new System.Windows.Forms.TextBox();
            this.labelShippingId = new System.Windows.Forms.Label();
            this.toolTipShipmentNumber = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.dgvETA)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvETA
            // 
            this.dgvETA.AllowUserToAddRows = false;
            this.dgvETA.AllowUserToDeleteRows = false;
            this.dgvETA.AllowUserToOrderColumns = true;
            this.dgvETA.AllowUserToResizeRows = false;
            this.dgvETA.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvETA.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvETA.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvETA.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvETA.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colWOGDropNumber,
            this.colWOGShippingETA,
            this.colWOGShipmentNumber,
            this.colWOGWONumber,
            this.colWOGSONumber,
            this.colWOGLineNumber,
            this.colWOGStatusString,
            this.colWOGQty,
            this.colWOGQtyLoaded,
            this.colWOGWindowCount,
            this.colWOGShippingName,
            this.colWOGAddress1,
            this.colWOGAddress2,
            this.colWOGAddress3,
            this.colWOGCity,
            this.colWOGState,
            this.colWOGShipZone,
            this.colWOGShipMethod});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvETA.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvETA.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvETA.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvETA.Location = new System.Drawing.Point(0, 60);
            this.dgvETA.Margin = new System.Windows.Forms.Padding(4);
            this.dgvETA.Name = "dgvETA";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvETA.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvETA.RowHeadersVisible = false;
            this.dgvETA.Size = new System.Drawing.Size(933, 445);
            this.dgvETA.TabIndex = 0;
            this.dgvETA.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvETA_CellBeginEdit);
            this.dgvETA.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvETA_CellEndEdit);
            this.dgvETA.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvETA_CellFormatting);
            this.dgvETA.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvETA_ColumnHeaderMouseClick);
            this.dgvETA.Sorted += new System.EventHandler(this.dgvETA_Sorted);
            // 
            // colWOGDropNumber
            // 
            this.colWOGDropNumber.DataPropertyName = "WOGDropNumber";
            this.colWOGDropNumber.HeaderText = "Drop#";
            this.colWOGDropNumber.Name = "colWOGDropNumber";
            // 
            // colWOGShippingETA
            // 
            this.colWOGShippingETA.DataPropertyName = "WOGShippingETA";
            this.colWOGShippingETA.HeaderText = "ETA";
            this.colWOGShippingETA.MaxDate = new System.DateTime(2079, 6, 6, 23, 59, 0, 0);
            this.colWOGShippingETA.MinDate = new System.DateTime(1900, 1, 1, 0, 0, 0, 0);
            this.colWOGShippingETA.Name = "colWOGShippingETA";
            this.colWOGShippingETA.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colWOGShippingETA.ShowCheckbox = true;
            // 
            // colWOGShipmentNumber
            // 
            this.colWOGShipmentNumber.DataPropertyName = "WOGShipmentID";
            this.colWOGShipmentNumber.HeaderText = "Shipment#";
            this.colWOGShipmentNumber.Name = "colWOGShipmentNumber";
            this.colWOGShipmentNumber.ReadOnly = true;
            // 
            // colWOGWONumber
            // 
            this.colWOGWONumber.DataPropertyName = "WOGWONumber";
            this.colWOGWONumber.HeaderText = "WO#";
            this.colWOGWONumber.Name = "colWOGWONumber";
            this.colWOGWONumber.ReadOnly = true;
            // 
            // colWOGSONumber
            // 
            this.colWOGSONumber.DataPropertyName = "WOGSONumber";
            this.colWOGSONumber.HeaderText = "SO#";
            this.colWOGSONumber.Name = "colWOGSONumber";
            this.colWOGSONumber.ReadOnly = true;
            // 
            // colWOGLineNumber
            // 
            this.colWOGLineNumber.DataPropertyName = "WOGLineNumber";
            this.colWOGLineNumber.HeaderText = "Line#";
            this.colWOGLineNumber.Name = "colWOGLineNumber";
            this.colWOGLineNumber.ReadOnly = true;
            // 
            // colWOGStatusString
            // 
            this.colWOGStatusString.DataPropertyName = "WOGStatusString";
            this.colWOGStatusString.HeaderText = "Status";
            this.colWOGStatusString.Name = "colWOGStatusString";
            this.colWOGStatusString.ReadOnly = true;
            // 
            // colWOGQty
            // 
            this.colWOGQty.DataPropertyName = "WOGQty";
            this.colWOGQty.HeaderText = "Qty";
            this.colWOGQty.Name = "colWOGQty";
            this.colWOGQty.ReadOnly = true;
            // 
            // colWOGQtyLoaded
            // 
            this.colWOGQtyLoaded.DataPropertyName = "WOGQtyLoaded";
            this.colWOGQtyLoaded.HeaderText = "Qty Loaded";
            this.colWOGQtyLoaded.Name = "colWOGQtyLoaded";
            this.colWOGQtyLoaded.ReadOnly = true;
            // 
            // colWOGWindowCount
            // 
            this.colWOGWindowCount.DataPropertyName = "WOGWindowCount";
            this.colWOGWindowCount.HeaderText = "Window Count";
            this.colWOGWindowCount.Name = "colWOGWindowCount";
            this.colWOGWindowCount.ReadOnly = true;
            // 
            // colWOGShippingName
            // 
            this.colWOGShippingName.DataPropertyName = "WOGShippingName";
            this.colWOGShippingName.HeaderText = "Shipping Name";
            this.colWOGShippingName.Name = "colWOGShippingName";
            this.colWOGShippingName.ReadOnly = true;
            // 
            // colWOGAddress1
            // 
            this.colWOGAddress1.DataPropertyName = "WOGAddress1";
            this.colWOGAddress1.HeaderText = "Address 1";
            this.colWOGAddress1.Name = "colWOGAddress1";
            this.colWOGAddress1.ReadOnly = true;
            // 
            // colWOGAddress2
            // 
            this.colWOGAddress2.DataPropertyName = "WOGAddress2";
            this.colWOGAddress2.HeaderText = "Address 2";
            this.colWOGAddress2.Name = "colWOGAddress2";
            this.colWOGAddress2.ReadOnly = true;
            // 
            // colWOGAddress3
            // 
            this.colWOGAddress3.DataPropertyName = "WOGAddress3";
            this.colWOGAddress3.HeaderText = "Address 3";
            this.colWOGAddress3.Name = "colWOGAddress3";
            this.colWOGAddress3.ReadOnly = true;
            // 
            // colWOGCity
            // 
            this.colWOGCity.DataPropertyName = "WOGCity";
            this.colWOGCity.HeaderText = "City";
            this.colWOGCity.Name = "colWOGCity";
            this.colWOGCity.ReadOnly = true;
            // 
            // colWOGState
            // 
            this.colWOGState.DataPropertyName = "WOGState";
            this.colWOGState.HeaderText = "State";
            this.colWOGState.Name = "colWOGState";
            this.colWOGState.ReadOnly = true;
            // 
            // colWOGShipZone
            // 
            this.colWOGShipZone.DataPropertyName = "WOGShipZone";
            this.colWOGShipZone.HeaderText = "Ship Zone";
            this.colWOGShipZone.Name = "colWOGShipZone";
            this.colWOGShipZone.ReadOnly = true;
            // 
            // colWOGShipMethod
            // 
            this.colWOGShipMethod.DataPropertyName = "WOGShipMethod";
            this.colWOGShipMethod.HeaderText = "Ship Method";
            this.colWOGShipMethod.Name = "colWOGShipMethod";
            this.colWOGShipMethod.ReadOnly = true;
            // 
            // lblFrom
            // 
            this.lblFrom.AutoSize = true;
            this.lblFrom.BackColor = System.Drawing.SystemColors.Control;
            this.lblFrom.Location = new System.Drawing.Point(4, 9);
            this.lblFrom.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new System.Drawing.Size(44, 17);
            this.lblFrom.TabIndex = 6;
            this.lblFrom.Text = "From:";
            // 
            // dtpFrom
            // 
            this.dtpFrom.AllowDrop = true;
            this.dtpFrom.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
            this.dtpFrom.Location = new System.Drawing.Point(56, 4);
            this.dtpFrom.Margin = new System.Windows.Forms.Padding(4);
            this.dtpFrom.Name = "dtpFrom";
            this.dtpFrom.Size = new System.Drawing.Size(199, 22);
            this.dtpFrom.TabIndex = 1;
            // 
            // lblTo
            // 
            this.lblTo.AutoSize = true;
            this.lblTo.BackColor = System.Drawing.SystemColors.Control;
            this.lblTo.Location = new System.Drawing.Point(264, 9);
            this.lblTo.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new System.Drawing.Size(29, 17);
            this.lblTo.TabIndex = 7;
            this.lblTo.Text = "To:";
            // 
            // dtpTo
            // 
            this.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
            this.dtpTo.Location = new System.Drawing.Point(303, 4);
            this.dtpTo.Margin = new System.Windows.Forms.Padding(4);
            this.dtpTo.Name = "dtpTo";
            this.dtpTo.Size = new System.Drawing.Size(199, 22);
            this.dtpTo.TabIndex = 2;
            // 
            // toolStrip1
            // 
            this.toolStrip1.BackColor = System.Drawing.SystemColors.Control;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnRefresh,
            this.toolStripSeparator1,
            this.btnAlternateView,
            this.toolStripButton1,
            this.toolStripButton2});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Padding = new System.Windows.Forms.Padding(0);
            this.toolStrip1.Size = new System.Drawing.Size(933, 27);
            this.toolStrip1.TabIndex = 8;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // btnRefresh
            // 
            this.btnRefresh.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPSearch;
            this.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Size = new System.Drawing.Size(77, 24);
            this.btnRefresh.Text = "Search";
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 27);
            // 
            // btnAlternateView
            // 
            this.btnAlternateView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnAlternateView.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAlternateView.Name = "btnAlternateView";
            this.btnAlternateView.Size = new System.Drawing.Size(131, 24);
            this.btnAlternateView.Text = "Group by Address";
            this.btnAlternateView.Click += new System.EventHandler(this.chkAlternateView_CheckedChanged);
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPSave;
            this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(64, 24);
            this.toolStripButton1.Text = "Save";
            this.toolStripButton1.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // toolStripButton2
            // 
            this.toolStripButton2.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPMessage;
            this.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton2.Name = "toolStripButton2";
            this.toolStripButton2.Size = new System.Drawing.Size(66, 24);
            this.toolStripButton2.Text = "Send";
            this.toolStripButton2.Click += new System.EventHandler(this.btnFax_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.Control;
            this.panel1.Controls.Add(this.tbShippingId);
            this.panel1.Controls.Add(this.labelShippingId);
            this.panel1.Controls.Add(this.lblFrom);
            this.panel1.Controls.Add(this.dtpFrom);
            this.panel1.Controls.Add(this.lblTo);
            this.panel1.Controls.Add(this.dtpTo);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 27);
            this.panel1.Margin = new System.Windows.Forms.Padding(4);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(933, 33);
            this.panel1.TabIndex = 11;
            // 
            // tbShippingId
            // 
            this.tbShippingId.Location = new System.Drawing.Point(661, 4);
            this.tbShippingId.Margin = new System.Windows.Forms.Padding(4);
            this.tbShippingId.Name = "tbShippingId";
            this.tbShippingId.Size = new System.Drawing.Size(199, 22);
            this.tbShippingId.TabIndex = 9;
            this.toolTipShipmentNumber.SetToolTip(this.tbShippingId, "Enter Shipment Numbers seperated by a comma or space.");
            // 
            // labelShippingId
            // 
            this.labelShippingId.AutoSize = true;
            this.labelShippingId.BackColor = System.Drawing.SystemColors.Control;
            this.labelShippingId.Location = new System.Drawing.Point(511, 9);
            this.labelShippingId.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelShippingId.Name = "labelShippingId";
            this.labelShippingId.Size = new System.Drawing.Size(142, 17);
            this.labelShippingId.TabIndex = 8;
            this.labelShippingId.Text = "Shipment Number(s):";
            this.toolTipShipmentNumber.SetToolTip(this.labelShippingId, "Enter Shipment Numbers seperated by a comma or space.");
            // 
            // DropETAControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dgvETA);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.toolStrip1);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "DropETAControl";
            this.Size = new System.Drawing.Size(933, 505);
            ((System.ComponentModel.ISupportInitialize)(this.dgvETA)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

     }
}
