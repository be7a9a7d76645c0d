/*
 * Shows the scan-completion queue in six read-only grids, one per tab, and lets the user view a
 * record's errors, reprocess it or remove it. The caller constructs the form and then calls
 * Initialize with a data-access object, which stores it and calls LoadGrids. LoadGrids clears
 * every grid and refills it from two queries: a combined queue that feeds five grids, and an
 * assembly queue that feeds only the Assemblies grid. Each row keeps its record's IndexKey as text
 * in its Tag, and the toolbar handlers convert that back to a number for the data-access calls,
 * reloading all grids after every reprocess or remove. View Error and Reprocess start disabled and
 * follow the selected row's Has Errors and attempt-count cells, while three status bitmaps are
 * shared by every status cell until the form is disposed.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormMonitorCompleteQueue : Form
    {
        /// <summary>
        /// Connects the title-bar help button and F1 to one topic in the compiled help file; it is
        /// configured once, in the constructor.
        /// </summary>
        HelpProvider hpHelpProvider;
        /// <summary>
        /// Help file given to the HelpProvider as its namespace; it is opened whenever help is
        /// requested on this form.
        /// </summary>
        const string HELP_FILE_NAME	= "CalnoVio.chm";
        /// <summary>
        /// Topic path inside that help file, passed as the help keyword; with HelpNavigator.Topic
        /// the keyword is read as the topic to open.
        /// </summary>
        const string HELP_FILE_TOPIC = "CalnoVio/The_Tools_Menu/Monitor_Complete_Queue_Form.htm";

        /// <summary>The data adapter for the connection to the database.</summary>
        private BaseDataAccess m_oDataAccess;

        /// <summary>Status images shared by every status cell, released when the form is disposed.</summary>
        private Bitmap m_bmpWarning;
        /// <summary>
        /// Status image for a record that has no errors but whose LockID is above zero.
        /// </summary>
        private Bitmap m_bmpMachines;
        /// <summary>
        /// Status image for a record with neither errors nor a positive LockID, so the image column
        /// holds an image rather than null, which an image column would draw as its placeholder
        /// glyph.
        /// </summary>
        private Bitmap m_bmpBlank;

        /// <summary>
        /// Constructor.
        /// </summary>
        public FormMonitorCompleteQueue()
        {
            // Must run first, because it creates the grids, columns and buttons that the rest of
            // the constructor and every handler use.
            InitializeComponent();

            // Copies the warning image into a new 16x16 bitmap sized for the status cells; the
            // using block disposes only the source Image once the copy exists, and the copy lives
            // until the form is disposed.
            using (Image src = Properties.Resources.XPWarning)
                m_bmpWarning = new Bitmap(src, 16, 16);
            // Same 16x16 scaling for the in-progress image, with the source disposed after
            // copying.
            using (Image src = Properties.Resources.XPMachines)
                m_bmpMachines = new Bitmap(src, 16, 16);
            // Kept at its stored size, not rescaled like the other two.
            m_bmpBlank = Properties.Resources.blank;
            // Every status cell references one of these three bitmaps rather than its own copy, so
            // they are released once, here, when the form itself is disposed; disposing them
            // earlier would leave cells pointing at a disposed image.
            this.Disposed += delegate { m_bmpWarning.Dispose(); m_bmpMachines.Dispose(); m_bmpBlank.Dispose(); };

            // Help setup: HelpButton requests the title-bar question-mark button, and the three
            // Set calls attach the topic keyword, topic navigation and show-help flag to the form
            // itself.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            // The keyword is the topic path, so HelpNavigator.Topic below opens that page directly
            // instead of the index or search.
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// This is the main initialize of the form.
        /// </summary>
        public void Initialize(BaseDataAccess bda)
        {
            // Every query and update in this form goes through this object, so it has to be set
            // before LoadGrids runs and before any toolbar button is used.
            m_oDataAccess = bda;
            // Fills all six grids straight away, so the form opens with data already loaded.
            LoadGrids();

            // A single style instance is shared by all six grids, and only its BackColor is set,
            // from the scheduler configuration. Every second row therefore takes that colour while
            // font, alignment and selection colours still come from each grid's DefaultCellStyle.
            DataGridViewCellStyle workCenterPending = new DataGridViewCellStyle();
            workCenterPending.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            dgvShipment.AlternatingRowsDefaultCellStyle = workCenterPending;
            dgvWorkOrders.AlternatingRowsDefaultCellStyle = workCenterPending;
            dgvSalesOrders.AlternatingRowsDefaultCellStyle = workCenterPending;
            dgvAssemblies.AlternatingRowsDefaultCellStyle = workCenterPending;
            dgvAssemblies2.AlternatingRowsDefaultCellStyle = workCenterPending;
            dgvParts.AlternatingRowsDefaultCellStyle = workCenterPending;
        }

        /// <summary>
        /// Rebuilds every grid from scratch. It clears all six, routes each combined-queue record
        /// into its grid or grids, loads the assembly queue, then resets the View Error and
        /// Reprocess buttons from each grid's selected row. Initialize, all six Refresh buttons and
        /// every reprocess or remove handler call it, so it has to give the same result however
        /// often it runs.
        /// </summary>
        private void LoadGrids()
        {
            // Any exception while querying or filling is shown in the ErrorHandler dialog instead
            // of propagating. Because the grids are cleared first, a failure partway through
            // leaves only the rows added before it.
            try
            {
                // Index of the row just added to the Sales Orders grid; the same variable is
                // reused later for the Assemblies grid.
                int rowNumber = 0;
                int orderRowNum = 0;
                int shipRowNum = 0;
                int assem2RowNum = 0;
                int partRowNum = 0;
                // numAttempts is reset for each record, and hasErrors is assigned in every branch
                // before it is read, so neither carries a value from one record to the next.
                int numAttempts = 0;
                bool hasErrors = false;

                // One table holds every combined-queue record; which grid a record lands in
                // depends only on which identifying column is non-null.
                DataTable newInfo = m_oDataAccess.GetScanWorkOrderCompleteQueueInfo();
                // Rows are appended with Rows.Add, so without clearing first each refresh would
                // duplicate every record already shown.
                dgvWorkOrders.Rows.Clear();
                dgvShipment.Rows.Clear();
                dgvSalesOrders.Rows.Clear();
                dgvAssemblies.Rows.Clear();
                dgvAssemblies2.Rows.Clear();
                dgvParts.Rows.Clear();

                // WorkOrderNumber, ShipmentNumber and QuoteNumber form an else-if chain checked in
                // that order, so a record reaches at most one of those three grids.
                // AssemblyInstanceNumber and PartSequenceNumber are tested independently
                // afterwards. A record with both WorkOrderNumber and QuoteNumber set appears only
                // under Work Orders; one with QuoteNumber and PartSequenceNumber appears under
                // both Sales Orders and Parts. A record with none of the five columns set is not
                // shown anywhere.
                foreach (DataRow rowInfo in newInfo.Rows)
                {
                    // Set number of attempts to 0 at the beginning of each iteration.
                    numAttempts = 0;

                    // WorkOrder Row
					if (rowInfo["WorkOrderNumber"] != System.DBNull.Value)
                    {
                        // Rows.Add appends an empty row, and its index is Count - 1 because
                        // AllowUserToAddRows is false, so no new-row placeholder follows it.
                        dgvWorkOrders.Rows.Add();
                        orderRowNum = dgvWorkOrders.Rows.Count - 1;

                        // Cells are addressed by column Name, so reordering the columns in the
                        // designer does not break these assignments.
                        dgvWorkOrders.Rows[orderRowNum].Cells[colWorkOrder.Name].Value =
                            rowInfo["WorkOrderNumber"].ToString();

                        // A null UpdateChildAssemblies leaves the cell empty rather than showing
                        // No; only a real true or false produces Yes or No.
                        if (rowInfo["UpdateChildAssemblies"] != System.DBNull.Value)
                        {
                            if (Convert.ToBoolean(rowInfo["UpdateChildAssemblies"]) == true)
                                dgvWorkOrders.Rows[orderRowNum].Cells[colChildAssm.Name].Value = "Yes";
                            else
                                dgvWorkOrders.Rows[orderRowNum].Cells[colChildAssm.Name].Value = "No";
                        }

                        // Report text is copied as it comes, and a null leaves the cell blank;
                        // only Work Orders, Assemblies 2 and Parts have a Report column.
                        if (rowInfo["Report"] != System.DBNull.Value)
                        {
                            dgvWorkOrders.Rows[orderRowNum].Cells[colWorkOrderReport.Name].Value =
                                rowInfo["Report"].ToString();
                        }
                       
						if (rowInfo["DateScanned"] != System.DBNull.Value)
                        {
                            dgvWorkOrders.Rows[orderRowNum].Cells[colDateScanned.Name].Value =
                                rowInfo["DateScanned"].ToString();
                        }

                        // A null HasErrors counts as no errors and is shown as No, so this cell is
                        // always Yes or No. The View Error checks later compare against this text.
                        if (rowInfo["HasErrors"] != System.DBNull.Value)
                        {
                            hasErrors = Convert.ToBoolean(rowInfo["HasErrors"]);
                            if (hasErrors == true)
                                dgvWorkOrders.Rows[orderRowNum].Cells[colWOHasErrors.Name].Value = "Yes";
                            else
                                dgvWorkOrders.Rows[orderRowNum].Cells[colWOHasErrors.Name].Value = "No";
                        }
                        else
                        {
                            hasErrors = false;
                            dgvWorkOrders.Rows[orderRowNum].Cells[colWOHasErrors.Name].Value = "No";
                        }

                        // A null NumAttempts leaves the cell empty. Convert.ToInt32 of a null cell
                        // value returns 0, so the button checks keep Reprocess disabled for such a
                        // row.
                        if (rowInfo["NumAttempts"] != System.DBNull.Value)
                        {
                            numAttempts = Convert.ToInt32(rowInfo["NumAttempts"]);
                            dgvWorkOrders.Rows[orderRowNum].Cells[colNumAttempts.Name].Value =
                                numAttempts.ToString();
                        }

                        // Errors take precedence over the lock. HasErrors true with LockID 7 shows
                        // the warning; HasErrors false or null with LockID 7 shows the machines
                        // image; LockID null or 0 with no errors shows the blank image. Only the
                        // first two cases set a tooltip.
                        if (hasErrors == true)
                        {
                            dgvWorkOrders.Rows[orderRowNum].Cells[colStatus.Name].Value =
                                m_bmpWarning;
                            dgvWorkOrders.Rows[orderRowNum].Cells[colStatus.Name].ToolTipText =
                                "This row has errored out during processing";
                        }
                        else if (rowInfo["LockID"] != System.DBNull.Value && Convert.ToInt32(rowInfo["LockID"]) > 0)
                        {
                            dgvWorkOrders.Rows[orderRowNum].Cells[colStatus.Name].Value =
                                m_bmpMachines;
                            dgvWorkOrders.Rows[orderRowNum].Cells[colStatus.Name].ToolTipText =
                                "This row is being processed right now";
                        }
                        else
                            dgvWorkOrders.Rows[orderRowNum].Cells[colStatus.Name].Value =
                                m_bmpBlank;

                        // IndexKey is stored as text in the row's Tag; the View Error, Reprocess
                        // and Remove handlers read the selected row's Tag back with
                        // Convert.ToInt32.
                        dgvWorkOrders.Rows[orderRowNum].Tag = rowInfo["IndexKey"].ToString();
                    }

                    //Shipment row
                    else if (rowInfo["ShipmentNumber"] != System.DBNull.Value)
                    {
                        // Filled in the same way as a work order row, except that shipments have
                        // no Report column and DateScanned goes into the Date Added column.
                        dgvShipment.Rows.Add();
                        shipRowNum = dgvShipment.Rows.Count - 1;

                        dgvShipment.Rows[shipRowNum].Cells[colShipNumber.Name].Value =
                            rowInfo["ShipmentNumber"].ToString();

                        if (rowInfo["UpdateChildAssemblies"] != System.DBNull.Value)
                        {
                            if (Convert.ToBoolean(rowInfo["UpdateChildAssemblies"]) == true)
                                dgvShipment.Rows[shipRowNum].Cells[colShipUpdateChildAssm.Name].Value = "Yes";
                            else
                                dgvShipment.Rows[shipRowNum].Cells[colShipUpdateChildAssm.Name].Value = "No";
                        }

                        if (rowInfo["DateScanned"] != System.DBNull.Value)
                        {
                            dgvShipment.Rows[shipRowNum].Cells[colShipDateAdded.Name].Value =
                                rowInfo["DateScanned"].ToString();
                        }

                        if (rowInfo["HasErrors"] != System.DBNull.Value)
                        {
                            hasErrors = Convert.ToBoolean(rowInfo["HasErrors"]);
                            if (hasErrors == true)
                                dgvShipment.Rows[shipRowNum].Cells[colShipHasErrors.Name].Value = "Yes";
                            else
                                dgvShipment.Rows[shipRowNum].Cells[colShipHasErrors.Name].Value = "No";
                        }
                        else
                        {
                            hasErrors = false;
                            dgvShipment.Rows[shipRowNum].Cells[colShipHasErrors.Name].Value = "No";
                        }

                        if (rowInfo["NumAttempts"] != System.DBNull.Value)
                        {
                            numAttempts = Convert.ToInt32(rowInfo["NumAttempts"]);
                            dgvShipment.Rows[shipRowNum].Cells[colShipNumAttempts.Name].Value =
                                numAttempts.ToString();
                        }

                        // Same status rule as for work orders: errors first, then a LockID above
                        // zero, otherwise blank.
                        if (hasErrors == true)
                        {
                            dgvShipment.Rows[shipRowNum].Cells[colShipStatus.Name].Value =
                                m_bmpWarning;
                            dgvShipment.Rows[shipRowNum].Cells[colShipStatus.Name].ToolTipText =
                                "This row has errored out during processing";
                        }
                        else if (rowInfo["LockID"] != System.DBNull.Value && Convert.ToInt32(rowInfo["LockID"]) > 0)
                        {
                            dgvShipment.Rows[shipRowNum].Cells[colShipStatus.Name].Value =
                                m_bmpMachines;
                            dgvShipment.Rows[shipRowNum].Cells[colShipStatus.Name].ToolTipText =
                                "This row is being processed right now";
                        }
                        else
                            dgvShipment.Rows[shipRowNum].Cells[colShipStatus.Name].Value =
                                m_bmpBlank;

                        dgvShipment.Rows[shipRowNum].Tag = rowInfo["IndexKey"].ToString();
                    }
                    //Sales Order Row
                    else if (rowInfo["QuoteNumber"] != System.DBNull.Value)
                    {
                        // QuoteNumber fills the SO # column; the rest follows the shipment branch,
                        // with no Report column.
                        dgvSalesOrders.Rows.Add();
                        rowNumber = dgvSalesOrders.Rows.Count - 1;

                        dgvSalesOrders.Rows[rowNumber].Cells[colSONumber.Name].Value =
                            rowInfo["QuoteNumber"].ToString();

                        if (rowInfo["UpdateChildAssemblies"] != System.DBNull.Value)
                        {
                            if (Convert.ToBoolean(rowInfo["UpdateChildAssemblies"]) == true)
                                dgvSalesOrders.Rows[rowNumber].Cells[colSOUpdateChildAssm.Name].Value = "Yes";
                            else
                                dgvSalesOrders.Rows[rowNumber].Cells[colSOUpdateChildAssm.Name].Value = "No";
                        }

                        if (rowInfo["DateScanned"] != System.DBNull.Value)
                        {
                            dgvSalesOrders.Rows[rowNumber].Cells[colSODateScanned.Name].Value =
                                rowInfo["DateScanned"].ToString();
                        }

                        if (rowInfo["HasErrors"] != System.DBNull.Value)
                        {
                            hasErrors = Convert.ToBoolean(rowInfo["HasErrors"]);
                            if (hasErrors == true)
                                dgvSalesOrders.Rows[rowNumber].Cells[colSOHasErrors.Name].Value = "Yes";
                            else
                                dgvSalesOrders.Rows[rowNumber].Cells[colSOHasErrors.Name].Value = "No";
                        }
                        else
                        {
                            hasErrors = false;
                            dgvSalesOrders.Rows[rowNumber].Cells[colSOHasErrors.Name].Value = "No";
                        }

                        if (rowInfo["NumAttempts"] != System.DBNull.Value)
                        {
                            numAttempts = Convert.ToInt32(rowInfo["NumAttempts"]);
                            dgvSalesOrders.Rows[rowNumber].Cells[colSONumOfAttempts.Name].Value =
                                numAttempts.ToString();
                        }

                        if (hasErrors == true)
                        {
                            dgvSalesOrders.Rows[rowNumber].Cells[colSOStatus.Name].Value =
                                m_bmpWarning;
                            dgvSalesOrders.Rows[rowNumber].Cells[colSOStatus.Name].ToolTipText =
                                "This row has errored out during processing";
                        }
                        else if (rowInfo["LockID"] != System.DBNull.Value && Convert.ToInt32(rowInfo["LockID"]) > 0)
                        {
                            dgvSalesOrders.Rows[rowNumber].Cells[colSOStatus.Name].Value =
                                m_bmpMachines;
                            dgvSalesOrders.Rows[rowNumber].Cells[colSOStatus.Name].ToolTipText =
                                "This row is being processed right now";
                        }
                        else
                            dgvSalesOrders.Rows[rowNumber].Cells[colSOStatus.Name].Value =
                                m_bmpBlank;

                        dgvSalesOrders.Rows[rowNumber].Tag = rowInfo["IndexKey"].ToString();
                    }
                    // Assembly 2 rows.
                    if (rowInfo["AssemblyInstanceNumber"] != System.DBNull.Value)
                    {
                        // This check is outside the else-if chain, so a row is added here as well
                        // as any work order, shipment or sales order row built from the same
                        // record. It fills Report like the work order branch but has no
                        // child-assembly column.
                        dgvAssemblies2.Rows.Add();
                        assem2RowNum = dgvAssemblies2.Rows.Count - 1;

                        dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2InstanceNumber.Name].Value =
                            rowInfo["AssemblyInstanceNumber"].ToString();


                        if (rowInfo["Report"] != System.DBNull.Value)
                        {
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2Report.Name].Value =
                                rowInfo["Report"].ToString();
                        }
                        if (rowInfo["DateScanned"] != System.DBNull.Value)
                        {
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2DateScanned.Name].Value =
                                rowInfo["DateScanned"].ToString();
                        }

                        if (rowInfo["HasErrors"] != System.DBNull.Value)
                        {
                            hasErrors = Convert.ToBoolean(rowInfo["HasErrors"]);
                            if (hasErrors == true)
                                dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2HasErrors.Name].Value = "Yes";
                            else
                                dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2HasErrors.Name].Value = "No";
                        }
                        else
                        {
                            hasErrors = false;
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2HasErrors.Name].Value = "No";
                        }

                        if (rowInfo["NumAttempts"] != System.DBNull.Value)
                        {
                            numAttempts = Convert.ToInt32(rowInfo["NumAttempts"]);
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2NumberOfAttempts.Name].Value =
                                numAttempts.ToString();
                        }

                        if (hasErrors == true)
                        {
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2Status.Name].Value =
                                m_bmpWarning;
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2Status.Name].ToolTipText =
                                "This row has errored out during processing";
                        }
                        else if (rowInfo["LockID"] != System.DBNull.Value && Convert.ToInt32(rowInfo["LockID"]) > 0)
                        {
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2Status.Name].Value =
                                m_bmpMachines;
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2Status.Name].ToolTipText =
                                "This row is being processed right now";
                        }
                        else
                        {
                            dgvAssemblies2.Rows[assem2RowNum].Cells[colAssembly2Status.Name].Value =
                                m_bmpBlank;
                        }

                        // When a record appears in two grids, both rows carry the same IndexKey,
                        // so acting on either row passes the same key to the data layer.
                        dgvAssemblies2.Rows[assem2RowNum].Tag = rowInfo["IndexKey"].ToString();
                    }

                    // Part rows.
                    if (rowInfo["PartSequenceNumber"] != System.DBNull.Value)
                    {
                        // Also independent of the chain and of the Assemblies 2 check;
                        // PartSequenceNumber fills the Sequence # column.
                        dgvParts.Rows.Add();
                        partRowNum = dgvParts.Rows.Count - 1;

                        dgvParts.Rows[partRowNum].Cells[colPartSequenceNumber.Name].Value =
                            rowInfo["PartSequenceNumber"].ToString();


                        if (rowInfo["Report"] != System.DBNull.Value)
                        {
                            dgvParts.Rows[partRowNum].Cells[colPartReport.Name].Value =
                                rowInfo["Report"].ToString();
                        }

                        if (rowInfo["DateScanned"] != System.DBNull.Value)
                        {
                            dgvParts.Rows[partRowNum].Cells[colPartDateScanned.Name].Value =
                                rowInfo["DateScanned"].ToString();
                        }

                        if (rowInfo["HasErrors"] != System.DBNull.Value)
                        {
                            hasErrors = Convert.ToBoolean(rowInfo["HasErrors"]);
                            if (hasErrors == true)
                                dgvParts.Rows[partRowNum].Cells[colPartHasErrors.Name].Value = "Yes";
                            else
                                dgvParts.Rows[partRowNum].Cells[colPartHasErrors.Name].Value = "No";
                        }
                        else
                        {
                            hasErrors = false;
                            dgvParts.Rows[partRowNum].Cells[colPartHasErrors.Name].Value = "No";
                        }

                        if (rowInfo["NumAttempts"] != System.DBNull.Value)
                        {
                            numAttempts = Convert.ToInt32(rowInfo["NumAttempts"]);
                            dgvParts.Rows[partRowNum].Cells[colPartNumberOfAttempts.Name].Value =
                                numAttempts.ToString();
                        }

                        if (hasErrors == true)
                        {
                            dgvParts.Rows[partRowNum].Cells[colPartStatus.Name].Value =
                                m_bmpWarning;
                            dgvParts.Rows[partRowNum].Cells[colPartStatus.Name].ToolTipText =
                                "This row has errored out during processing";
                        }
                        else if (rowInfo["LockID"] != System.DBNull.Value && Convert.ToInt32(rowInfo["LockID"]) > 0)
                        {
                            dgvParts.Rows[partRowNum].Cells[colPartStatus.Name].Value =
                                m_bmpMachines;
                            dgvParts.Rows[partRowNum].Cells[colPartStatus.Name].ToolTipText =
                                "This row is being processed right now";
                        }
                        else
                            dgvParts.Rows[partRowNum].Cells[colPartStatus.Name].Value =
                                m_bmpBlank;

                        dgvParts.Rows[partRowNum].Tag = rowInfo["IndexKey"].ToString();
                    }
                }

                #region Assemblies
                // Assembly rows.
                rowNumber = 0;
                // A separate query feeds the Assemblies grid. Its records are not routed: every
                // one becomes a row, and its attempt count comes from NumberOfAttempts rather than
                // NumAttempts.
                DataTable assemblyRows = m_oDataAccess.GetScanAssemblyQueueInfo();
                foreach (DataRow dr in assemblyRows.Rows)
                {
                    dgvAssemblies.Rows.Add();
                    rowNumber = dgvAssemblies.Rows.Count - 1;

                    // Both number columns are optional here, so a row can show an SO #, a WO #,
                    // both, or neither.
                    if (dr["QuoteNumber"] != System.DBNull.Value)
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmSalesOrderNumber.Name].Value =
                            dr["QuoteNumber"].ToString();

                    if (dr["WorkOrderNumber"] != System.DBNull.Value)
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmWorkOrderNumber.Name].Value =
                            dr["WorkOrderNumber"].ToString();


                    // Stored as a byte, not as text as in the other grids; Convert.ToByte throws
                    // for values outside 0 to 255, and the surrounding catch then reports it. The
                    // Reprocess checks widen it back with Convert.ToInt32.
                    if (dr["NumberOfAttempts"] != System.DBNull.Value)
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmNumberOfAttempts.Name].Value =
                            Convert.ToByte(dr["NumberOfAttempts"]);

                    if (dr["DateScanned"] != System.DBNull.Value)
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmDateScanned.Name].Value =
                            dr["DateScanned"].ToString();

                    if (dr["HasErrors"] != System.DBNull.Value)
                    {
                        hasErrors = Convert.ToBoolean(dr["HasErrors"]);
                        if (hasErrors == true)
                            dgvAssemblies.Rows[rowNumber].Cells[colAssmHasErrors.Name].Value = "Yes";
                        else
                            dgvAssemblies.Rows[rowNumber].Cells[colAssmHasErrors.Name].Value = "No";
                    }
                    else
                    {
                        hasErrors = false;
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmHasErrors.Name].Value = "No";
                    }

                    // Same precedence as the combined queue, though these tooltips end with a full
                    // stop.
                    if (hasErrors == true)
                    {
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmStatus.Name].Value =
                            m_bmpWarning;
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmStatus.Name].ToolTipText =
                            "This row has errored out during processing.";
                    }
                    else if (dr["LockID"] != System.DBNull.Value && Convert.ToInt32(dr["LockID"]) > 0)
                    {
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmStatus.Name].Value =
                            m_bmpMachines;
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmStatus.Name].ToolTipText =
                            "This row is being processed right now.";
                    }
                    else
                        dgvAssemblies.Rows[rowNumber].Cells[colAssmStatus.Name].Value =
                            m_bmpBlank;

                    // This IndexKey is read back with Convert.ToInt64 by the Assemblies handlers,
                    // which use their own data-access calls.
                    dgvAssemblies.Rows[rowNumber].Tag = dr["IndexKey"].ToString();
                }
                #endregion Assemblies

                // After the reload, each grid's View Error and Reprocess buttons are recomputed
                // from its first selected row, if any. A grid with no selected row keeps whatever
                // enabled state its buttons already had.
                int selectedRowIndex = 0;

                if (dgvWorkOrders.SelectedRows != null && dgvWorkOrders.SelectedRows.Count > 0)
                {
                    selectedRowIndex = dgvWorkOrders.SelectedRows[0].Index;
                    // After loading, Has Errors is always Yes or No, so the check compares text
                    // rather than a boolean.
                    if (dgvWorkOrders.Rows[selectedRowIndex].Cells[colWOHasErrors.Name]
                        .Value.ToString() == "Yes")
                    {
                        btnWOViewError.Enabled = true;
                    }
                    else
                        btnWOViewError.Enabled = false;

                    // Reprocess is offered only once at least one attempt has been recorded; an
                    // empty attempts cell converts to 0 and keeps it disabled.
                    if (Convert.ToInt32(dgvWorkOrders.Rows[selectedRowIndex].Cells[colNumAttempts.Name]
                        .Value) > 0)
                    {
                        btnWOReprocess.Enabled = true;
                    }
                    else
                        btnWOReprocess.Enabled = false;
                }

                selectedRowIndex = 0;

                if (dgvShipment.SelectedRows != null && dgvShipment.SelectedRows.Count > 0)
                {
                    selectedRowIndex = dgvShipment.SelectedRows[0].Index;
                    if (dgvShipment.Rows[selectedRowIndex].Cells[colShipHasErrors.Name]
                        .Value.ToString() == "Yes")
                    {
                        btnShipmentViewError.Enabled = true;
                    }
                    else
                        btnShipmentViewError.Enabled = false;

                    if (Convert.ToInt32(dgvShipment.Rows[selectedRowIndex].Cells[colShipNumAttempts.Name]
                        .Value) > 0)
                    {
                        btnShipmentReprocess.Enabled = true;
                    }
                    else
                        btnShipmentReprocess.Enabled = false;
                }

                selectedRowIndex = 0;

                if (dgvSalesOrders.SelectedRows != null && dgvSalesOrders.SelectedRows.Count > 0)
                {
                    selectedRowIndex = dgvSalesOrders.SelectedRows[0].Index;
                    if (dgvSalesOrders.Rows[selectedRowIndex].Cells[colSOHasErrors.Name]
                        .Value.ToString() == "Yes")
                    {
                        tsbtnSalesOrderViewError.Enabled = true;
                    }
                    else
                        tsbtnSalesOrderViewError.Enabled = false;

                    if (Convert.ToInt32(dgvSalesOrders.Rows[selectedRowIndex].Cells[colSONumOfAttempts.Name]
                        .Value) > 0)
                    {
                        tsbtnSalesOrderReprocess.Enabled = true;
                    }
                    else
                        tsbtnSalesOrderReprocess.Enabled = false;
                }

                selectedRowIndex = 0;

                // Here the attempts cell holds a byte, which Convert.ToInt32 widens before the
                // comparison.
                if (dgvAssemblies.SelectedRows != null && dgvAssemblies.SelectedRows.Count > 0)
                {
                    selectedRowIndex = dgvAssemblies.SelectedRows[0].Index;
                    if (dgvAssemblies.Rows[selectedRowIndex].Cells[colAssmHasErrors.Name]
                        .Value.ToString() == "Yes")
                    {
                        tsbtnAssemblyViewError.Enabled = true;
                    }
                    else
                        tsbtnAssemblyViewError.Enabled = false;

                    if (Convert.ToInt32(dgvAssemblies.Rows[selectedRowIndex].Cells[colAssmNumberOfAttempts.Name]
                        .Value) > 0)
                    {
                        tsbtnAssemblyReprocess.Enabled = true;
                    }
                    else
                        tsbtnAssemblyReprocess.Enabled = false;
                }

                selectedRowIndex = 0;

                if (dgvAssemblies2.SelectedRows != null && dgvAssemblies2.SelectedRows.Count > 0)
                {
                    selectedRowIndex = dgvAssemblies2.SelectedRows[0].Index;
                    if (dgvAssemblies2.Rows[selectedRowIndex].Cells[colAssembly2HasErrors.Name].Value.ToString() == "Yes")
                    {
                        tsbtnAssemblies2ViewError.Enabled = true;
                    }
                    else
                        tsbtnAssemblies2ViewError.Enabled = false;

                    if (Convert.ToInt32(dgvAssemblies2.Rows[selectedRowIndex].Cells[colAssembly2NumberOfAttempts.Name]
                        .Value) > 0)
                    {
                        tsbtnAssemblies2Reprocess.Enabled = true;
                    }
                    else
                        tsbtnAssemblies2Reprocess.Enabled = false;
                }

                selectedRowIndex = 0;

                if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
                {
                    selectedRowIndex = dgvParts.SelectedRows[0].Index;
                    if (dgvParts.Rows[selectedRowIndex].Cells[colPartHasErrors.Name].Value.ToString() == "Yes")
                    {
                        tsbtnPartViewError.Enabled = true;
                    }
                    else
                        tsbtnPartViewError.Enabled = false;

                    if (Convert.ToInt32(dgvParts.Rows[selectedRowIndex].Cells[colPartNumberOfAttempts.Name]
                        .Value) > 0)
                    {
                        tsbtnPartReprocess.Enabled = true;
                    }
                    else
                        tsbtnPartReprocess.Enabled = false;
                }

                // Repaints each grid at once, with its new rows and status images.
                dgvWorkOrders.Refresh();
                dgvShipment.Refresh();
                dgvSalesOrders.Refresh();
                dgvAssemblies.Refresh();
                dgvAssemblies2.Refresh();
                dgvParts.Refresh();
            }
            catch (Exception ex)
            {
                // The error dialog is modal and is disposed explicitly, because a form shown with
                // ShowDialog is not disposed when it closes.
                ErrorHandler eh = new ErrorHandler(ex);
                eh.ShowDialog();
                eh.Dispose();
            }
        }

        /// <summary>
        /// Loads the error records for one combined-queue key and shows them in a modal
        /// FormViewErrors. Work Orders, Shipments, Sales Orders, Assemblies 2 and Parts share it;
        /// the Assemblies tab fetches its errors with a different call and a 64-bit key.
        /// </summary>
        private void DisplayError(int indexKey)
        {
            DataTable dtb = m_oDataAccess.LoadScanCompleteErrors(indexKey);

            FormViewErrors fve = new FormViewErrors();
            fve.Initialize(dtb);
            fve.ShowDialog();
            // Explicit disposal is needed for the same reason as the ErrorHandler: closing a
            // ShowDialog form does not dispose it.
            fve.Dispose();
        }

        /// <summary>
        /// Passes one combined-queue key to the data layer for reprocessing; every caller reloads
        /// the grids afterwards so the new state shows.
        /// </summary>
        private void ReprocessRow(int indexKey)
        {
            m_oDataAccess.ReprocessScanCompleteRow(indexKey);
        }

        /// <summary>
        /// Passes one combined-queue key to the data layer for removal. Callers reload every grid
        /// afterwards, since the same key can back rows on more than one tab.
        /// </summary>
        private void RemoveRow(int indexKey)
        {
            m_oDataAccess.RemoveScanCompleteRow(indexKey);
        }

        /// <summary>
        /// Shared by all six Refresh buttons, so refreshing any tab reloads all six grids, not only
        /// that tab's grid.
        /// </summary>
        private void btnRefresh_Click(object sender, EventArgs e)
        {
            LoadGrids();
        }

        /// <summary>
        /// Updates the Work Orders buttons from the clicked row. It is wired to CellContentClick,
        /// so it runs when a cell's content is clicked, not on every selection change.
        /// </summary>
        private void dgvWorkOrders_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int rowNumber = e.RowIndex;
            // RowIndex is -1 for a column-header click, which must be skipped before indexing
            // Rows.
            if (rowNumber >= 0)
            {
                // HasErrors - Col 6 in dgv
                if (dgvWorkOrders.Rows[rowNumber].Cells["colWOHasErrors"].Value.ToString() == "Yes")
                {
                    btnWOViewError.Enabled = true;
                }
                else
                    btnWOViewError.Enabled = false;

                // NumAttempts - Col 5 in dgv
                if (Convert.ToInt32(dgvWorkOrders.Rows[rowNumber].Cells["colNumAttempts"].Value) > 0)
                {
                    btnWOReprocess.Enabled = true;
                }
                else
                    btnWOReprocess.Enabled = false;
            }
        }

        /// <summary>
        /// Same button logic as for work orders, applied to the Shipments grid and its buttons.
        /// </summary>
        private void dgvShipment_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int rowNumber = e.RowIndex;
            if (rowNumber >= 0)
            {
                if (dgvShipment.Rows[rowNumber].Cells["colShipHasErrors"].Value.ToString() == "Yes")
                {
                    btnShipmentViewError.Enabled = true;
                }
                else
                    btnShipmentViewError.Enabled = false;

                if (Convert.ToInt32(dgvShipment.Rows[rowNumber].Cells["colShipNumAttempts"].Value) > 0)
                {
                    btnShipmentReprocess.Enabled = true;
                }
                else
                    btnShipmentReprocess.Enabled = false;
            }
        }

        /// <summary>
        /// Same button logic, applied to the Sales Orders grid and its buttons.
        /// </summary>
        private void dgvSalesOrders_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int rowNumber = e.RowIndex;
            if (rowNumber >= 0)
            {
                if (dgvSalesOrders.Rows[rowNumber].Cells["colSOHasErrors"].Value.ToString() == "Yes")
                {
                    tsbtnSalesOrderViewError.Enabled = true;
                }
                else
                    tsbtnSalesOrderViewError.Enabled = false;

                if (Convert.ToInt32(dgvSalesOrders.Rows[rowNumber].Cells["colSONumOfAttempts"].Value) > 0)
                {
                    tsbtnSalesOrderReprocess.Enabled = true;
                }
                else
                    tsbtnSalesOrderReprocess.Enabled = false;
            }
        }

        /// <summary>
        /// Acts on the first selected row; with FullRowSelect that is the highlighted row. Nothing
        /// happens when no row is selected.
        /// </summary>
        private void btnWOViewError_Click(object sender, EventArgs e)
        {
            if (dgvWorkOrders.SelectedRows != null && dgvWorkOrders.SelectedRows.Count > 0)
            {
                // Converts the Tag written by LoadGrids, which holds IndexKey as text, back to the
                // integer key.
                int indexKey = Convert.ToInt32(dgvWorkOrders.SelectedRows[0].Tag);
                DisplayError(indexKey);
            }
        }

        private void btnShipmentViewError_Click(object sender, EventArgs e)
        {
            if (dgvShipment.SelectedRows != null && dgvShipment.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvShipment.SelectedRows[0].Tag);
                DisplayError(indexKey);
            }
        }

        /// <summary>
        /// Reloads after reprocessing so that status, attempts and button states reflect whatever
        /// the data layer changed.
        /// </summary>
        private void btnWOReprocess_Click(object sender, EventArgs e)
        {
            if (dgvWorkOrders.SelectedRows != null && dgvWorkOrders.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvWorkOrders.SelectedRows[0].Tag);
                ReprocessRow(indexKey);
                LoadGrids();
            }
        }

        /// <summary>
        /// Remove is enabled from the start and does not depend on errors or attempts. It acts on
        /// the selected row with no confirmation step, then reloads.
        /// </summary>
        private void btnWORemove_Click(object sender, EventArgs e)
        {
            if (dgvWorkOrders.SelectedRows != null && dgvWorkOrders.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvWorkOrders.SelectedRows[0].Tag);
                RemoveRow(indexKey);
                LoadGrids();
            }
        }

        private void btnShipmentReprocess_Click(object sender, EventArgs e)
        {
            if (dgvShipment.SelectedRows != null && dgvShipment.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvShipment.SelectedRows[0].Tag);
                ReprocessRow(indexKey);
                LoadGrids();
            }
        }

        private void btnShipmentRemove_Click(object sender, EventArgs e)
        {
            if (dgvShipment.SelectedRows != null && dgvShipment.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvShipment.SelectedRows[0].Tag);
                RemoveRow(indexKey);
                LoadGrids();
            }
        }

        private void tsbtnSalesOrderViewError_Click(object sender, EventArgs e)
        {
            if (dgvSalesOrders.SelectedRows != null && dgvSalesOrders.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvSalesOrders.SelectedRows[0].Tag);
                DisplayError(indexKey);
            }
        }

        private void tsbtnSalesOrderReprocess_Click(object sender, EventArgs e)
        {
            if (dgvSalesOrders.SelectedRows != null && dgvSalesOrders.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvSalesOrders.SelectedRows[0].Tag);
                ReprocessRow(indexKey);
                LoadGrids();
            }
        }

        private void tsbtnSalesOrderRemove_Click(object sender, EventArgs e)
        {
            if (dgvSalesOrders.SelectedRows != null && dgvSalesOrders.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvSalesOrders.SelectedRows[0].Tag);
                RemoveRow(indexKey);
                LoadGrids();
            }
        }

        /// <summary>
        /// Assembly keys are read as 64-bit and sent to the assembly-queue calls instead of
        /// DisplayError, because these rows come from the separate assembly query.
        /// </summary>
        private void tsbtnAssemblyViewError_Click(object sender, EventArgs e)
        {
            if (dgvAssemblies.SelectedRows != null && dgvAssemblies.SelectedRows.Count > 0)
            {
                long indexKey = Convert.ToInt64(dgvAssemblies.SelectedRows[0].Tag);
                DataTable dtb = m_oDataAccess.GetScanAssemblyErrors(indexKey);

                FormViewErrors fve = new FormViewErrors();
                fve.Initialize(dtb);
                fve.ShowDialog();
                // Disposed explicitly, as in DisplayError.
                fve.Dispose();
            }
        }

        /// <summary>
        /// Reprocesses through the assembly-queue call with the 64-bit key, then reloads every
        /// grid.
        /// </summary>
        private void tsbtnAssemblyReprocess_Click(object sender, EventArgs e)
        {
            if (dgvAssemblies.SelectedRows != null && dgvAssemblies.SelectedRows.Count > 0)
            {
                long indexKey = Convert.ToInt64(dgvAssemblies.SelectedRows[0].Tag);
                m_oDataAccess.ReprocessScanAssemblyRecord(indexKey);
                LoadGrids();
            }
        }

        /// <summary>
        /// Deletes through the assembly-queue call, then reloads every grid so the row disappears.
        /// </summary>
        private void tsbtnAssemblyRemove_Click(object sender, EventArgs e)
        {
            if (dgvAssemblies.SelectedRows != null && dgvAssemblies.SelectedRows.Count > 0)
            {
                long indexKey = Convert.ToInt64(dgvAssemblies.SelectedRows[0].Tag);
                m_oDataAccess.DeleteScanAssemblyRecord(indexKey);
                LoadGrids();
            }
        }

        /// <summary>
        /// Sets the Assemblies buttons from the clicked row, skipping header clicks whose RowIndex
        /// is -1.
        /// </summary>
        private void dgvAssemblies_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int selectedRowIndex = e.RowIndex;
            if (selectedRowIndex >= 0)
            {
                if (dgvAssemblies.Rows[selectedRowIndex].Cells[colAssmHasErrors.Name]
                    .Value.ToString() == "Yes")
                {
                    tsbtnAssemblyViewError.Enabled = true;
                }
                else
                    tsbtnAssemblyViewError.Enabled = false;

                if (Convert.ToInt32(dgvAssemblies.Rows[selectedRowIndex].Cells[colAssmNumberOfAttempts.Name]
                    .Value) > 0)
                {
                    tsbtnAssemblyReprocess.Enabled = true;
                }
                else
                    tsbtnAssemblyReprocess.Enabled = false;
            }
        }

        /// <summary>
        /// Assemblies 2 rows come from the combined queue, so they reuse DisplayError, ReprocessRow
        /// and RemoveRow with 32-bit keys.
        /// </summary>
        private void tsbtnAssemblies2ViewErrors_Click(object sender, EventArgs e)
        {
            if (dgvAssemblies2.SelectedRows != null && dgvAssemblies2.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvAssemblies2.SelectedRows[0].Tag);
                DisplayError(indexKey);
            }
        }

        private void tsbtnAssemblies2Reprocess_Click(object sender, EventArgs e)
        {
            if (dgvAssemblies2.SelectedRows != null && dgvAssemblies2.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvAssemblies2.SelectedRows[0].Tag);
                ReprocessRow(indexKey);
                LoadGrids();
            }
        }

        private void tsbtnAssemblies2Remove_Click(object sender, EventArgs e)
        {
            if (dgvAssemblies2.SelectedRows != null && dgvAssemblies2.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvAssemblies2.SelectedRows[0].Tag);
                RemoveRow(indexKey);
                LoadGrids();
            }
        }

        /// <summary>
        /// Same button logic for Assemblies 2, keyed on its Has Errors and Number of Attempts
        /// cells.
        /// </summary>
        private void dgvAssemblies2_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int selectedRowIndex = e.RowIndex;
            if (selectedRowIndex >= 0)
            {
                if (dgvAssemblies2.Rows[selectedRowIndex].Cells[colAssembly2HasErrors.Name]
                    .Value.ToString() == "Yes")
                {
                    tsbtnAssemblies2ViewError.Enabled = true;
                }
                else
                    tsbtnAssemblies2ViewError.Enabled = false;

                if (Convert.ToInt32(dgvAssemblies2.Rows[selectedRowIndex].Cells[colAssembly2NumberOfAttempts.Name]
                    .Value) > 0)
                {
                    tsbtnAssemblies2Reprocess.Enabled = true;
                }
                else
                    tsbtnAssemblies2Reprocess.Enabled = false;
            }
        }

        /// <summary>
        /// Parts rows also come from the combined queue, so they use the shared helpers with 32-bit
        /// keys.
        /// </summary>
        private void tsbtnPartViewError_Click(object sender, EventArgs e)
        {
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvParts.SelectedRows[0].Tag);
                DisplayError(indexKey);
            }
        }

        private void tsbtnPartReprocess_Click(object sender, EventArgs e)
        {
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvParts.SelectedRows[0].Tag);
                ReprocessRow(indexKey);
                LoadGrids();
            }
        }

        private void tsbtnPartRemove_Click(object sender, EventArgs e)
        {
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                int indexKey = Convert.ToInt32(dgvParts.SelectedRows[0].Tag);
                RemoveRow(indexKey);
                LoadGrids();
            }
        }

        /// <summary>
        /// Same button logic for Parts, skipping header clicks whose RowIndex is -1.
        /// </summary>
        private void dgvParts_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int selectedRowIndex = e.RowIndex;
            if (selectedRowIndex >= 0)
            {
                if (dgvParts.Rows[selectedRowIndex].Cells[colPartHasErrors.Name]
                    .Value.ToString() == "Yes")
                {
                    tsbtnPartViewError.Enabled = true;
                }
                else
                    tsbtnPartViewError.Enabled = false;

                if (Convert.ToInt32(dgvParts.Rows[selectedRowIndex].Cells[colPartNumberOfAttempts.Name]
                    .Value) > 0)
                {
                    tsbtnPartReprocess.Enabled = true;
                }
                else
                    tsbtnPartReprocess.Enabled = false;
            }
        }
    }
}
