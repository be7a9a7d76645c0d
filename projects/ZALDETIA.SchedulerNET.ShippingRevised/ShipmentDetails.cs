/*
 * Edits one Shipment object in place through text boxes, date pickers and combo boxes. Initialize
 * stores the services and configuration, caches the zone and method lists, records the starting
 * ship date, fills the lists through InitializeControls, and copies the shipment in with
 * LoadInput, using stored values when editing and fixed defaults when new. Control changes raise
 * the parameterless Dirty event, and the buttons raise events carrying a zone, method, tracking
 * number or new work orders for the host to apply. SaveInput writes the controls back onto the
 * same object and may queue ship-date notes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.NameValue;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// ShipmentDetails controller which shows the details of a selected 
    /// shipment.
    /// </summary>
    public partial class ShipmentDetails : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Supplies the current user's ID when loading parent branches, and is passed on to the
        /// work order picker.
        /// </summary>
        private clsApplicationObject m_clsAppObject = null;
        /// <summary>
        /// All database calls here go through this object: lookups, name checks, drivers, branches
        /// and the ship-date queue.
        /// </summary>
        private BaseDataAccess m_oDataAccess = null;
        /// <summary>
        /// Supplies the feature flags read here: branch filtering, internal shipments, duplicate
        /// names, ship-date communication and over-capacity warnings.
        /// </summary>
        private Configuration.SchedulerConfiguration m_oConfig = null;
        /// <summary>
        /// The shipment being edited. SaveInput writes into this same object, so the caller sees
        /// the changes through its own reference. LoadInput and RefreshWeightCalculations return
        /// early when it is null, while SaveInput, the work order button and NewShipmentNumber read
        /// it without a check.
        /// </summary>
        private Shipment m_oShipment = null;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtShipmentNumber;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtShipmentName;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cbxStatus;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtCreationDate;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.DateTimePicker dtShipDate;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.DateTimePicker dtLoadDate;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.ComboBox cbxShippingZones;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.ComboBox cbxShippingMethods;
        private System.Windows.Forms.TextBox txtNotes;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.CheckBox ckxFinishPlanning;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.TextBox txtTotWOCount;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox txtWOWeight;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.TextBox txtTotWOCapacity;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.ComboBox cbxWeightType;
        private System.Windows.Forms.Button btnSelectWO;
        private System.Windows.Forms.Button btnOverrideWOShipZone;
        private System.Windows.Forms.Button btnOverrideWOShipMethod;
        /// <summary>
        /// Marks the weight box when the load exceeds the trailer capacity; see
        /// RefreshWeightCalculations.
        /// </summary>
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.Button btnOverrideTrackingNumber;
        private System.Windows.Forms.DateTimePicker dtReturnDate;
        private System.Windows.Forms.Label label15;

        /// <summary>
        /// The zone and method lists are loaded once in Initialize. SaveInput turns the selected
        /// display text back into an ID by searching these lists.
        /// </summary>
        private ShippingZoneList m_alShippingZones = null;
        private ShippingMethodList m_alShippingMethods = null;
        /// <summary>
        /// InitializeControls builds this with a blank entry first, whose ID is Guid.Empty, so
        /// driver index 0 means no driver.
        /// </summary>
        private NameGUIDList m_alDrivers = null;
        /// <summary>
        /// Holds only the orders added by the last OK in the work order picker, not the shipment's
        /// full list.
        /// </summary>
        private WorkOrderList m_alWOrkOrders = null;
        /// <summary>
        /// Selects which LoadInput branch runs, and in SaveInput lets only new shipments receive
        /// the Open internal status.
        /// </summary>
        private bool m_bIsEdit = false;

        /// <summary>
        /// Raised with no arguments by nearly every control change handler and by LoadInput itself,
        /// so subscribers attached before Initialize also see changes made while loading.
        /// </summary>
        public event ShippingEventHandler Dirty;
        /// <summary>
        /// These three carry the current zone text, method text or tracking number for the host to
        /// apply to the shipment's work orders.
        /// </summary>
        public event ShippingEventHandler2 OverrideShipZone;
        public event ShippingEventHandler2 OverrideShipMethod;
        public event ShippingEventHandler2 OverrideTrackingNumber;
        /// <summary>
        /// Carries only the newly picked work orders; see btnSelectWO_Click.
        /// </summary>
        public event ShippingEventHandler3 AddWorkOrders;
        /// <summary>
        /// Passes the NeedTrailer flag of the chosen shipping method.
        /// </summary>
        public event ShippingTrailerEventHandler TrailerNeeded;

        private System.Windows.Forms.ComboBox cbxBranches;
        private System.Windows.Forms.Label lblShippingBranch;
        private System.Windows.Forms.ComboBox cbxReceivingLocation;
        /// <summary>
        /// Shown only when InternalShipments is on. Its CheckedChanged handler shows or hides the
        /// receiving location.
        /// </summary>
        private System.Windows.Forms.CheckBox chkInternal;
        private System.Windows.Forms.Label lblReceivingLocation;
        /// <summary>
        /// Shared by the three MouseEnter handlers further down.
        /// </summary>
        private ToolTip ttInternalShipment;
        /// <summary>
        /// Only Initialize sets this, so every save compares against the ship date the panel was
        /// opened with. It stays MinValue when no shipment was passed in.
        /// </summary>
        private DateTime m_dtOriginalShipDate = DateTime.MinValue;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.TextBox txtDockNumber;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.TextBox txtTrackingNumber;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.ComboBox cbxDriver;
        private IContainer components;

        /// <summary>
        /// Only builds the controls. The lists stay empty and no shipment is set until Initialize
        /// runs.
        /// </summary>
        public ShipmentDetails()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing) 
        {
            // components owns the error provider and the tooltip created in InitializeComponent.
            if(disposing && components != null) 
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region public methods
        /// <summary>
        /// Must run before any other member is used. The order matters: the lookup lists and the
        /// original ship date are captured first, and LoadInput runs after InitializeControls
        /// because it selects entries by matching against the combo box items.
        /// </summary>
        public void Initialize(clsApplicationObject ClsAppObject, 
            Shipment shipment, bool isEdit, BaseDataAccess dataAccess, 
            Configuration.SchedulerConfiguration config)
        {
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;
            m_oConfig = config;

            m_oShipment = shipment;
            
            m_bIsEdit = isEdit;

            // get the list of Shipping zones
            m_alShippingZones = m_oDataAccess.GetShippingZones();
            // get the list of Shipping methods
            m_alShippingMethods = m_oDataAccess.GetShippingMethods();

            // A null shipment is allowed. The original date then stays MinValue and LoadInput
            // returns at once.
            if (m_oShipment != null)
                m_dtOriginalShipDate = m_oShipment.ShipDate;

            InitializeControls();
            LoadInput();
        }

        /// <summary>
        /// This swaps the shipment without reloading the input fields or the original ship date.
        /// Only the count, capacity and weight boxes are redrawn.
        /// </summary>
        public void RefreshControl(Shipment shipment)
        {
            m_oShipment = shipment;
            RefreshWeightCalculations();
        }

        /// <summary>
        /// Returns false on the first failed check. The shipment may already have been partly
        /// changed by then: the name is assigned before the branch and receiving-location checks
        /// run.
        /// </summary>
        public bool SaveInput()
        {
            // This is set to true only after every check has passed and all fields are written, so
            // the note step that follows cannot change the result.
            bool bRetVal = false;
            
            // validate to make sure no null value in input
            if (ValidateInput())
            {

                // A name made only of spaces counts as empty. The box is cleared so the user
                // starts fresh.
                if (txtShipmentName.Text.Trim().Length == 0)
                {
                    ZALDETIABox.Show("Please enter a valid Shipment name to continue ! ", "Error");
                    txtShipmentName.Text = "";
                    if (txtShipmentName.Enabled)
                        txtShipmentName.Focus();
                    return false;
                }

                //make sure the shipment name does not already exist
                if (!m_oConfig.AllowDuplicateShippingName)
                {
                    // The database lookup runs only when the name changed, ignoring case, or when
                    // the shipment has never been saved (LastUpdated is MinValue). For example,
                    // renaming a saved "Route A" to "route a" skips the lookup.
                    if (m_oShipment.Name.ToLower() != txtShipmentName.Text.ToLower() || m_oShipment.LastUpdated == DateTime.MinValue)
                    {
                        // A true result means the name is already used, and the shipment keeps its
                        // old name in that case.
                        if (m_oDataAccess.CheckShipmentName(txtShipmentName.Text))
                        {
                            ZALDETIABox.Show(" Shipment Name  \"" + txtShipmentName.Text + "\" already exists in database !", "Error");
                            return false;
                        }
                        else
                        {
                            m_oShipment.Name = txtShipmentName.Text;
                        }
                    }
                    else
                    {
                        // The name matches the current one apart from case, so it is accepted
                        // without a lookup.
                        m_oShipment.Name = txtShipmentName.Text;
                    }
                }
                else
                {
                    // With duplicates allowed, any non-blank name is accepted.
                    m_oShipment.Name = txtShipmentName.Text;
                }

                // With branch filtering on, the branch list starts with the blank row that
                // InitializeControls inserts with BranchID 0, so leaving that row selected fails
                // the check. With the flag off, BranchID is left as it was.
                if (this.m_oConfig.BranchFiltering)
                {
                    // A branch value of 0 means no branch was chosen.
                    if ((int)this.cbxBranches.SelectedValue == 0)
                    {
                        ZALDETIABox.Show("A Shipping Branch must be selected for this shipment.", "No Branch for Shipment");
                        return false;
                    }
                    else
                    {
                        m_oShipment.BranchID = (int)this.cbxBranches.SelectedValue;
                    }
                }

                // When the shipment is not marked internal, ReceivingBranchID and
                // InternalShipmentStatus keep whatever values they had.
                if (this.m_oConfig.InternalShipments && this.chkInternal.Checked)
                {
                    int nReceivingBranchID = 0;
                    if (this.cbxReceivingLocation.SelectedIndex != -1 || this.cbxReceivingLocation.SelectedItem != null)
                    {
                        // The receiving items are NameInt values built from the branch table in
                        // InitializeControls.
                        nReceivingBranchID = ((NameInt)this.cbxReceivingLocation.SelectedItem).ID;
                    }
                    else
                    {
                        ZALDETIABox.Show("Internal shipments must have a receiving location.", "No Receiving Location");
                        return false;
                    }
                    m_oShipment.ReceivingBranchID = nReceivingBranchID;
                    //if this is a new Shipment, we have to set this default value
                    if (!m_bIsEdit)
                    {
                        // Only new internal shipments get this starting status. Edited ones keep
                        // the status they already have.
                        m_oShipment.InternalShipmentStatus = InternalShipmentStatus.Open;
                    }
                }

                // retrive Shipment status
                m_oShipment.Status = (ShipmentStatus)cbxStatus.SelectedIndex;

                // An unchecked picker clears the stored date to MinValue, which LoadInput reads as
                // no date.
                if (this.dtLoadDate.Checked)
                    m_oShipment.LoadDate = this.dtLoadDate.Value;
                else
                    m_oShipment.LoadDate = DateTime.MinValue;

                // The value written here is what the note step below compares with
                // m_dtOriginalShipDate.
                if (this.dtShipDate.Checked)
                    m_oShipment.ShipDate = this.dtShipDate.Value;
                else
                    m_oShipment.ShipDate = DateTime.MinValue;

                if (this.dtReturnDate.Checked)
                    m_oShipment.ReturnDate = this.dtReturnDate.Value;
                else
                    m_oShipment.ReturnDate = DateTime.MinValue;


                // retrieve notes
                m_oShipment.Notes = txtNotes.Text;

                // Retrieve ShippingZone
                if( cbxShippingZones.SelectedItem != null )
                {
                    // Zone items are the plain name strings added by InitializeControls, so
                    // ToString yields the name.
                    m_oShipment.ShippingZone = cbxShippingZones.SelectedItem.ToString();
                    // The zone ID is found from the displayed text, so zone names are expected to
                    // be unique in the list.
                    m_oShipment.ShippingZoneID = MyUtilities.FindSelectedShipZone(m_alShippingZones, m_oShipment.ShippingZone).ShippingZoneID;
                }

                // Retrieve ShippingMethod
                if( cbxShippingMethods.SelectedItem != null )
                {
                    // Method items are ShippingMethod objects. Their ToString text is stored and
                    // looked up here, whereas LoadInput finds the saved method by comparing Name.
                    m_oShipment.ShippingMethod = cbxShippingMethods.SelectedItem.ToString();
                    m_oShipment.ShippingMethodID = MyUtilities.FindSelectedShipMethod(m_alShippingMethods, m_oShipment.ShippingMethod).ShippingMethodID;
                }

                // Retrieve Tracking number
                m_oShipment.TrackingNumber = txtTrackingNumber.Text;

                // retrieve Weight Type
                m_oShipment.WeightType = (WeightType)cbxWeightType.SelectedIndex;
                m_oShipment.IsFinishPlanning = ckxFinishPlanning.Checked;
                m_oShipment.DockNumber = txtDockNumber.Text;
                // Choosing the blank first driver stores Guid.Empty and an empty name.
                if ( cbxDriver.SelectedItem != null )
                {
                    m_oShipment.DriverID = ((NameGUID)cbxDriver.SelectedItem).ID;
                    m_oShipment.DriverNameConcatenated = ((NameGUID)cbxDriver.SelectedItem).Name;
                }

                bRetVal = true;

                // Notes are queued only when all four conditions hold: the setting is on, the
                // shipment is not internal, a ship date is set, and that date differs from the one
                // captured in Initialize. The comparison includes the time of day. A new internal
                // shipment is excluded because its status was set above in this same call.
                if (m_oConfig.SendShipDateCommunication
                    && m_oShipment.InternalShipmentStatus == InternalShipmentStatus.NotInternal
                    && m_oShipment.ShipDate != DateTime.MinValue
                    && m_dtOriginalShipDate != m_oShipment.ShipDate)
                {
                    // A shipment with no work order groups gets no note even when its date moved.
                    if (m_oShipment.WorkOrderGroups.Count > 0)
                    {
                        FormChangeShipDate popup;
                        string notes;

                        // Orders from every group are gathered into one list so they are checked
                        // in a single call.
                        WorkOrderList workOrders = new WorkOrderList();
                        foreach (WorkOrderGroup group in m_oShipment.WorkOrderGroups)
                        {
                            workOrders.AddRange(group.WorkOrders);
                        }

                        // The data layer returns the subset of these orders whose ship date
                        // differs from the new one. If that subset is empty, nothing is queued.
                        WorkOrderList woWithChangedShipDate = m_oDataAccess.GetWorkOrdersWithChangedShipDate(workOrders, m_oShipment.ShipDate, ShipDateCheckTypes.SHIPDATE_ArrayList_WOObject);


                        // When no order's date differs, the note dialog is not shown at all.
                        if (woWithChangedShipDate.Count > 0)
                        {
                            popup = new FormChangeShipDate(true);
                            // The dialog is used only to collect note text, so its date picker is
                            // hidden.
                            popup.HideDateTimePicker();
                            popup.FormTitle = "Add Communication Note";
                            // Cancelling the note dialog skips the queueing, but the save still
                            // returns true.
                            if (popup.ShowDialog(this) == DialogResult.OK)
                            {
                                notes = popup.CommunicationNotes;
                                popup.Close();
                                popup.Dispose();
                                popup = null;
                                // Only the orders whose ship date differs are queued, all with the
                                // same note text.
                                m_oDataAccess.SendWorkOrdersToShipDateComQueue(woWithChangedShipDate, notes);
                            }
                            else
                                popup.Dispose();
                        }
                    }
                }
            }
            return bRetVal;
        }

        /// <summary>
        /// The planned capacity is shown before SetActualTrailerCapacity recalculates the actual
        /// load, which is shown after it. The ".##" format keeps at most two decimals and no
        /// leading zero: 1234.567 shows as "1234.57", 0.5 as ".5".
        /// </summary>
        public void RefreshWeightCalculations()
        {
            // With no shipment, the boxes keep their designer text of N/A.
            if (m_oShipment == null)
                return;

            txtTotWOCount.Text = m_oShipment.TotalWOCount.ToString();
            txtTotWOCapacity.Text = m_oShipment.TrailerCapacity.ToString(".##");
            m_oShipment.SetActualTrailerCapacity();
            txtWOWeight.Text = m_oShipment.ActualTrailerCapacity.ToString(".##");

            //show warning if needed.. based on configuration
            if (m_oConfig.ShipmentOverCapacity)
            {
                // The error is cleared first so an earlier overload mark goes away once the load
                // drops back. A load exactly equal to capacity is not flagged: 20000 against 20000
                // passes, 20000.01 is flagged.
                errorProvider1.SetError(txtWOWeight, "");
                if (m_oShipment.ActualTrailerCapacity > m_oShipment.TrailerCapacity)
                {
                    errorProvider1.SetError(txtWOWeight, "Overload Capacity !");
                }
            }
        }

        /// <summary>
        /// Only the work order button and the driver box are locked. The other fields stay
        /// editable, and SaveInput still writes them.
        /// </summary>
        public void DisableUpdateOptionsForInTransitShipments()
        {
            this.btnSelectWO.Enabled = false;
            this.cbxDriver.Enabled = false;
        }
        #endregion

        #region private methods
        /// <summary>
        /// Called by Initialize after InitializeControls. The shipment number and creation date are
        /// shown in both modes; the other fields come from the shipment when editing and from
        /// defaults otherwise.
        /// </summary>
        private void LoadInput()
        {
            if (m_oShipment == null)
                return;

            txtShipmentNumber.Text = m_oShipment.ShipmentNumber.ToString();
            txtCreationDate.Text = m_oShipment.CreationDate.ToLongDateString();

            RefreshWeightCalculations();

            // Assigning control values here also fires their change handlers, and each raises
            // Dirty when it has subscribers. A missing load, ship or return date raises Dirty as
            // well, so an edited shipment lacking a date opens already marked dirty.
            if (m_bIsEdit)
            {
                txtShipmentName.Text = m_oShipment.Name;

                // InitializeControls added the statuses in enum order, so this index cast, and the
                // reverse one in SaveInput, rely on the enum values running 0, 1, 2 without gaps.
                // The weight type cast works the same way.
                cbxStatus.SelectedIndex = (int)m_oShipment.Status;
                // The designer already starts this box disabled and nothing here enables it, so
                // the user cannot pick the status in either mode.
                cbxStatus.Enabled = false;

                if (m_oShipment.LoadDate != System.DateTime.MinValue)
                {
                    dtLoadDate.Value = m_oShipment.LoadDate;
                    dtLoadDate.Checked = true;
                }
                else
                {
                    if (Dirty != null)
                        Dirty();
                }
                if (m_oShipment.ShipDate != System.DateTime.MinValue)
                {
                    dtShipDate.Value = m_oShipment.ShipDate;
                    dtShipDate.Checked = true;
                }
                else
                {
                    if (Dirty != null)
                        Dirty();
                }
                if (m_oShipment.ReturnDate != System.DateTime.MinValue)
                {
                    dtReturnDate.Value = m_oShipment.ReturnDate;
                    dtReturnDate.Checked = true;
                }
                else
                {
                    if (Dirty != null)
                        Dirty();
                }
                txtNotes.Text = m_oShipment.Notes;

                // Zone items are strings, so the match is by equal text with the stored zone name.
                cbxShippingZones.SelectedItem = m_oShipment.ShippingZone;

                // Setting SelectedIndex fires cbxShippingMethods_SelectedIndexChanged when the
                // index actually changes, and that handler also raises TrailerNeeded. Subscribers
                // may therefore get the event twice, the second time with a null sender and null
                // args.
                for (int i = 0; i < cbxShippingMethods.Items.Count; i++)
                {
                    // Method items are the ShippingMethod objects added by InitializeControls.
                    ShippingMethod method = (ShippingMethod)cbxShippingMethods.Items[i];
                    if (method.Name == m_oShipment.ShippingMethod)
                    {
                        this.cbxShippingMethods.SelectedIndex = i;
                        if (TrailerNeeded != null)
                            TrailerNeeded(this, method.NeedTrailer, null);
                        break;
                    }
                }

                txtTrackingNumber.Text = m_oShipment.TrackingNumber;
                cbxWeightType.SelectedIndex = (int)m_oShipment.WeightType;
                ckxFinishPlanning.Checked = m_oShipment.IsFinishPlanning; ;
                this.txtDockNumber.Text = m_oShipment.DockNumber;

                if (m_oShipment.DriverID != Guid.Empty)
                {
                    // The loop does not stop at a match, so the last matching driver wins. A
                    // driver ID that is not in the list leaves the selection unchanged.
                    foreach (NameGUID driver in this.cbxDriver.Items)
                    {
                        if (driver.ID == m_oShipment.DriverID)
                        {
                            this.cbxDriver.SelectedItem = driver;
                        }
                    }
                }

                // A branch ID of 0 means none, and the combo box is left as it is.
                if (m_oShipment.BranchID != 0)
                    this.cbxBranches.SelectedValue = m_oShipment.BranchID;

                // cannot change the shipping branch or receiving location
                bool bInternalShipment = m_bIsEdit;
                // A non-zero receiving branch marks a shipment saved with a receiving location.
                // The internal box is ticked only if its internal status is something other than
                // NotInternal.
                if (m_oShipment.ReceivingBranchID != 0)
                {
                    foreach (NameInt receiver in this.cbxReceivingLocation.Items)
                    {
                        if (receiver.ID == m_oShipment.ReceivingBranchID)
                        {
                            this.cbxReceivingLocation.SelectedItem = receiver;
                        }
                    }
                    if (m_oShipment.InternalShipmentStatus != InternalShipmentStatus.NotInternal)
                    {
                        // Checking the box fires chkInternal_CheckedChanged, which reveals the
                        // receiving location.
                        this.chkInternal.Checked = true;
                    }
                    bInternalShipment = true;
                }
                if (bInternalShipment)
                {
                    // Locks the internal flag and the receiving location so they cannot be changed
                    // on an edited shipment.
                    this.chkInternal.Enabled = false;
                    this.cbxReceivingLocation.Enabled = false;
                }
            }
            else
            {
                // Defaults for a new shipment. Weight type index 1 is the default choice.
                txtShipmentName.Text = "Unassigned";
                // Selects the first status in enum order.
                cbxStatus.SelectedIndex = 0;
                dtLoadDate.Checked = false;
                dtShipDate.Checked = false;
                dtReturnDate.Checked = false;
                txtNotes.Text = "";
                cbxShippingZones.SelectedIndex = -1;
                // If this fires the change handler, TrailerNeeded is still skipped because no item
                // is selected.
                cbxShippingMethods.SelectedIndex = -1;
                txtTrackingNumber.Text = "";
                cbxWeightType.SelectedIndex = 1;
                ckxFinishPlanning.Checked = false;
                this.txtDockNumber.Text = "";
                // The driver list must hold at least one item at this point, or selecting index 0
                // throws.
                this.cbxDriver.SelectedIndex = 0; 

            }
        }

        /// <summary>
        /// Requires a loaded shipment. The IDs of the work orders and line items already planned
        /// are passed to the picker. Afterwards only orders not already on the shipment are raised.
        /// For example, with existing {101, 102} and a picked {102, 103}, the event carries {103}.
        /// The event is raised even when nothing new was picked.
        /// </summary>
        private void btnSelectWO_Click(object sender, System.EventArgs e)
        {
            List<int> woIDs = new List<int>();
            List<Guid> lineIDs = new List<Guid>();
            foreach (WorkOrderGroup workOrderGroup in m_oShipment.WorkOrderGroups)
            {
                foreach (WorkOrder wo  in workOrderGroup.WorkOrders)
                {
                    woIDs.Add(wo.WorkOrderID);
                }
                // Each group contributes one line item ID, which the picker uses to hide unsplit
                // orders for lines already planned.
                lineIDs.Add(workOrderGroup.LineItemID);
            }

            SelectWorkOrders popup = new SelectWorkOrders();
            popup.Initialize(m_clsAppObject, 
                m_oDataAccess, 
                m_oConfig, 
                woIDs, 
                lineIDs);
            // Blocks until the picker closes. Its DialogResult then tells whether OK was chosen.
            popup.ShowDialog(this);

            if (popup.DialogResult == DialogResult.OK)
            {
                m_alWOrkOrders = popup.GetSelectedWOs();
                WorkOrderList newList = new WorkOrderList();
                // note each wo list will be a temp list for 1 shipping groups
                foreach (WorkOrder wo in m_alWOrkOrders)
                {
                    if (!woIDs.Contains(wo.WorkOrderID))
                        newList.Add(wo);
                }

                m_alWOrkOrders = newList;

                // raise event to inform ShipmentGroupControl on changes
                if (AddWorkOrders != null)
                    AddWorkOrders(m_alWOrkOrders);
                // Events run synchronously, so the totals are redrawn after every AddWorkOrders
                // subscriber has returned.
                RefreshWeightCalculations();
            }
            // The picker is closed and disposed whether the user chose OK or cancelled.
            popup.Close();
            popup.Dispose();
            popup = null;
        }

        private bool ValidateInput()
        {
            return true;
        }

        private void cbxShippingZones_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Dirty is raised first. When the selection is cleared, SelectedItem is null and
        /// TrailerNeeded is skipped.
        /// </summary>
        private void cbxShippingMethods_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
            if (TrailerNeeded != null)
            {
                ShippingMethod method = (ShippingMethod)cbxShippingMethods.SelectedItem;
                if (method != null)
                    TrailerNeeded(sender, method.NeedTrailer, e);
            }
        }

        /// <summary>
        /// The override event needs a selected zone, but Dirty is raised either way. The two
        /// handlers below follow the same pattern.
        /// </summary>
        private void btnOverrideWOShipZone_Click(object sender, System.EventArgs e)
        {
            // raise event to inform ShipmentGroupControl to override
            if (OverrideShipZone != null && cbxShippingZones.SelectedItem != null)
                OverrideShipZone(cbxShippingZones.SelectedItem.ToString());

            if (Dirty != null)
                Dirty();
        }

        private void btnOverrideWOShipMethod_Click(object sender, System.EventArgs e)
        {
            // raise event to inform ShipmentGroupControl to override
            if (OverrideShipMethod != null && cbxShippingMethods.SelectedItem != null)
                OverrideShipMethod(cbxShippingMethods.SelectedItem.ToString());

            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// The tracking number is passed untrimmed and may be empty.
        /// </summary>
        private void btnOverrideTrackingNumber_Click(object sender, System.EventArgs e)
        {
            // raise event to inform ShipmentGroupControl to override
            if (OverrideTrackingNumber != null && txtTrackingNumber.Text != null)
                OverrideTrackingNumber(txtTrackingNumber.Text);

            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// The value is trimmed, and it is empty when nothing is selected.
        /// </summary>
        public string NewShippingMethod
        {
            get
            {
                if (cbxShippingMethods.SelectedItem != null)
                    return cbxShippingMethods.SelectedItem.ToString().Trim();
                else
                    return string.Empty;
            }
        }

        /// <summary>
        /// Follows the same rule as NewShippingMethod: the trimmed zone name, or empty when none is
        /// selected.
        /// </summary>
        public string NewShippingZone
        {
            get
            {
                if (cbxShippingZones.SelectedItem != null)
                    return cbxShippingZones.SelectedItem.ToString().Trim();
                else
                    return string.Empty;
            }
        }

        public string NewTrackingNumber
        {
            get
            {
                // This value is trimmed, while SaveInput stores the tracking number untrimmed.
                return txtTrackingNumber.Text.Trim();
            }
        }

        public int NewShipmentNumber
        {
            // Requires that Initialize was given a shipment.
            get { return this.m_oShipment.ShipmentNumber; }
        }


        private void ckxFinishPlanning_CheckedChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }
        # endregion

        /// <summary>
        /// Hiding the receiving location does not clear its selection. SaveInput ignores that
        /// selection unless the box is checked.
        /// </summary>
        private void chkInternal_CheckedChanged(object sender, System.EventArgs e)
        {
            if (this.chkInternal.Checked)
            {
                this.lblReceivingLocation.Visible = true;
                this.cbxReceivingLocation.Visible = true;
            }
            else
            {
                this.lblReceivingLocation.Visible = false;
                this.cbxReceivingLocation.Visible = false;
            }
        }

        private void cbxBranches_MouseEnter(object sender, System.EventArgs e)
        {
            // SetToolTip replaces any earlier text for the control, so setting it on every mouse
            // entry does not stack tooltips.
            ttInternalShipment.SetToolTip(cbxBranches,
                "The branch that sends the shipment");
        }

        private void chkInternal_MouseEnter(object sender, System.EventArgs e)
        {
            ttInternalShipment.SetToolTip(chkInternal,
                "A shipment between branches");
        }

        private void cbxReceivingLocation_MouseEnter(object sender, System.EventArgs e)
        {
            ttInternalShipment.SetToolTip(cbxReceivingLocation,
                "The location that receives the internal shipment");
        }

        /// <summary>
        /// Lays out the controls and starts the branch and receiving controls hidden. It wires each
        /// editable control's change event to a handler that raises Dirty. The receiving location
        /// box has no change handler, so picking a receiving branch on its own does not raise
        /// Dirty.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.txtShipmentNumber = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtShipmentName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.cbxStatus = new System.Windows.Forms.ComboBox();
            this.dtShipDate = new System.Windows.Forms.DateTimePicker();
            this.dtLoadDate = new System.Windows.Forms.DateTimePicker();
            this.txtCreationDate = new System.Windows.Forms.TextBox();
            this.cbxShippingZones = new System.Windows.Forms.ComboBox();
            this.cbxShippingMethods = new System.Windows.Forms.ComboBox();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.ckxFinishPlanning = new System.Windows.Forms.CheckBox();
            this.txtTotWOCount = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txtWOWeight = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.txtTotWOCapacity = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.cbxWeightType = new System.Windows.Forms.ComboBox();
            this.btnSelectWO = new System.Windows.Forms.Button();
            this.btnOverrideWOShipZone = new System.Windows.Forms.Button();
            this.btnOverrideWOShipMethod = new System.Windows.Forms.Button();
            this.btnOverrideTrackingNumber = new System.Windows.Forms.Button();
            this.dtReturnDate = new System.Windows.Forms.DateTimePicker();
            this.label15 = new System.Windows.Forms.Label();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.lblShippingBranch = new System.Windows.Forms.Label();
            this.cbxBranches = new System.Windows.Forms.ComboBox();
            this.chkInternal = new System.Windows.Forms.CheckBox();
            this.cbxReceivingLocation = new System.Windows.Forms.ComboBox();
            this.lblReceivingLocation = new System.Windows.Forms.Label();
            this.ttInternalShipment = new System.Windows.Forms.ToolTip(this.components);
            this.label9 = new System.Windows.Forms.Label();
            this.txtTrackingNumber = new System.Windows.Forms.TextBox();
            this.label16 = new System.Windows.Forms.Label();
            this.txtDockNumber = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.cbxDriver = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // txtShipmentNumber
            // 
            this.txtShipmentNumber.Location = new System.Drawing.Point(120, 16);
            this.txtShipmentNumber.Name = "txtShipmentNumber";
            this.txtShipmentNumber.ReadOnly = true;
            this.txtShipmentNumber.Size = new System.Drawing.Size(200, 20);
            this.txtShipmentNumber.TabIndex = 1;
            this.txtShipmentNumber.Text = "N/A";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(104, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = "Shipment #:";
            // 
            // txtShipmentName
            // 
            this.txtShipmentName.Location = new System.Drawing.Point(120, 64);
            this.txtShipmentName.Name = "txtShipmentName";
            this.txtShipmentName.Size = new System.Drawing.Size(200, 20);
            this.txtShipmentName.TabIndex = 5;
            this.txtShipmentName.TextChanged += new System.EventHandler(this.txtShipmentName_TextChanged);
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 64);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(104, 23);
            this.label2.TabIndex = 4;
            this.label2.Text = "Shipment Name:";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(8, 88);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(104, 23);
            this.label3.TabIndex = 6;
            this.label3.Text = "Status";
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(8, 40);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(104, 23);
            this.label4.TabIndex = 2;
            this.label4.Text = "Creation Date:";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(8, 136);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(104, 23);
            this.label5.TabIndex = 10;
            this.label5.Text = "Ship Date:";
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(8, 112);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(104, 23);
            this.label6.TabIndex = 8;
            this.label6.Text = "Load Date:";
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(8, 184);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(104, 23);
            this.label7.TabIndex = 16;
            this.label7.Text = "Shipping Zone:";
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(8, 208);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(104, 23);
            this.label8.TabIndex = 19;
            this.label8.Text = "Shipment Method:";
            // 
            // cbxStatus
            // 
            this.cbxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxStatus.Enabled = false;
            this.cbxStatus.Location = new System.Drawing.Point(120, 88);
            this.cbxStatus.Name = "cbxStatus";
            this.cbxStatus.Size = new System.Drawing.Size(200, 21);
            this.cbxStatus.TabIndex = 7;
            this.cbxStatus.SelectedIndexChanged += new System.EventHandler(this.cbxStatus_SelectedIndexChanged);
            // 
            // dtShipDate
            // 
            this.dtShipDate.Checked = false;
            this.dtShipDate.Location = new System.Drawing.Point(120, 136);
            this.dtShipDate.Name = "dtShipDate";
            this.dtShipDate.ShowCheckBox = true;
            this.dtShipDate.Size = new System.Drawing.Size(200, 20);
            this.dtShipDate.TabIndex = 11;
            this.dtShipDate.ValueChanged += new System.EventHandler(this.dtShipDate_ValueChanged);
            // 
            // dtLoadDate
            // 
            this.dtLoadDate.Checked = false;
            this.dtLoadDate.Location = new System.Drawing.Point(120, 112);
            this.dtLoadDate.Name = "dtLoadDate";
            this.dtLoadDate.ShowCheckBox = true;
            this.dtLoadDate.Size = new System.Drawing.Size(200, 20);
            this.dtLoadDate.TabIndex = 9;
            this.dtLoadDate.ValueChanged += new System.EventHandler(this.dtLoadDate_ValueChanged);
            // 
            // txtCreationDate
            // 
            this.txtCreationDate.Location = new System.Drawing.Point(120, 40);
            this.txtCreationDate.Name = "txtCreationDate";
            this.txtCreationDate.ReadOnly = true;
            this.txtCreationDate.Size = new System.Drawing.Size(200, 20);
            this.txtCreationDate.TabIndex = 3;
            this.txtCreationDate.Text = "N/A";
            // 
            // cbxShippingZones
            // 
            this.cbxShippingZones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShippingZones.Location = new System.Drawing.Point(120, 184);
            this.cbxShippingZones.Name = "cbxShippingZones";
            this.cbxShippingZones.Size = new System.Drawing.Size(200, 21);
            this.cbxShippingZones.TabIndex = 17;
            this.cbxShippingZones.SelectedIndexChanged += new System.EventHandler(this.cbxShippingZones_SelectedIndexChanged);
            // 
            // cbxShippingMethods
            // 
            this.cbxShippingMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShippingMethods.Location = new System.Drawing.Point(120, 208);
            this.cbxShippingMethods.Name = "cbxShippingMethods";
            this.cbxShippingMethods.Size = new System.Drawing.Size(200, 21);
            this.cbxShippingMethods.TabIndex = 20;
            this.cbxShippingMethods.SelectedIndexChanged += new System.EventHandler(this.cbxShippingMethods_SelectedIndexChanged);
            // 
            // txtNotes
            // 
            this.txtNotes.Location = new System.Drawing.Point(448, 112);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size(192, 64);
            this.txtNotes.TabIndex = 15;
            this.txtNotes.TextChanged += new System.EventHandler(this.txtNotes_TextChanged);
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point(336, 112);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(104, 23);
            this.label10.TabIndex = 14;
            this.label10.Text = "Notes:";
            // 
            // ckxFinishPlanning
            // 
            this.ckxFinishPlanning.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.ckxFinishPlanning.Location = new System.Drawing.Point(512, 192);
            this.ckxFinishPlanning.Name = "ckxFinishPlanning";
            this.ckxFinishPlanning.Size = new System.Drawing.Size(128, 24);
            this.ckxFinishPlanning.TabIndex = 33;
            this.ckxFinishPlanning.Text = "Finished planning?";
            this.ckxFinishPlanning.CheckedChanged += new System.EventHandler(this.ckxFinishPlanning_CheckedChanged);
            // 
            // txtTotWOCount
            // 
            this.txtTotWOCount.Location = new System.Drawing.Point(448, 16);
            this.txtTotWOCount.Name = "txtTotWOCount";
            this.txtTotWOCount.ReadOnly = true;
            this.txtTotWOCount.Size = new System.Drawing.Size(192, 20);
            this.txtTotWOCount.TabIndex = 26;
            this.txtTotWOCount.Text = "N/A";
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(336, 16);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(104, 23);
            this.label11.TabIndex = 25;
            this.label11.Text = "Total WO Count";
            // 
            // txtWOWeight
            // 
            this.txtWOWeight.Location = new System.Drawing.Point(448, 64);
            this.txtWOWeight.Name = "txtWOWeight";
            this.txtWOWeight.ReadOnly = true;
            this.txtWOWeight.Size = new System.Drawing.Size(192, 20);
            this.txtWOWeight.TabIndex = 30;
            this.txtWOWeight.Text = "N/A";
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(336, 64);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(104, 23);
            this.label12.TabIndex = 29;
            this.label12.Text = "Total WO Weight:";
            // 
            // txtTotWOCapacity
            // 
            this.txtTotWOCapacity.Location = new System.Drawing.Point(448, 40);
            this.txtTotWOCapacity.Name = "txtTotWOCapacity";
            this.txtTotWOCapacity.ReadOnly = true;
            this.txtTotWOCapacity.Size = new System.Drawing.Size(192, 20);
            this.txtTotWOCapacity.TabIndex = 28;
            this.txtTotWOCapacity.Text = "N/A";
            // 
            // label13
            // 
            this.label13.Location = new System.Drawing.Point(336, 40);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(104, 23);
            this.label13.TabIndex = 27;
            this.label13.Text = "Total WO Capacity:";
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(336, 88);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(104, 23);
            this.label14.TabIndex = 31;
            this.label14.Text = "Weight Type:";
            // 
            // cbxWeightType
            // 
            this.cbxWeightType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxWeightType.Location = new System.Drawing.Point(448, 88);
            this.cbxWeightType.Name = "cbxWeightType";
            this.cbxWeightType.Size = new System.Drawing.Size(192, 21);
            this.cbxWeightType.TabIndex = 32;
            this.cbxWeightType.SelectedIndexChanged += new System.EventHandler(this.cbxWeightType_SelectedIndexChanged);
            // 
            // btnSelectWO
            // 
            this.btnSelectWO.Location = new System.Drawing.Point(448, 232);
            this.btnSelectWO.Name = "btnSelectWO";
            this.btnSelectWO.Size = new System.Drawing.Size(192, 23);
            this.btnSelectWO.TabIndex = 34;
            this.btnSelectWO.Text = "Select unplanned work orders...";
            this.btnSelectWO.Click += new System.EventHandler(this.btnSelectWO_Click);
            // 
            // btnOverrideWOShipZone
            // 
            this.btnOverrideWOShipZone.Location = new System.Drawing.Point(328, 184);
            this.btnOverrideWOShipZone.Name = "btnOverrideWOShipZone";
            this.btnOverrideWOShipZone.Size = new System.Drawing.Size(88, 23);
            this.btnOverrideWOShipZone.TabIndex = 18;
            this.btnOverrideWOShipZone.Text = "Override WOs";
            this.btnOverrideWOShipZone.Click += new System.EventHandler(this.btnOverrideWOShipZone_Click);
            // 
            // btnOverrideWOShipMethod
            // 
            this.btnOverrideWOShipMethod.Location = new System.Drawing.Point(328, 208);
            this.btnOverrideWOShipMethod.Name = "btnOverrideWOShipMethod";
            this.btnOverrideWOShipMethod.Size = new System.Drawing.Size(88, 23);
            this.btnOverrideWOShipMethod.TabIndex = 21;
            this.btnOverrideWOShipMethod.Text = "Override WOs";
            this.btnOverrideWOShipMethod.Click += new System.EventHandler(this.btnOverrideWOShipMethod_Click);
            // 
            // btnOverrideTrackingNumber
            // 
            this.btnOverrideTrackingNumber.Location = new System.Drawing.Point(328, 232);
            this.btnOverrideTrackingNumber.Name = "btnOverrideTrackingNumber";
            this.btnOverrideTrackingNumber.Size = new System.Drawing.Size(88, 23);
            this.btnOverrideTrackingNumber.TabIndex = 24;
            this.btnOverrideTrackingNumber.Text = "Override WOs";
            this.btnOverrideTrackingNumber.Click += new System.EventHandler(this.btnOverrideTrackingNumber_Click);
            // 
            // dtReturnDate
            // 
            this.dtReturnDate.Checked = false;
            this.dtReturnDate.Location = new System.Drawing.Point(120, 160);
            this.dtReturnDate.Name = "dtReturnDate";
            this.dtReturnDate.ShowCheckBox = true;
            this.dtReturnDate.Size = new System.Drawing.Size(200, 20);
            this.dtReturnDate.TabIndex = 13;
            this.dtReturnDate.ValueChanged += new System.EventHandler(this.dtReturnDate_ValueChanged);
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point(8, 160);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(104, 17);
            this.label15.TabIndex = 12;
            this.label15.Text = "Return Date:";
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            this.errorProvider1.DataMember = "";
            // 
            // lblShippingBranch
            // 
            this.lblShippingBranch.Location = new System.Drawing.Point(10, 307);
            this.lblShippingBranch.Name = "lblShippingBranch";
            this.lblShippingBranch.Size = new System.Drawing.Size(104, 23);
            this.lblShippingBranch.TabIndex = 35;
            this.lblShippingBranch.Text = "Shipping Branch:";
            this.lblShippingBranch.Visible = false;
            // 
            // cbxBranches
            // 
            this.cbxBranches.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxBranches.Location = new System.Drawing.Point(120, 307);
            this.cbxBranches.Name = "cbxBranches";
            this.cbxBranches.Size = new System.Drawing.Size(200, 21);
            this.cbxBranches.TabIndex = 36;
            this.cbxBranches.Visible = false;
            this.cbxBranches.SelectedIndexChanged += new System.EventHandler(this.cbxBranches_SelectedIndexChanged);
            this.cbxBranches.MouseEnter += new System.EventHandler(this.cbxBranches_MouseEnter);
            // 
            // chkInternal
            // 
            this.chkInternal.AutoSize = true;
            this.chkInternal.Location = new System.Drawing.Point(11, 333);
            this.chkInternal.Name = "chkInternal";
            this.chkInternal.Size = new System.Drawing.Size(61, 17);
            this.chkInternal.TabIndex = 37;
            this.chkInternal.Text = "Internal";
            this.chkInternal.UseVisualStyleBackColor = true;
            this.chkInternal.CheckedChanged += new System.EventHandler(this.chkInternal_CheckedChanged);
            this.chkInternal.MouseEnter += new System.EventHandler(this.chkInternal_MouseEnter);
            // 
            // cbxReceivingLocation
            // 
            this.cbxReceivingLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxReceivingLocation.Location = new System.Drawing.Point(120, 354);
            this.cbxReceivingLocation.Name = "cbxReceivingLocation";
            this.cbxReceivingLocation.Size = new System.Drawing.Size(200, 21);
            this.cbxReceivingLocation.TabIndex = 38;
            this.cbxReceivingLocation.Visible = false;
            this.cbxReceivingLocation.MouseEnter += new System.EventHandler(this.cbxReceivingLocation_MouseEnter);
            // 
            // lblReceivingLocation
            // 
            this.lblReceivingLocation.AutoSize = true;
            this.lblReceivingLocation.Location = new System.Drawing.Point(8, 357);
            this.lblReceivingLocation.Name = "lblReceivingLocation";
            this.lblReceivingLocation.Size = new System.Drawing.Size(102, 13);
            this.lblReceivingLocation.TabIndex = 39;
            this.lblReceivingLocation.Text = "Receiving Location:";
            this.lblReceivingLocation.Visible = false;
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(8, 232);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(104, 23);
            this.label9.TabIndex = 22;
            this.label9.Text = "Tracking #:";
            // 
            // txtTrackingNumber
            // 
            this.txtTrackingNumber.Location = new System.Drawing.Point(120, 232);
            this.txtTrackingNumber.Name = "txtTrackingNumber";
            this.txtTrackingNumber.Size = new System.Drawing.Size(200, 20);
            this.txtTrackingNumber.TabIndex = 23;
            this.txtTrackingNumber.TextChanged += new System.EventHandler(this.txtTrackingNumber_TextChanged);
            // 
            // label16
            // 
            this.label16.Location = new System.Drawing.Point(8, 256);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(104, 23);
            this.label16.TabIndex = 22;
            this.label16.Text = "Dock #:";
            // 
            // txtDockNumber
            // 
            this.txtDockNumber.Location = new System.Drawing.Point(120, 256);
            this.txtDockNumber.Name = "txtDockNumber";
            this.txtDockNumber.Size = new System.Drawing.Size(200, 20);
            this.txtDockNumber.TabIndex = 23;
            this.txtDockNumber.TextChanged += new System.EventHandler(this.txtTrackingNumber_TextChanged);
            // 
            // label17
            // 
            this.label17.Location = new System.Drawing.Point(8, 281);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(104, 23);
            this.label17.TabIndex = 22;
            this.label17.Text = "Driver:";
            // 
            // cbxDriver
            // 
            this.cbxDriver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxDriver.Location = new System.Drawing.Point(120, 280);
            this.cbxDriver.Name = "cbxDriver";
            this.cbxDriver.Size = new System.Drawing.Size(200, 21);
            this.cbxDriver.TabIndex = 40;
            this.cbxDriver.SelectedIndexChanged += new System.EventHandler(this.cbxDriver_SelectedIndexChanged);
            // 
            // ShipmentDetails
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cbxDriver);
            this.Controls.Add(this.lblReceivingLocation);
            this.Controls.Add(this.cbxReceivingLocation);
            this.Controls.Add(this.chkInternal);
            this.Controls.Add(this.cbxBranches);
            this.Controls.Add(this.lblShippingBranch);
            this.Controls.Add(this.dtReturnDate);
            this.Controls.Add(this.label15);
            this.Controls.Add(this.btnOverrideTrackingNumber);
            this.Controls.Add(this.btnOverrideWOShipMethod);
            this.Controls.Add(this.btnOverrideWOShipZone);
            this.Controls.Add(this.btnSelectWO);
            this.Controls.Add(this.cbxWeightType);
            this.Controls.Add(this.label14);
            this.Controls.Add(this.txtTotWOCapacity);
            this.Controls.Add(this.label13);
            this.Controls.Add(this.txtWOWeight);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.txtTotWOCount);
            this.Controls.Add(this.label11);
            this.Controls.Add(this.ckxFinishPlanning);
            this.Controls.Add(this.txtNotes);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.cbxShippingMethods);
            this.Controls.Add(this.cbxShippingZones);
            this.Controls.Add(this.label17);
            this.Controls.Add(this.txtDockNumber);
            this.Controls.Add(this.label16);
            this.Controls.Add(this.txtTrackingNumber);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.txtCreationDate);
            this.Controls.Add(this.dtLoadDate);
            this.Controls.Add(this.dtShipDate);
            this.Controls.Add(this.cbxStatus);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtShipmentName);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtShipmentNumber);
            this.Controls.Add(this.label1);
            this.Name = "ShipmentDetails";
            this.Size = new System.Drawing.Size(648, 384);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private void txtShipmentName_TextChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Also fires when LoadInput sets the status index.
        /// </summary>
        private void cbxStatus_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        private void dtLoadDate_ValueChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        private void dtShipDate_ValueChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        private void dtReturnDate_ValueChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// This handler is also wired to the dock number text box, so editing either field marks
        /// the panel dirty.
        /// </summary>
        private void txtTrackingNumber_TextChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Also fires when LoadInput selects the stored branch and the index actually changes.
        /// </summary>
        private void cbxBranches_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        private void cbxWeightType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        private void txtNotes_TextChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Also reached when LoadInput selects the blank driver for a new shipment and the index
        /// changes.
        /// </summary>
        private void cbxDriver_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (Dirty != null)
                Dirty();
        }
    }
}
