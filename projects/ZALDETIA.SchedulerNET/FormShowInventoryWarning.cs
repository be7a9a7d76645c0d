/*
 * Shows the release warnings for one master schedule: parts without enough inventory, and special
 * order parts that have not been received. Initialize stores the session, configuration, data
 * access object and schedule id, checks whether the user may override, and then calls DisplayData.
 * DisplayData adds temporary session rows for the assembly instances, runs both queries against
 * them, deletes those rows, formats the grids on its first run only, and rebuilds the message
 * grid. The toolbar buttons turn the selected rows into purchase order requests and raise
 * DisplayPurchaseOrder. When a special order purchase order form closes with OK, DisplayData runs
 * again and refreshes both tabs.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using ZALDETIA.SchedulerNET;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Purchasing;
using ZALDETIA.SchedulerNET.Properties;
using ZALDETIA.SchedulerNET.Data;
using System.Linq;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormShowInventoryWarning : Form
    {
        /// <summary>
        /// Created in the constructor rather than by the designer; it maps Help requests on this
        /// form to the release warnings topic in the help file.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;

        private const string HELP_FILE_NAME = "CalnoVio.chm";

        private const string HELP_FILE_TOPIC = "CalnoVio/Schedules_Module/Release_Warnings.htm";
        /// <summary>
        /// After the designer controls exist, the help file and topic are attached with
        /// HelpNavigator.Topic, so asking for Help opens that page directly.
        /// </summary>
        public FormShowInventoryWarning()
        {
            InitializeComponent();
            hpHelpProvider = new System.Windows.Forms.HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Every field below holds an empty or default value until Initialize runs; DisplayData and
        /// WarningsFound rely on Initialize having set them.
        /// </summary>
        private Guid m_sSessionID = System.Guid.Empty;
        private SchedulerConfiguration m_oSchedulerConfig = null;
        private BaseDataAccess m_oDataAccess = null;
        private System.Data.DataSet m_dsSpecialOrder = null;
        private int m_sMasterScheduleID = -1;
        /// <summary>
        /// Set from the user's security right; it decides whether OK is shown and whether messages
        /// carry the warning or the error icon.
        /// </summary>
        private bool m_UserCanOverride = false;
        private clsApplicationObject m_oAppObject = null;
        /// <summary>
        /// False until the first DisplayData call finishes; later calls skip the one-time column
        /// setup and only refresh the data.
        /// </summary>
        private bool m_GridsFormatted = false;
        /// <summary>
        /// The purchase order form returned by the DisplayPurchaseOrder handler for special orders;
        /// it is kept so FormClosed is hooked only once and so its result can trigger a reload.
        /// </summary>
        private FormEditPurchaseOrder m_frmPurchaseOrder = null;

        /// <summary>
        /// Replaced by a new list on every DisplayData call.
        /// </summary>
        private List<BaseDataAccess.InventoryReleaseWarningContent> _inventoryWarningsContents = null;
        /// <summary>
        /// Bound to dgvInventory once; on later reloads it is cleared and refilled, so the grid
        /// keeps its binding, sorting support and column settings.
        /// </summary>
        private SortableBindingList<BaseDataAccess.InventoryReleaseWarningContent> _inventoryWarningsBindingList = null;

        /// <summary>
        /// Initialize the form and session information.
        /// </summary>
        /// <param name="SessionID"></param>
        /// <param name="config"></param>
        /// <param name="bda"></param>
        /// <param name="MasterScheduleID"></param>
        public void Initialize(Guid SessionID, SchedulerConfiguration config, BaseDataAccess bda, int MasterScheduleID, clsApplicationObject AppObject)
        {
            //Set the session variables
            m_sSessionID = SessionID;
            // Config and bda must not be null, because DisplayData is called at the end of this
            // method and uses both.
            m_oSchedulerConfig = config;
            m_oDataAccess = bda;
            m_sMasterScheduleID = MasterScheduleID;

            // Both grids take the alternate row colour from the scheduler configuration.
            dgvInventory.AlternatingRowsDefaultCellStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;
            dgvSpecialOrderParts.AlternatingRowsDefaultCellStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;

            //determine if the user can override an inventory error
            m_UserCanOverride = BaseDataAccess.GetUserSecurity(AppObject.User, "MPOverrideReleaseWarnings");

            // Without the override right, OK is hidden and Cancel reads Close, so the dialog can
            // only end with DialogResult.Cancel.
            if (m_UserCanOverride == false)
            {
                btnCancel.Text = "Close";
                btnOK.Visible = false;
            }

            DisplayData();
        }

        /// <summary>
        /// The ZALDETIA Application Object.
        /// </summary>
        public clsApplicationObject AppObject
        {
            // This property is separate from the AppObject parameter of Initialize; the security
            // check uses that parameter, not this field.
            get
            {
                return m_oAppObject;
            }
            set
            {
                m_oAppObject = value;
            }
        }

        /// <summary>
        /// Display the inventory and special order part data.
        /// </summary>
        private void DisplayData()
        {
            // The returned id keys the temporary session rows; both queries below use it, and the
            // session rows are deleted once the second query has run.
            Guid sessionAssyID = m_oDataAccess.AddAssemblyInstancesToSessionForInventoryWarnings(m_sSessionID, m_sMasterScheduleID);

            _inventoryWarningsContents = m_oDataAccess.GetInventoryPartTotalsUsedFromAssemblySequences(sessionAssyID, m_sMasterScheduleID);

            // First pass: columns come from the designer because AutoGenerateColumns is off, and
            // each designer column binds through its DataPropertyName.
            if (!m_GridsFormatted)
            {
                dgvInventory.AutoGenerateColumns = false;
                _inventoryWarningsBindingList = new SortableBindingList<BaseDataAccess.InventoryReleaseWarningContent>();
                _inventoryWarningsContents.ForEach(ai => _inventoryWarningsBindingList.Add(ai));
                dgvInventory.DataSource = _inventoryWarningsBindingList;
                dgvInventory.Columns[colAvailable.Index].ToolTipText = "On-hand quantity minus WIP quantity";
                dgvInventory.Columns[colUsed.Index].ToolTipText = "Amount to be used by the assemblies released";
                dgvInventory.Columns[colOnHand.Index].ToolTipText = "On-hand quantity";
                dgvInventory.Columns[colOrderedQuantity.Index].ToolTipText = "Quantity ordered, not yet received";
                dgvInventory.Columns[colPOInfo.Index].ToolTipText = "Outstanding purchase orders and expected dates";
                // "0.####" shows up to four decimals and drops trailing zeros, so 2.5000 shows as
                // "2.5" and 3 shows as "3".
                dgvInventory.Columns[colAvailable.Index].DefaultCellStyle.Format = "0.####";
                dgvInventory.Columns[colUsed.Index].DefaultCellStyle.Format = "0.####";
                dgvInventory.Columns[colOnHand.Index].DefaultCellStyle.Format = "0.####";
                dgvInventory.Columns[colOrderedQuantity.Index].DefaultCellStyle.Format = "0.####";

                // The last column, PO Info, fills whatever width the other columns leave.
                dgvInventory.Columns[dgvInventory.Columns.Count - 1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            }
            else
            {
                // Later passes reuse the bound list, clearing it and adding the new rows.
                _inventoryWarningsBindingList.Clear();
                _inventoryWarningsContents.ForEach(ai => _inventoryWarningsBindingList.Add(ai));
            }

            // The special order grid keeps the default column generation, so its columns take
            // their names from the table columns, and the switch below matches on those names.
            m_dsSpecialOrder = m_oDataAccess.GetSpecialOrderPartsNotReceivedFromAssemblySequences(sessionAssyID, m_sMasterScheduleID);
            dgvSpecialOrderParts.DataSource = m_dsSpecialOrder.Tables[0];

            //Delete the session.
            m_oDataAccess.DeleteSessionSpecificValues(sessionAssyID);

            //Format the grids if they have not been done so yet.
            if (!m_GridsFormatted)
            {
                // Each generated column starts at width 80, and a matching case may override that
                // width. A column whose name has no case is hidden, while Status stays visible and
                // gets its text from CellFormatting. Hidden columns such as PartSequenceID still
                // hold values that CreateSpecialPurchaseOrder reads.
                foreach (DataGridViewColumn dgvc in this.dgvSpecialOrderParts.Columns)
                {
                    dgvc.Width = 80;
                    switch(dgvc.Name)
                    {
                        case "Code":
                            dgvc.HeaderText = "Part";
                            dgvc.Width = 120;
                            break;

                        case "SequenceNumber":
                            dgvc.HeaderText = "Sequence #";
                            break;

                        case "PartValue":
                            dgvc.HeaderText = "Qty";
                            dgvc.Width = 50;
                            dgvc.DefaultCellStyle.Format = "0.####";
                            break;

                        case "Quantity":
                            dgvc.HeaderText = "PO Qty";
                            dgvc.Width = 50;
                            dgvc.DefaultCellStyle.Format = "0.####";
                            break;

                        case "ReceivedQuantity":
                            dgvc.HeaderText = "PO Received Qty";
                            dgvc.DefaultCellStyle.Format = "0.####";
                            break;

                        case "ExpectedReceiveDate":
                            dgvc.HeaderText = "Date Expected ";
                            dgvc.Width = 100;
                            // Dates use the current culture's short date pattern, so the order of
                            // day and month follows the user's settings.
                            dgvc.DefaultCellStyle.Format = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                            break;

                        case "Cost":
                            dgvc.Width = 50;
                            // A literal dollar sign with two to four decimals, so 12.5 shows as
                            // "$12.50" and 1.23456 as "$1.2346".
                            dgvc.DefaultCellStyle.Format = "$0.00##";
                            break;

                        case "Description":
                            dgvc.Width = 100;
                            break;

                        case "Comment":
                            dgvc.Width = 100;
                            break;

                        case "DateRequested":
                            dgvc.HeaderText = "Date Requested";
                            dgvc.Width = 100;
                            dgvc.DefaultCellStyle.Format = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                            break;

                        case "PromisedDate":
                            dgvc.HeaderText = "Date Promised";
                            dgvc.Width = 100;
                            dgvc.DefaultCellStyle.Format = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                            break;

                        case "WorkOrderNumber":
                            dgvc.HeaderText = "Work Order #";
                            break;

                        case "AssemblyName":
                            dgvc.HeaderText = "Assembly";
                            break;

                        case "PurchaseOrderNumber":
                            dgvc.HeaderText = "PO #";
                            dgvc.Width = 60;
                            break;

                        case "Status":
                            break;

                        default:
                            dgvc.Visible = false;
                            break;
                    }
                }
            }
            // Messages are rebuilt from scratch on every call, including reloads after a purchase
            // order is created.
            dvMessages.Rows.Clear();

            bool GeneratedError = false;
            // OK is enabled again before the checks, so a reload can clear an earlier block once
            // the purchase orders exist.
            btnOK.Enabled = true;

            // When the configuration requires it, the first row with no ExpectedReceiveDate adds
            // one error message and disables OK; the break keeps that message from repeating for
            // every such row.
            if (m_oSchedulerConfig.PreventReleaseWithoutSpecialOrderPurchaseOrder)
            {
                foreach (DataRow dr in m_dsSpecialOrder.Tables[0].Rows)
                {
                    if (dr["ExpectedReceiveDate"] == DBNull.Value)
                    {
                        GeneratedError = true;
                        dvMessages.Rows.Add(SystemIcons.Error, "Special order parts require a purchase order before the assembly can be released.");
                        btnOK.Enabled = false;
                        break;
                    }
                }
            }

            // Users who may override see warnings; all other users see the same messages as
            // errors.
            Icon dvmsgIcon = null;
            if (this.m_UserCanOverride == true)
                dvmsgIcon = SystemIcons.Warning;
            else
                dvmsgIcon = SystemIcons.Error;

            // A tab with no rows is removed instead of being shown empty.
            if (_inventoryWarningsContents == null || _inventoryWarningsContents.Count == 0)
                this.tcMain.TabPages.Remove(this.tpInventoryWarning);
            else
                dvMessages.Rows.Add(dvmsgIcon, "The purchased parts listed do not have the quantity available in inventory to complete the order.");

            // The "not yet received" message is added only when the purchase order error was not
            // added, so special order parts produce at most one message.
            if (m_dsSpecialOrder.Tables[0].Rows.Count == 0)
                this.tcMain.TabPages.Remove(this.tpSpecialOrderParts);
            else if (GeneratedError == false)
                dvMessages.Rows.Add(dvmsgIcon, "The special order parts listed have not yet been received.");

            // With no messages the message grid is hidden, and the tab control grows by its height
            // to take the freed space.
            if (dvMessages.Rows.Count == 0)
            {
                tcMain.Height += this.dvMessages.Height;
                this.dvMessages.Visible = false;
            }
            else
            {
                // Setting the icon column width to the row height makes the icon cell square.
                this.dgvcIcon.Width = this.dvMessages.Rows[0].Height;
                // The grid selects its first row by default; clearing that selection stops the
                // message from looking highlighted.
                this.dvMessages.Rows[0].Selected = false;
            }
            m_GridsFormatted = true;
        }

        /// <summary>
        /// True when either tab has rows. It reads m_dsSpecialOrder directly, so it is meaningful
        /// only after Initialize has run DisplayData.
        /// </summary>
        public bool WarningsFound
        {
            get
            {
                return (_inventoryWarningsContents?.Count > 0 || m_dsSpecialOrder.Tables[0].Rows.Count > 0);
            }
        }

        /// <summary>
        /// Setting DialogResult closes the form when it is shown modally.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Status holds a number; it is shown as the name of the matching PurchasedPartStatusEnum
        /// member. A value that cannot be converted, such as DBNull, shows as an empty cell. This
        /// changes only the displayed text, so the cell's Value stays the raw number.
        /// </summary>
        private void dgvSpecialOrderParts_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // Format the status column.
            if (e.ColumnIndex > -1 && dgvSpecialOrderParts.Columns[e.ColumnIndex].Name == "Status")
            {
                try
                {
                    // A number with no matching enum member still converts and is shown as its
                    // digits.
                    e.Value = ((PurchasedPartStatusEnum)Convert.ToInt32(e.Value)).ToString();
                }
                catch
                {
                    e.Value = "";
                }
            }
        }

        /// <summary>
        /// Each selected inventory row is reloaded as a full InventoryItem, and the data access
        /// object groups the items into PurchasedPartsGroup objects. Both are handed to
        /// DisplayPurchaseOrder, which is raised only when something has subscribed. The form this
        /// path returns is not kept, so closing it does not reload this dialog.
        /// </summary>
        private void CreatePurchaseOrder()
        {
            try
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

                //  Create a new list of inventory items that is part of the selected rows in the inventory warnings grid
                List<InventoryItem> ItemsToPurchase = new List<InventoryItem>();
                foreach (DataGridViewRow dr in this.dgvInventory.SelectedRows)
                {
                    // This unboxing cast works only if the Part ID cell holds a boxed int; any
                    // other type throws InvalidCastException, which the catch below reports.
                    int ItemMasterID = (int)dr.Cells[colPartId.Index].Value;
                    //Get the full inventory item object from the database
                    InventoryItem ii = m_oDataAccess.GetInventoryItem(ItemMasterID);
                    //Add it to our list
                    ItemsToPurchase.Add(ii);
                }

                //If this event is implemented (we want the purchase order to show!)
                if (DisplayPurchaseOrder != null)
                {
                    //  Create a list of purchase order groups for the list of items that belong to the same vendor
                    List<PurchasedPartsGroup> ppg = m_oDataAccess.CreatePurchasedPartsGroupsFromInventoryItem(ItemsToPurchase.Cast<InventoryItem>().ToList(), false /* inSpecialOrderForm */, (string)null);
                    //  Create the event argument to pass to the main MP form which will display this form.
                    //  Do not create a new item
                    DisplayPurchaseOrderEventInfo EventInfo = new DisplayPurchaseOrderEventInfo(0, true, false, null, null,
                                                                        //  A list of the PurchasedPartsGroup objects that will make up the purchased parts
                                                                        //  on this form
                                                                        ppg,
                                                                        //  Our list of InventoryItems that were sent here from the Relase Warnings window
                                                                        new ArrayList(ItemsToPurchase));
                    //  Execute the event to display a blank purchase order screen
                    DisplayPurchaseOrder(EventInfo);
                }
            }
            catch (Exception InnerException)
            {
                // The error dialog is shown modally and disposed once the user closes it.
                var eh = new ZALDETIA.Errorhandler.ErrorHandler(InnerException);
                eh.ShowDialog();
                eh.Dispose();
            }
            finally
            {
                // The finally block restores the cursor whether the work succeeded or failed.
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Nothing happens when no special order row is selected. Selected parts that qualify are
        /// merged into PurchasedPartsGroup objects, numbered, and passed to DisplayPurchaseOrder,
        /// and the returned form is tracked for a reload.
        /// </summary>
        private void CreateSpecialPurchaseOrder()
        {
            try
            {
                if (dgvSpecialOrderParts.SelectedRows.Count > 0)
                {
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

                    List<PurchasedPartsGroup> partsToProcess = new List<PurchasedPartsGroup>();

                    foreach (DataGridViewRow dr in dgvSpecialOrderParts.SelectedRows)
                    {
                        // Both cells are read by column name even though PartSequenceID is hidden.
                        // Status gives the raw stored number, not the enum name shown by
                        // CellFormatting, which is why it is compared with "3" below.
                        int PartSequenceID = Convert.ToInt32(dr.Cells["PartSequenceID"].Value);
                        string partStatus = dr.Cells["Status"].Value.ToString();

                        PurchasedPartsGroup po = m_oDataAccess.GetPurchasedPartsGroupFromPartSequenceID(PartSequenceID, -1);
                        // A part is queued only if it has no purchase order info rows or its raw
                        // status is 3; every other selected part is skipped.
                        if (m_oDataAccess.GetPurchaseOrderInfo(PartSequenceID).Rows.Count == 0 ||
                            partStatus == "3")
                        {
                            // The group is marked new before PurchaseLib merges it into
                            // partsToProcess.
                            po.IsNew = true;
                            PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(partsToProcess, po);
                        }
                    }

                    if (partsToProcess.Count > 0)
                    {
                        //  Locks held on purchased parts; released when done.
                        List<LockInfo> purchasedPartLocks = new List<LockInfo>();
                        try
                        {
                            // PartOrder numbers the groups from 1 in list order, so three groups
                            // get 1, 2 and 3.
                            for (int i = 0; i < partsToProcess.Count; i++)
                                partsToProcess[i].PartOrder = i + 1;

                            if (DisplayPurchaseOrder != null)
                            {
                                // If a purchase order form is already tracked, its FormClosed
                                // handler is already attached; attaching it again to the same form
                                // would run the handler twice.
                                bool previouslyExists = m_frmPurchaseOrder != null;
                                //  Execute the event to display a blank purchase order screen
                                DisplayPurchaseOrderEventInfo EventInfo = new DisplayPurchaseOrderEventInfo(0, false, false, null, null,
                                                                                                            //  Parts to order
                                                                                                            partsToProcess,
                                                                                                            // showing new                                                                     
                                                                                                            null);
                                // Whatever the handler returns replaces the tracked form, and a
                                // null return leaves nothing tracked.
                                m_frmPurchaseOrder = DisplayPurchaseOrder(EventInfo);

                                if(!previouslyExists && m_frmPurchaseOrder != null)
                                    m_frmPurchaseOrder.FormClosed += new FormClosedEventHandler(CurrentPurchaseOrder_FormClosed);
                            }
                            this.Cursor = Cursors.Default;
                        }
                        catch (Exception InnerException)
                        {
                            // This one exception message is shown as a "parts locked" notice;
                            // every other exception goes to the error dialog.
                            if (InnerException.Message.Equals("IxraRa Failed"))
                            {
                                ZALDETIABox.Show("Cannot create new purchase order.\r\nOne or more parts already being edited by another user", "Parts Locked");
                            }
                            else
                            {
                                var eh = new ZALDETIA.Errorhandler.ErrorHandler(InnerException);
                                eh.ShowDialog();
                                eh.Dispose();
                            }
                        }
                        finally
                        {
                            // Each recorded lock is released with the configured connection string
                            // and schema flag, whether or not the display succeeded.
                            if (purchasedPartLocks.Count > 0)
                            {
                                string connectStr = m_oSchedulerConfig.FENMEROConnectionString;
                                foreach (LockInfo li in purchasedPartLocks)
                                {
                                    IxraRa.ReleaseLock(connectStr, li.LockID, m_oSchedulerConfig.UseFENMEROSchema);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception InnerException)
            {
                var eh = new ZALDETIA.Errorhandler.ErrorHandler(InnerException);
                eh.ShowDialog();
                eh.Dispose();
            }
            finally
            {
                // Restores the cursor even on the early return when no row is selected.
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// A purchase order saved with OK may change what is still missing, so both grids are
        /// reloaded. The handler is then detached and the form disposed and cleared, so the next
        /// special order click tracks a new form.
        /// </summary>
        private void CurrentPurchaseOrder_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (m_frmPurchaseOrder != null)
            {
                if(m_frmPurchaseOrder.DialogResult == DialogResult.OK)
                    DisplayData();
                m_frmPurchaseOrder.FormClosed -= CurrentPurchaseOrder_FormClosed;
                m_frmPurchaseOrder.Dispose();
                m_frmPurchaseOrder = null;
            }
        }

        private void tsbtnCreatePurchaseOrder_Click(object sender, EventArgs e)
        {
            CreatePurchaseOrder();
        }

        private void tsbtnCreateSpecialOrder_Click(object sender, EventArgs e)
        {
            CreateSpecialPurchaseOrder();
        }

        /// <summary>
        /// Raised by both creation paths with a DisplayPurchaseOrderEventInfo. The handler shows
        /// the purchase order form and returns it, and only the special order path keeps that
        /// return value.
        /// </summary>
        public event DisplayPurchaseOrderHandler DisplayPurchaseOrder;
    }
}
