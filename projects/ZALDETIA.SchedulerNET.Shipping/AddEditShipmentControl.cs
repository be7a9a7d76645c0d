/*
 * Provides the add/edit shipment screen: an upper tab strip hosting summary, shipment-detail and
 * trailer sub-controls, and a lower list view with one row per work-order group of the current
 * shipment. Initialize must run first; it stores the data access, configuration and shipment,
 * loads shipping zones and methods, builds the list, wires the sub-controls' events to handlers
 * here and applies user permissions. Edits made through the list (reordering, drop numbers, loaded
 * quantities, printed flags, packaging) change the same group and work order objects that the
 * Shipment holds, often write them through the data access object, and then raise Dirty or
 * OnRefreshShipment. Many handlers check whether the parent form is named AddEditShipment: in that
 * form the list is rebuilt locally and some database writes are skipped. Dragging rows out moves
 * or removes groups, and dropping a work-order list in adds those work orders after a confirmation
 * dialog.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class AddEditShipmentControl : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Lets PopulateListView re-invoke itself through Control.Invoke when it is called from a
        /// thread other than the one that owns the list view.
        /// </summary>
        public delegate void PopulateListViewDelegate();

        /// <summary>
        /// Column indexes of the work-order-group list view. They match the order of the column
        /// headers added in InitializeComponent and the order of the sub-items added in
        /// PopulateListView, and they index m_oTypes when a column is sorted. Reordering any one of
        /// the three means changing all of them together.
        /// </summary>
        private const int WO_NUMBER_COL = 0;
        private const int SO_NUMBER_COL = 1;
        private const int QTY_LOADED_COL = 2;
        private const int QTY_COL = 3;
        private const int WINDOW_COUNT_COL = 4;
        private const int CUSTOMER_COL = 5;
        private const int ADDRESS1_COL = 6;
        private const int ADDRESS2_COL = 7;
        private const int ADDRESS3_COL = 8;
        private const int CITY_COL = 9;
        private const int STATE_COL = 10;
        private const int SHIP_ZONE_COL = 11;
        private const int DROP_NUMBER_COL = 12;
        private const int SHIPPING_METHOD_COL = 13;
        private const int CONTAINER_CODE_COL = 14;
        private const int MANIFESTPRINTED_COL = 15;
        private const int PACKINGSLIPPRINTED_COL = 16;
        private const int TTLPACKAGINGWEIGHT_COL = 17;
        private const int PACKAGINGTYPE_COL = 18;

        // Must prevent DragDrop & Reorder when the workorder is closed/shipped.
        private bool ShipmentStatusShipped = false;
        /// <summary>
        /// Application object whose User is passed to every permission lookup in SetUserSecurity;
        /// when it is null the permission flags keep their current values.
        /// </summary>
        private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
        /// <summary>
        /// Permission flags filled by SetUserSecurity, all false by default. Most set the Enabled
        /// state of one context-menu item; m_bDragDrop instead decides whether rows can be dragged
        /// out of the list or work orders dropped into it.
        /// </summary>
        private bool m_bDropNumber;
        private bool m_bQtyLoaded;
        private bool m_bReset;
        private bool m_bDragDrop;
        private bool m_bSetPrinted;
        private bool m_bQtyLoadedAll;
        private bool m_bPackagingType;

        /// <summary>
        /// Passed as the window-count argument of OnRefreshShipment after work orders are dropped
        /// onto the list.
        /// </summary>
        private int m_WindowCount = 0;

        /// <summary>
        /// Data source for zones, methods, and every read and write this control performs; it must
        /// be set by Initialize before any handler runs.
        /// </summary>
        private BaseDataAccess m_oDataAccess = null;
        private SchedulerConfiguration m_oConfig = null;
        /// <summary>
        /// Loaded once per Initialize and used only to turn a shipping zone or method name into its
        /// object, which supplies both the name and the ID written to work orders.
        /// </summary>
        private ShippingZoneList m_alShippingZones = null;
        private ShippingMethodList m_alShippingMethods = null;
        /// <summary>
        /// The shipment being shown. Each list row's Tag holds one of its WorkOrderGroups objects,
        /// so an edit made through a row's Tag changes this shipment directly. RefreshControls and
        /// the data access call in OnAddWorkOrders can replace the reference.
        /// </summary>
        private Shipment m_oShipment = null;
        /// <summary>
        /// Kept from Initialize; the same value is passed on to the three sub-controls.
        /// </summary>
        private bool m_bIsEdit = false;

        #region Event Property
        /// <summary>
        /// Events raised toward the host: RefreshRemovedWorkOrderGroup after groups are dragged out
        /// and removed, Dirty after edits so the host can mark unsaved changes,
        /// SaveWorkOrderGroupOrdering after Up/Down, PrintExceptionReport when the summary asks for
        /// it, and OnRefreshShipment with the affected shipment IDs and their recomputed statuses.
        /// </summary>
        public event ZALDETIA.SchedulerNET.ShippingEventHandler5 RefreshRemovedWorkOrderGroup;
        public event ZALDETIA.SchedulerNET.ShippingEventHandler Dirty;
        public event ZALDETIA.SchedulerNET.ShippingEventHandler4 SaveWorkOrderGroupOrdering;
        public event ZALDETIA.SchedulerNET.ShippingEventHandler4 PrintExceptionReport;
        public event ZALDETIA.SchedulerNET.ShippingEventHandler5 OnRefreshListShip;
        /// <summary>
        /// Updated Shipment 
        /// </summary>
        public event ZALDETIA.SchedulerNET.ShippingEventHandler6 OnRefreshShipment;
        #endregion

        /// <summary>
        /// Sort state for column clicks: the last clicked column, its direction, and the value type
        /// of each column so that numeric columns compare as numbers and not as text.
        /// </summary>
        private int m_iColumn;
        private SortOrder m_eSortOrder;
        private System.Type[] m_oTypes = null;

        /// <summary>
        /// Designer-created controls. contextMenu1 hangs off the hidden Order By button;
        /// contextMenu2 is the list's right-click menu, and its item positions 0 to 7 are what
        /// contextMenu2_Popup shows or hides by index.
        /// </summary>
        private System.Windows.Forms.Button btnOrderBy;
        private System.Windows.Forms.ContextMenu contextMenu1;
        private System.Windows.Forms.MenuItem miOrderByShipZone;
        private System.Windows.Forms.MenuItem miOrderByDropNumber;
        private System.Windows.Forms.MenuItem miOrderByBoth;
        private ActiproSoftware.Controls.TabStripPanel tabStripPanel1;
        private ZALDETIA.SchedulerNET.Shipping.ShipmentSummary shipmentSummary1;
        private ZALDETIA.SchedulerNET.Shipping.ShipmentDetails shipmentDetails1;
        private ZALDETIA.SchedulerNET.Shipping.ShipmentTrailer shipmentTrailer1;
        private System.Windows.Forms.ContextMenu contextMenu2;
        private System.Windows.Forms.MenuItem miQtyLoaded;
        private System.Windows.Forms.MenuItem miReset;
        private System.Windows.Forms.Panel panel_upper;
        private System.Windows.Forms.Panel panel_lower;
        private System.Windows.Forms.Panel panel_tabstrip;
        private System.Windows.Forms.Panel panel_controls;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.MenuItem miDropNumber;
        private System.Windows.Forms.MenuItem miDash;
        private System.Windows.Forms.Panel panellower_left;
        private System.Windows.Forms.Panel panellower_right;
        private System.Windows.Forms.Button btnDown;
        private System.Windows.Forms.Button btnUp;
        private System.Windows.Forms.ListView lvWorkOrderGroups;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.ColumnHeader columnHeader10;
        private System.Windows.Forms.ColumnHeader columnHeader5;
        private System.Windows.Forms.ColumnHeader columnHeader6;
        private System.Windows.Forms.ColumnHeader columnHeader7;
        private System.Windows.Forms.ColumnHeader columnHeader8;
        private System.Windows.Forms.ColumnHeader columnHeader9;
        private System.Windows.Forms.ColumnHeader columnHeader11;
        private System.Windows.Forms.ColumnHeader columnHeader12;
        private System.Windows.Forms.ColumnHeader columnHeader13;
        private System.Windows.Forms.ColumnHeader columnHeader14;
        private System.Windows.Forms.MenuItem miSetManifestPrinted;
        private System.Windows.Forms.MenuItem miSetPackingSlipPrinted;
        private System.Windows.Forms.ColumnHeader columnHeader15;
        private System.Windows.Forms.ColumnHeader columnHeader16;
        private System.Windows.Forms.ColumnHeader columnHeader17;
        private System.Windows.Forms.MenuItem miLoadAll;
        private System.Windows.Forms.MenuItem miPackagingType;
        private System.Windows.Forms.ColumnHeader columnHeader18;
        private System.Windows.Forms.ColumnHeader columnHeader19;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Calls the class's default constructor
        /// </summary>
        public AddEditShipmentControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing"></param>
		protected override void Dispose( bool disposing )
		{
			// Only a call from Dispose() releases the designer component container; a finalizer
			// call goes straight to the base.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

        /// <summary>
        /// Get the built shipment
        /// </summary>
        public Shipment ShipmentObj
        {
            // Returns whatever shipment reference the control holds now, which may differ from the
            // one given to Initialize after RefreshControls or after work orders are added.
            get { return m_oShipment; }
        }

        /// <summary>
        /// Initializes the control with the shipment to show
        /// </summary>
        /// <param name="ClsAppObject"></param>
        /// <param name="dataAccess"></param>
        /// <param name="config"></param>
        /// <param name="shipment"></param>
        /// <param name="isEdit"></param>
        public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, SchedulerConfiguration config, Shipment shipment, bool isEdit)
        {
            // The references are stored before anything else because the list fill, the
            // sub-control Initialize calls and the permission lookup below all read these fields.
            m_clsAppObject = ClsAppObject;

            m_oDataAccess = dataAccess;
            m_oConfig = config;
            m_oShipment = shipment;
            m_bIsEdit = isEdit;

            // Zones and methods are fetched once here; later overrides resolve names only against
            // these lists, so values added in the database afterward are not found until
            // Initialize runs again.
            m_alShippingZones = m_oDataAccess.GetShippingZones();
            m_alShippingMethods = m_oDataAccess.GetShippingMethods();

            // InitializeListView resets the sort to column 0 ascending and clears the rows before
            // PopulateListView builds them from the shipment.
            InitializeListView();
            PopulateListView();

            // The closed-shipment lock is true only when the configuration forbids removing work
            // orders from a closed shipment, a shipment exists, and its status is Shipped. The
            // same test is repeated in lvWorkOrderGroups_ItemDrag and contextMenu2_Popup so that a
            // status change after Initialize is picked up.
            ShipmentStatusShipped = false;
            if ((m_oConfig.CanRemoveWorkOrderOnShipmentClose == false)
                && (m_oShipment != null)
                && (m_oShipment.Status == ShipmentStatus.Shipped))
            {
                ShipmentStatusShipped = true;
            }

            //Summary Tab Items
            shipmentSummary1.Initialize(shipment, isEdit);
            // The summary's exception-report request is forwarded through OnPrintExceptionReport
            // to this control's PrintExceptionReport event, together with the current shipment.
            shipmentSummary1.PrintExceptionReport += new ZALDETIA.SchedulerNET.ShippingEventHandler(OnPrintExceptionReport);

            //Shipment Tab Items
            shipmentDetails1.Dirty += new ZALDETIA.SchedulerNET.ShippingEventHandler(OnDirty);
            // Dirty and TrailerNeeded are attached before the details control is initialized, so
            // any such event raised during its Initialize already reaches this control; the
            // override and add handlers are attached only after it.
            shipmentDetails1.TrailerNeeded += new ShippingTrailerEventHandler(OnShippingMethodChanged);
            // The details control gets the same app object, data access and configuration, so its
            // lookups agree with the zone and method lists loaded here.
            shipmentDetails1.Initialize(m_clsAppObject, shipment, isEdit, m_oDataAccess, m_oConfig);
            shipmentDetails1.OverrideShipMethod += new ZALDETIA.SchedulerNET.ShippingEventHandler2(OnOverrideShipMethod);
            shipmentDetails1.OverrideShipZone += new ZALDETIA.SchedulerNET.ShippingEventHandler2(OnOverrideShipZone);
            shipmentDetails1.OverrideTrackingNumber += new ZALDETIA.SchedulerNET.ShippingEventHandler2(OnOverrideTrackingNumber);
            shipmentDetails1.AddWorkOrders += new ZALDETIA.SchedulerNET.ShippingEventHandler3(OnAddWorkOrders);
            // With the lock on, the whole details tab is disabled, which blocks the override and
            // add-work-order actions that would otherwise change the groups.
            if (ShipmentStatusShipped == true)
            {
                shipmentDetails1.Enabled = false;
            }

            //Trailer Tab Items
            shipmentTrailer1.Dirty += new ZALDETIA.SchedulerNET.ShippingEventHandler(OnDirty);
            // When the trailer asks for a data refresh, OnRefreshData saves the trailer's input
            // and redraws the details tab from the shipment.
            shipmentTrailer1.RefreshData += new ZALDETIA.SchedulerNET.ShippingEventHandler(OnRefreshData);
            shipmentTrailer1.Initialize(shipment, isEdit, m_oDataAccess);
            // The trailer starts as needed; after this, only the details control's TrailerNeeded
            // event changes it, through OnShippingMethodChanged.
            shipmentTrailer1.SetIsTrailerNeeded(true);
            if (ShipmentStatusShipped == true)
            {
                shipmentTrailer1.Enabled = false;
            }

            // Permissions are applied last, after the list and the sub-controls exist, because
            // they only change menu items.
            SetUserSecurity();
        }

        /// <summary>
        /// Calls SetSecurityToControl twice: the first pass applies the flags as they stand (all
        /// false on a first call, so every item starts disabled), and the second applies the values
        /// read for the user. Without an app object the flags are not read, and the first pass
        /// decides the menu state.
        /// </summary>
        private void SetUserSecurity()
        {
            SetSecurityToControl();
            if (m_clsAppObject != null)
            {
                m_bDropNumber = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpDropNumber");
                m_bQtyLoaded = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpLoadQty");
                m_bReset = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpResetQty");
                // DragDrop
                m_bDragDrop = (
                    BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpAddShip") || BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpEditShip")
                );
                m_bSetPrinted = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpSetPrinted");
                m_bQtyLoadedAll = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpLoadAllQty");
                m_bPackagingType = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpPackagingType");
            }
            SetSecurityToControl();
        }

        /// <summary>
        /// Sets only Enabled; whether each item is shown is decided separately, on every
        /// right-click, by contextMenu2_Popup.
        /// </summary>
        private void SetSecurityToControl()
        {
            miDropNumber.Enabled = m_bDropNumber;
            miQtyLoaded.Enabled = m_bQtyLoaded;
            miReset.Enabled = m_bReset;

            // One security identifier covers both the manifest and the packing slip printed flags
            miSetManifestPrinted.Enabled = m_bSetPrinted;
            miSetPackingSlipPrinted.Enabled = m_bSetPrinted;
            miLoadAll.Enabled = m_bQtyLoadedAll;
            miPackagingType.Enabled = m_bPackagingType;
        }

        /// <summary>
        /// To refresh the interface after re-loading data
        /// </summary>
        /// <param name="shipment"></param>
        public void RefreshControls(Shipment shipment)
        {
            // Refreshes all four sections with the given shipment.
            RefreshControls(shipment, true, true, true, true);
        }

        /// <summary>
        /// To refresh the interface after re-loading data. The overload adding the capacity for controling
        /// each setcion of interface
        /// </summary>
        /// <param name="shipment"></param>
        /// <param name="summaryView"></param>
        /// <param name="shipmentView"></param>
        /// <param name="trailerView"></param>
        /// <param name="workOrderView"></param>
        public void RefreshControls(Shipment shipment, bool summaryView, bool shipmentView, bool trailerView, bool workOrderView)
        {
            // The new reference is stored before any section refreshes, so each sub-control and
            // the list rebuild work from the same shipment, and ShipmentObj returns it afterwards.
            this.m_oShipment = shipment;

            if (summaryView)
                this.shipmentSummary1.RefreshControl(this.m_oShipment);

            if (shipmentView)
                this.shipmentDetails1.RefreshControl(this.m_oShipment);

            if (trailerView)
                this.shipmentTrailer1.RefreshControl(this.m_oShipment);

            if (workOrderView)
                PopulateListView();
        }

        /// <summary>
        /// Removes the Trailer tab (index 2) and then the Shipment tab (index 1), highest index
        /// first: removing index 1 first would move Trailer down to index 1 and leave no item at
        /// index 2. The upper panel then shrinks to 136 pixels and the splitter is locked.
        /// </summary>
        public void ShowSummaryViewOnly()
        {
            this.tabStripPanel1.Items.RemoveAt(2);
            this.tabStripPanel1.Items.RemoveAt(1);
            this.panel_upper.Height = 136;
            this.splitter1.Enabled = false;
        }

        /// <summary>
        /// Removes the first tab (Summary in the designer layout), leaving Shipment and Trailer,
        /// enlarges the upper panel to 300 pixels and re-enables the splitter.
        /// </summary>
        public void HideSummaryViewOnly()
        {
            this.tabStripPanel1.Items.RemoveAt(0);
            this.panel_upper.Height = 300;
            this.splitter1.Enabled = true;
        }

        /// <summary>
        /// Validation results are combined with &amp;=, so a single false makes the result false.
        /// The list order and the trailer are always saved, while the details tab is saved only if
        /// both earlier steps succeeded. The shipment number is copied from the details tab whether
        /// or not validation passed.
        /// </summary>
        public bool SaveInputs()
        {
            bool isValidated = true;

            isValidated &= SaveInput();

            isValidated &= this.shipmentTrailer1.SaveInput();
            if (isValidated == true)
            {
                isValidated &= this.shipmentDetails1.SaveInput();
            }
            m_oShipment.ShipmentNumber = this.shipmentDetails1.NewShipmentNumber;

            return isValidated;
        }

        /// <summary>
        /// Copies the on-screen row order into each group's Ordering and then calls SortMe on the
        /// shipment's group list; the result is always true.
        /// </summary>
        public bool SaveInput()
        {
            bool isValidated = false;

            SaveWOGroupOrdering();

            m_oShipment.WorkOrderGroups.SortMe();

            isValidated = true;

            return isValidated;
        }

        private void InitializeListView()
        {
            m_iColumn = 0;
            m_eSortOrder = SortOrder.Ascending;

            // Nineteen entries, one for each column index 0 to 18, and every slot is filled.
            // Numeric columns use double, so a Qty of 10 sorts after 9 and does not fall between 1
            // and 2 as text would.
            m_oTypes = new System.Type[19];
            m_oTypes[WO_NUMBER_COL] = typeof(string);
            m_oTypes[SO_NUMBER_COL] = typeof(string);
            m_oTypes[QTY_LOADED_COL] = typeof(double);
            m_oTypes[QTY_COL] = typeof(double);
            m_oTypes[WINDOW_COUNT_COL] = typeof(double);
            m_oTypes[CUSTOMER_COL] = typeof(string);
            m_oTypes[CITY_COL] = typeof(string);
            m_oTypes[STATE_COL] = typeof(string);
            m_oTypes[SHIP_ZONE_COL] = typeof(string);
            m_oTypes[DROP_NUMBER_COL] = typeof(double);
            m_oTypes[SHIPPING_METHOD_COL] = typeof(string);
            m_oTypes[CONTAINER_CODE_COL] = typeof(string);
            m_oTypes[MANIFESTPRINTED_COL] = typeof(string);
            m_oTypes[PACKINGSLIPPRINTED_COL] = typeof(string);
            m_oTypes[ADDRESS1_COL] = typeof(string);
            m_oTypes[ADDRESS2_COL] = typeof(string);
            m_oTypes[ADDRESS3_COL] = typeof(string);
            m_oTypes[TTLPACKAGINGWEIGHT_COL] = typeof(double);
            m_oTypes[PACKAGINGTYPE_COL] = typeof(string);

            // Clears any rows left from an earlier shipment; the Begin/EndUpdate pair avoids a
            // repaint during the clear.
            lvWorkOrderGroups.BeginUpdate();
            lvWorkOrderGroups.Items.Clear();
            lvWorkOrderGroups.EndUpdate();
        }

        /// <summary>
        /// Rebuilds every row from the shipment. When a group is passed, it first replaces the
        /// group in the shipment's list that has the same ID, so the shipment holds the updated
        /// object even if no full reload follows.
        /// </summary>
        private void PopulateListView(WorkOrderGroup oWorkOrderGroup)
        {
            //  Update our local copy of the WOGroup in case we don't get to full refresh (i.e. shipping module closed)
            if (oWorkOrderGroup != null)
            {
                if (m_oShipment.WorkOrderGroups.Count > 0)
                {
                    // Linear search by ID; only the first match is replaced, and a group with no
                    // match in the list is not added.
                    for (int index = 0; index < m_oShipment.WorkOrderGroups.Count; ++index)
                    {
                        WorkOrderGroup group = (WorkOrderGroup)m_oShipment.WorkOrderGroups[index];
                        if (group.ID == oWorkOrderGroup.ID)
                        {
                            m_oShipment.WorkOrderGroups[index] = oWorkOrderGroup;
                            break;
                        }
                    }
                }
            }

            // With no shipment the list is left empty.
            if (m_oShipment == null)
            {
                this.lvWorkOrderGroups.BeginUpdate();
                this.lvWorkOrderGroups.Items.Clear();
                this.lvWorkOrderGroups.EndUpdate();
                return;
            }

            // The rows are rebuilt from scratch inside one Begin/EndUpdate pair so the list
            // repaints once at the end and not once per row.
            this.lvWorkOrderGroups.BeginUpdate();
            this.lvWorkOrderGroups.Items.Clear();
            if (m_oShipment.WorkOrderGroups.Count > 0)
            {
                for (int woGroupIndex = 0; woGroupIndex < m_oShipment.WorkOrderGroups.Count; woGroupIndex++)
                {
                    WorkOrderGroup workOrderGroup = (WorkOrderGroup)m_oShipment.WorkOrderGroups[woGroupIndex];
                    // A group with a null or empty WorkOrders list gets no row, but it still uses
                    // up an index. Example: groups [A with no work orders, B] give B an Ordering
                    // of 1, and SaveWOGroupOrdering later renumbers B to 0 from its row position.
                    if ((workOrderGroup.WorkOrders != null) && (workOrderGroup.WorkOrders.Count > 0))
                    {
                        // All address, zone and packaging columns come from the group's first work
                        // order; the quantities, drop number, method, container and printed flags
                        // come from the group.
                        WorkOrder workOrder = (WorkOrder)workOrderGroup.WorkOrders[0];
                        // Only the leading number of the work order number is shown in the list view
                        string result = workOrder.WorkOrderNumber.Trim();
                        // Keeps only the text before the first space, e.g. "1234 A" becomes
                        // "1234"; a number with no space is shown whole.
                        int pos = result.IndexOf(" ");
                        if (pos > 0)
                        {
                            result =  result.Substring(0, pos);
                            result = result.Trim();
                        }
                        ListViewItem lvi = new ListViewItem(result);
                        lvi.SubItems.Add(workOrder.SalesOrderNumber);
                        lvi.SubItems.Add(workOrderGroup.QuantityLoaded.ToString());
                        lvi.SubItems.Add(workOrderGroup.Quantity.ToString());
                        lvi.SubItems.Add(workOrderGroup.TotalWindowCount.ToString());
                        lvi.SubItems.Add(workOrder.ShippingName);
                        lvi.SubItems.Add(workOrder.ShipAddress1);
                        lvi.SubItems.Add(workOrder.ShipAddress2);
                        lvi.SubItems.Add(workOrder.ShipAddress3);
                        lvi.SubItems.Add(workOrder.ShippingCity);
                        lvi.SubItems.Add(workOrder.ShippingState);
                        lvi.SubItems.Add(workOrder.ShippingZone2);
                        lvi.SubItems.Add(workOrderGroup.DropNumber.ToString());
                        lvi.SubItems.Add(workOrderGroup.ShippingMethod.ToString());
                        lvi.SubItems.Add(workOrderGroup.ContainerCode.ToString());
                        lvi.SubItems.Add((workOrderGroup.ManifestPrinted ? "Yes" : "No"));
                        lvi.SubItems.Add((workOrderGroup.PackingSlipPrinted ? "Yes" : "No"));
                        // Total packaging weight is the group quantity times the first work
                        // order's packaging weight, e.g. 4 × 2.5 shows as "10".
                        lvi.SubItems.Add(Convert.ToString(workOrderGroup.Quantity * workOrder.PackagingWeight));
                        lvi.SubItems.Add( workOrder.PackagingName.ToString());

                        // Each visible group's Ordering is reset to its position in the shipment's
                        // group list, discarding earlier reordering that was not copied back into
                        // the list.
                        workOrderGroup.Ordering = woGroupIndex;
                        // The group object itself is the row's Tag; every menu, button and drag
                        // handler reads groups back from Tag, so edits through a row change the
                        // shipment.
                        lvi.Tag = workOrderGroup;
                        this.lvWorkOrderGroups.Items.Add(lvi);
                    }
                }
            }
            this.lvWorkOrderGroups.EndUpdate();
        }

        /// <summary>
        /// Off the UI thread the call is marshalled with Invoke, which waits until the rebuild has
        /// finished on the UI thread. On the UI thread it rebuilds without replacing any group.
        /// </summary>
        private void PopulateListView()
        {
            if (this.InvokeRequired)
            {
                PopulateListViewDelegate popList = new PopulateListViewDelegate(PopulateListView);
                this.Invoke(popList);
                return;
            }
            PopulateListView(null);
        }
        /// <summary>
        /// Writes each row's position into its group's Ordering, e.g. the third row gets 2. It
        /// reads the current display order, so a column sort or an Up/Down move becomes the saved
        /// order.
        /// </summary>
        private void SaveWOGroupOrdering()
        {
            for (int index = 0; index < lvWorkOrderGroups.Items.Count; index++)
            {
                ListViewItem lvi = lvWorkOrderGroups.Items[index];
                WorkOrderGroup wogroup = (WorkOrderGroup)lvi.Tag;
                wogroup.Ordering = index;
            }
        }

        /// <summary>
        /// Collects the Tag groups of the selected rows into a new list; with no selection the list
        /// is empty and not null.
        /// </summary>
        private WorkOrderGroupList GetSelectedWOGroups()
        {
            ListViewItem lvi;
            WorkOrderGroupList selectedGroups = new WorkOrderGroupList();
            if (this.lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                for (int i = 0; i < this.lvWorkOrderGroups.SelectedItems.Count; i++)
                {
                    lvi = this.lvWorkOrderGroups.SelectedItems[i];
                    selectedGroups.Add((WorkOrderGroup)lvi.Tag);

                } // i
            } // if

            return selectedGroups;
        }
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.panel_upper = new System.Windows.Forms.Panel();
            this.panel_controls = new System.Windows.Forms.Panel();
            this.shipmentDetails1 = new ZALDETIA.SchedulerNET.Shipping.ShipmentDetails();
            this.shipmentSummary1 = new ZALDETIA.SchedulerNET.Shipping.ShipmentSummary();
            this.shipmentTrailer1 = new ZALDETIA.SchedulerNET.Shipping.ShipmentTrailer();
            this.panel_tabstrip = new System.Windows.Forms.Panel();
            this.tabStripPanel1 = new ActiproSoftware.Controls.TabStripPanel();
            this.panel_lower = new System.Windows.Forms.Panel();
            this.panellower_left = new System.Windows.Forms.Panel();
            this.lvWorkOrderGroups = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader10 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader15 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader16 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader17 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader11 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader12 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader13 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader14 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader18 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader19 = new System.Windows.Forms.ColumnHeader();
            this.contextMenu2 = new System.Windows.Forms.ContextMenu();
            this.miDropNumber = new System.Windows.Forms.MenuItem();
            this.miDash = new System.Windows.Forms.MenuItem();
            this.miQtyLoaded = new System.Windows.Forms.MenuItem();
            this.miLoadAll = new System.Windows.Forms.MenuItem();
            this.miReset = new System.Windows.Forms.MenuItem();
            this.miSetManifestPrinted = new System.Windows.Forms.MenuItem();
            this.miSetPackingSlipPrinted = new System.Windows.Forms.MenuItem();
            this.miPackagingType = new System.Windows.Forms.MenuItem();
            this.panellower_right = new System.Windows.Forms.Panel();
            this.btnDown = new System.Windows.Forms.Button();
            this.btnUp = new System.Windows.Forms.Button();
            this.btnOrderBy = new System.Windows.Forms.Button();
            this.contextMenu1 = new System.Windows.Forms.ContextMenu();
            this.miOrderByShipZone = new System.Windows.Forms.MenuItem();
            this.miOrderByDropNumber = new System.Windows.Forms.MenuItem();
            this.miOrderByBoth = new System.Windows.Forms.MenuItem();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panel_upper.SuspendLayout();
            this.panel_controls.SuspendLayout();
            this.panel_tabstrip.SuspendLayout();
            this.panel_lower.SuspendLayout();
            this.panellower_left.SuspendLayout();
            this.panellower_right.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel_upper
            // 
            this.panel_upper.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel_upper.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel_controls,
            this.panel_tabstrip});
            this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel_upper.Name = "panel_upper";
            this.panel_upper.Size = new System.Drawing.Size(704, 296);
            this.panel_upper.TabIndex = 0;
            // 
            // panel_controls
            // 
            this.panel_controls.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.shipmentDetails1,
            this.shipmentSummary1,
            this.shipmentTrailer1});
            this.panel_controls.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_controls.Location = new System.Drawing.Point(0, 24);
            this.panel_controls.Name = "panel_controls";
            this.panel_controls.Size = new System.Drawing.Size(702, 270);
            this.panel_controls.TabIndex = 4;
            // 
            // shipmentDetails1
            // 
            this.shipmentDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentDetails1.Name = "shipmentDetails1";
            this.shipmentDetails1.Size = new System.Drawing.Size(702, 270);
            this.shipmentDetails1.TabIndex = 2;
            this.shipmentDetails1.Visible = false;
            // 
            // shipmentSummary1
            // 
            this.shipmentSummary1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentSummary1.Name = "shipmentSummary1";
            this.shipmentSummary1.Size = new System.Drawing.Size(702, 270);
            this.shipmentSummary1.TabIndex = 1;
            // 
            // shipmentTrailer1
            // 
            this.shipmentTrailer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentTrailer1.Name = "shipmentTrailer1";
            this.shipmentTrailer1.Size = new System.Drawing.Size(702, 270);
            this.shipmentTrailer1.TabIndex = 3;
            this.shipmentTrailer1.Visible = false;
            // 
            // panel_tabstrip
            // 
            this.panel_tabstrip.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tabStripPanel1});
            this.panel_tabstrip.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel_tabstrip.Name = "panel_tabstrip";
            this.panel_tabstrip.Size = new System.Drawing.Size(702, 24);
            this.panel_tabstrip.TabIndex = 3;
            // 
            // tabStripPanel1
            // 
            this.tabStripPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabStripPanel1.Items.AddRange(new ActiproSoftware.Controls.TabStripPanelItem[] {
            new ActiproSoftware.Controls.TabStripPanelItem("Summary", -1, null, this.shipmentSummary1),
            new ActiproSoftware.Controls.TabStripPanelItem("Shipment", -1, null, this.shipmentDetails1),
            new ActiproSoftware.Controls.TabStripPanelItem("Trailer", -1, null, this.shipmentTrailer1)});
            this.tabStripPanel1.Name = "tabStripPanel1";
            this.tabStripPanel1.Size = new System.Drawing.Size(702, 24);
            this.tabStripPanel1.TabIndex = 0;
            // 
            // panel_lower
            // 
            this.panel_lower.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel_lower.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panellower_left,
            this.panellower_right,
            this.btnOrderBy});
            this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_lower.Location = new System.Drawing.Point(0, 296);
            this.panel_lower.Name = "panel_lower";
            this.panel_lower.Size = new System.Drawing.Size(704, 168);
            this.panel_lower.TabIndex = 2;
            // 
            // panellower_left
            // 
            this.panellower_left.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lvWorkOrderGroups});
            this.panellower_left.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panellower_left.Name = "panellower_left";
            this.panellower_left.Size = new System.Drawing.Size(662, 166);
            this.panellower_left.TabIndex = 9;
            // 
            // lvWorkOrderGroups
            // 
            this.lvWorkOrderGroups.AllowDrop = true;
            this.lvWorkOrderGroups.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader10,
            this.columnHeader5,
            this.columnHeader15,
            this.columnHeader16,
            this.columnHeader17,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader8,
            this.columnHeader9,
            this.columnHeader11,
            this.columnHeader12,
            this.columnHeader13,
            this.columnHeader14,
            this.columnHeader18,
            this.columnHeader19});			
            this.lvWorkOrderGroups.ContextMenu = this.contextMenu2;
            this.lvWorkOrderGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvWorkOrderGroups.FullRowSelect = true;
            this.lvWorkOrderGroups.HideSelection = false;
            this.lvWorkOrderGroups.Name = "lvWorkOrderGroups";
            this.lvWorkOrderGroups.Size = new System.Drawing.Size(662, 166);
            this.lvWorkOrderGroups.TabIndex = 6;
            this.lvWorkOrderGroups.View = System.Windows.Forms.View.Details;
            this.lvWorkOrderGroups.DragDrop += new System.Windows.Forms.DragEventHandler(this.lvWorkOrderGroups_DragDrop);
            this.lvWorkOrderGroups.DragEnter += new System.Windows.Forms.DragEventHandler(this.lvWorkOrderGroups_DragEnter);
            this.lvWorkOrderGroups.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvWorkOrderGroups_ColumnClick);
            this.lvWorkOrderGroups.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lvWorkOrderGroups_ItemDrag);
            this.columnHeader1.Text = "WO#";
            this.columnHeader1.Width = 50;
            this.columnHeader2.Text = "SO#";
            this.columnHeader2.Width = 50;
            this.columnHeader3.Text = "Qty Loaded";
            this.columnHeader3.Width = 70;
            this.columnHeader4.Text = "Qty";
            this.columnHeader4.Width = 50;
            this.columnHeader10.Text = "Window Count";
            this.columnHeader10.Width = 85;
            this.columnHeader5.Text = "Shipping Name";
            this.columnHeader5.Width = 70;			
            this.columnHeader15.Text = "Address1";
			this.columnHeader16.Text = "Address2";
			this.columnHeader17.Text = "Address3";
            this.columnHeader6.Text = "City";
            this.columnHeader7.Text = "State";
            this.columnHeader8.Text = "Ship Zone";
            this.columnHeader8.Width = 80;
            this.columnHeader9.Text = "Drop#";
            this.columnHeader11.Text = "Shipping Method";
            this.columnHeader11.Width = 100;
            this.columnHeader12.Text = "Container Code";
            this.columnHeader12.Width = 100;
            this.columnHeader13.Text = "Manifest Printed";
            this.columnHeader13.Width = 40;
            this.columnHeader14.Text = "PackingSlip Printed";
			this.columnHeader14.Width = 40;
			this.columnHeader18.Text = "Total Packaging Weight";
			this.columnHeader19.Text = "Packaging Type";
			// 
			// contextMenu2
			// 
            this.contextMenu2.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.miDropNumber,
																						 this.miDash,
																						 this.miQtyLoaded,
																						 this.miLoadAll,
																						 this.miReset,
																						 this.miSetManifestPrinted,
																						 this.miSetPackingSlipPrinted,
																						 this.miPackagingType});
			this.contextMenu2.Popup += new System.EventHandler(this.contextMenu2_Popup);
			// 
			// miDropNumber
			// 
			this.miDropNumber.Index = 0;
			this.miDropNumber.Text = "Drop Number";
			this.miDropNumber.Click += new System.EventHandler(this.miDropNumber_Click);
			// 
			// miDash
			// 
			this.miDash.Index = 1;
			this.miDash.Text = "-";
			this.miDash.Visible = false;
			// 
			// miQtyLoaded
			// 
			this.miQtyLoaded.Index = 2;
			this.miQtyLoaded.Text = "Load";
			this.miQtyLoaded.Visible = false;
			this.miQtyLoaded.Click += new System.EventHandler(this.miQtyLoaded_Click);
			// 
			// miLoadAll
			// 
			this.miLoadAll.Index = 3;
			this.miLoadAll.Text = "Load All";
			this.miLoadAll.Click += new System.EventHandler(this.miLoadAll_Click);
			// 
			// miReset
			// 
			this.miReset.Index = 4;
			this.miReset.Text = "Reset";
			this.miReset.Click += new System.EventHandler(this.miReset_Click);
			// 
			// miSetManifestPrinted
			// 
			this.miSetManifestPrinted.Index = 5;
			this.miSetManifestPrinted.Text = "Set Manifest Printed";
			this.miSetManifestPrinted.Click += new System.EventHandler(this.miSetManifestPrinted_Click);
			// 
			// miSetPackingSlipPrinted
			// 
			this.miSetPackingSlipPrinted.Index = 6;
			this.miSetPackingSlipPrinted.Text = "Set Packing Slip Printed ";
			this.miSetPackingSlipPrinted.Click += new System.EventHandler(this.miSetPackingSlipPrinted_Click);
			// 
			// miPackagingType
			// 
			this.miPackagingType.Index = 7;
			this.miPackagingType.Text = "Packaging Type";
			this.miPackagingType.Click += new System.EventHandler(this.miPackagingType_Click);
			// 
			// panellower_right
			// 
			this.panellower_right.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.btnDown,
            this.btnUp});
			this.panellower_right.Dock = System.Windows.Forms.DockStyle.Right;
			this.panellower_right.Location = new System.Drawing.Point(662, 0);
			this.panellower_right.Name = "panellower_right";
			this.panellower_right.Size = new System.Drawing.Size(40, 166);
			this.panellower_right.TabIndex = 10;
			// 
			// btnDown
			// 
			this.btnDown.Location = new System.Drawing.Point(5, 80);
			this.btnDown.Name = "btnDown";
			this.btnDown.Size = new System.Drawing.Size(32, 40);
			this.btnDown.TabIndex = 9;
			this.btnDown.Text = "Dn";
			this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
			// 
			// btnUp
			// 
			this.btnUp.Location = new System.Drawing.Point(5, 32);
			this.btnUp.Name = "btnUp";
			this.btnUp.Size = new System.Drawing.Size(32, 40);
			this.btnUp.TabIndex = 8;
			this.btnUp.Text = "Up";
			this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
			// 
			// btnOrderBy
			// 
			this.btnOrderBy.ContextMenu = this.contextMenu1;
			this.btnOrderBy.Location = new System.Drawing.Point(640, 144);
			this.btnOrderBy.Name = "btnOrderBy";
			this.btnOrderBy.Size = new System.Drawing.Size(64, 23);
			this.btnOrderBy.TabIndex = 8;
			this.btnOrderBy.Text = "Order By";
			this.btnOrderBy.Visible = false;
			this.btnOrderBy.Click += new System.EventHandler(this.btnOrderBy_Click);
			// 
			// contextMenu1
			// 
            this.contextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.miOrderByShipZone,
																						  this.miOrderByDropNumber,
																						  this.miOrderByBoth});
			// 
			// miOrderByShipZone
			// 
			this.miOrderByShipZone.Index = -1;
			this.miOrderByShipZone.Text = "Ship Zone";
			this.miOrderByShipZone.Click += new System.EventHandler(this.miOrderByShipZone_Click);
			// 
			// miOrderByDropNumber
			// 
			this.miOrderByDropNumber.Index = -1;
			this.miOrderByDropNumber.Text = "Drop#";
			this.miOrderByDropNumber.Click += new System.EventHandler(this.miOrderByDropNumber_Click);
			// 
			// miOrderByBoth
			// 
			this.miOrderByBoth.Index = -1;
			this.miOrderByBoth.Text = "Both";
			this.miOrderByBoth.Click += new System.EventHandler(this.miOrderByBoth_Click);
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Location = new System.Drawing.Point(0, 296);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(704, 3);
			this.splitter1.TabIndex = 3;
			this.splitter1.TabStop = false;
			// 
			// AddEditShipmentControl
			// 
			this.AutoScroll = true;
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.splitter1,
            this.panel_lower,
            this.panel_upper});
			this.Name = "AddEditShipmentControl";
			this.Size = new System.Drawing.Size(704, 464);
			this.panel_upper.ResumeLayout(false);
			this.panel_controls.ResumeLayout(false);
			this.panel_tabstrip.ResumeLayout(false);
			this.panel_lower.ResumeLayout(false);
			this.panellower_left.ResumeLayout(false);
			this.panellower_right.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Moves only the first selected row up by one. Setting the sorter to null first stops the
		/// list from re-sorting the reinserted item back into place. Example: the row at index 3 is
		/// removed and reinserted at 2, then all Ordering values are rewritten. Dirty fires only
		/// when the row really moved, but SaveWorkOrderGroupOrdering fires for any selection,
		/// including a row already at the top.
		/// </summary>
		private void btnUp_Click(object sender, System.EventArgs e)
		{
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                ListViewItem current = lvWorkOrderGroups.SelectedItems[0];

                int index = lvWorkOrderGroups.Items.IndexOf(current);
                if (index > 0)
                {
                    lvWorkOrderGroups.ListViewItemSorter = null;
                    lvWorkOrderGroups.Items.RemoveAt(index);
                    index--;
                    lvWorkOrderGroups.Items.Insert(index, current);

                    SaveWOGroupOrdering();

                    // enable the Save and Cancel buttons
                    if (Dirty != null)
                        Dirty();
                }
                // if
                current.Selected = true;
                // Reselecting and scrolling to the row keeps it selected, so repeated clicks keep
                // moving the same row.
                current.Focused = true;
                current.EnsureVisible();
                if (this.SaveWorkOrderGroupOrdering != null)
                    this.SaveWorkOrderGroupOrdering(this.m_oShipment);
            }
		}

		/// <summary>
		/// Mirror of btnUp_Click: the first selected row moves down by one unless it is already
		/// last, e.g. index 2 goes to 3 in a list of five rows.
		/// </summary>
		private void btnDown_Click(object sender, System.EventArgs e)
		{
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                ListViewItem current = lvWorkOrderGroups.SelectedItems[0];

                int index = lvWorkOrderGroups.Items.IndexOf(current);
                if (index < lvWorkOrderGroups.Items.Count - 1)
                {
                    lvWorkOrderGroups.ListViewItemSorter = null;
                    lvWorkOrderGroups.Items.RemoveAt(index);
                    index++;
                    lvWorkOrderGroups.Items.Insert(index, current);

                    SaveWOGroupOrdering();

                    // enable the Save and Cancel buttons
                    if (Dirty != null)
                        Dirty();
                }
                // if
                current.Selected = true;
                current.Focused = true;
                current.EnsureVisible();
                if (this.SaveWorkOrderGroupOrdering != null)
                    this.SaveWorkOrderGroupOrdering(this.m_oShipment);
            }
		}

		private void btnOrderBy_Click(object sender, System.EventArgs e)
		{
		}

        /// <summary>
        /// Calls SortMe on the group list and rebuilds the rows, which writes the new sequence into
        /// each group's Ordering, then marks the shipment dirty. The drop-number and both-keys
        /// items below run exactly the same steps.
        /// </summary>
        private void miOrderByShipZone_Click(object sender, System.EventArgs e)
        {
            m_oShipment.WorkOrderGroups.SortMe();
            PopulateListView();
            // enable the Save and Cancel buttons
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Same steps as the ship-zone item: SortMe, rebuild, Dirty.
        /// </summary>
        private void miOrderByDropNumber_Click(object sender, System.EventArgs e)
        {
            m_oShipment.WorkOrderGroups.SortMe();
            PopulateListView();
            // enable the Save and Cancel buttons
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Same steps as the ship-zone item: SortMe, rebuild, Dirty.
        /// </summary>
        private void miOrderByBoth_Click(object sender, System.EventArgs e)
        {
            m_oShipment.WorkOrderGroups.SortMe();
            PopulateListView();
            // enable the Save and Cancel buttons
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// A click on a new column sorts it ascending; a second click on the same column flips the
        /// direction, e.g. Qty clicked twice gives ascending and then descending. The comparer uses
        /// the column's type from m_oTypes. Dirty is raised because SaveInput later stores the
        /// displayed order into the groups.
        /// </summary>
        private void lvWorkOrderGroups_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            Type columnType = m_oTypes[e.Column];

            // determine whether we just clicked the SAME column
            if (e.Column != m_iColumn)
            {
                //   set the sort order to ascending by default
                m_iColumn = e.Column;
                m_eSortOrder = SortOrder.Ascending;
            } // if
            else
            {
                // reverse the current sort direction for this column
                if (m_eSortOrder == SortOrder.Ascending)
                {
                    m_eSortOrder = SortOrder.Descending;
                } // if
                else
                {
                    m_eSortOrder = SortOrder.Ascending;
                }
            }
            lvWorkOrderGroups.ListViewItemSorter = new TormeVex.ListViewItemComparer(e.Column, m_eSortOrder, columnType);

            // enable the Save and Cancel buttons
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Saves the trailer tab's input and then redraws the details tab from the shipment, so the
        /// details tab shows the trailer's saved values.
        /// </summary>
        private void OnRefreshData()
        {
            this.shipmentTrailer1.SaveInput();
            this.shipmentDetails1.RefreshControl(m_oShipment);
        }

        // Pass the dirty notification on
        private void OnDirty()
        {
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Forwards the summary's request together with the shipment this control currently holds.
        /// </summary>
        private void OnPrintExceptionReport()
        {
            this.PrintExceptionReport(this.m_oShipment);
        }

        /// <summary>
        /// Resolves the method name against the list loaded in Initialize; an unknown name changes
        /// nothing. Otherwise every work order gets the method's name and ID, each group's method
        /// text becomes the single name, and the rows are rebuilt.
        /// </summary>
        private void OnOverrideShipMethod(string newShipMethod)
        {
            ShippingMethod sm = MyUtilities.FindSelectedShipMethod(m_alShippingMethods, newShipMethod);
            if (sm == null)
            {
                return;
            }

            foreach (WorkOrderGroup wg in m_oShipment.WorkOrderGroups)
            {
                foreach (WorkOrder wo in wg.WorkOrders)
                {
                    wo.ShippingMethod2 = sm.Name;
                    wo.ShippingMethod2ID = sm.ShippingMethodID;
                }
                wg.ShippingMethod = sm.Name;
            }
            PopulateListView();
        }

        /// <summary>
        /// Unknown zone names are ignored. Only work orders get the new zone name and ID; the Ship
        /// Zone column reads the first work order's zone, so the rebuild shows the change.
        /// </summary>
        private void OnOverrideShipZone(string newShipZone)
        {
            ShippingZone sz = MyUtilities.FindSelectedShipZone(m_alShippingZones, newShipZone);
            if (sz == null)
            {
                return;
            }

            foreach (WorkOrderGroup wg in m_oShipment.WorkOrderGroups)
            {
                foreach (WorkOrder wo in wg.WorkOrders)
                {
                    wo.ShippingZone2 = sz.Name;
                    wo.ShippingZone2ID = sz.ShippingZoneID;
                }
            }
            PopulateListView();
        }

        /// <summary>
        /// The tracking number is written to every work order as given, with no lookup, so an empty
        /// string also overwrites existing values.
        /// </summary>
        private void OnOverrideTrackingNumber(string newTrackingNumber)
        {
            foreach (WorkOrderGroup wg in m_oShipment.WorkOrderGroups)
            {
                foreach (WorkOrder wo in wg.WorkOrders)
                {
                    wo.TrackingNumber = newTrackingNumber;
                }
            }
            PopulateListView();
        }

        /// <summary>
        /// Passes the details tab's trailer-needed flag on to the trailer tab.
        /// </summary>
        private void OnShippingMethodChanged(object sender, bool isTrailerNeeded, System.EventArgs e)
        {
            this.shipmentTrailer1.SetIsTrailerNeeded(isTrailerNeeded);
        }

        /// <summary>
        /// Adds work orders to the shipment. In the AddEditShipment form, drop numbers are assigned
        /// before the data access add, and afterwards every group's window count, drop number,
        /// method, zone and tracking number are recomputed and the list is rebuilt. In other forms
        /// only the add and Dirty happen.
        /// </summary>
        private void OnAddWorkOrders(WorkOrderList workOrders)
        {
            // Set Drop Number
            if (ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
            {
                // First pass clears the drop number and both printed flags on every incoming work
                // order, so each one gets a fresh drop number below.
                for (int i1 = 0; i1 < workOrders.Count; i1++)
                {
                    WorkOrder wor1 = (WorkOrder)workOrders[i1];
                    wor1.DropNumber = 0;
                    wor1.WOManifestPrinted = 0;
                    wor1.WOPackingSlipPrinted = 0;
                }

                int intMaxDropNumber = 0;
                // Counter for new drop numbers, starting from the value FindGlobalDropNumber
                // returns for the existing groups.
                intMaxDropNumber = AdvancedShippingControl.FindGlobalDropNumber(m_oShipment.WorkOrderGroups);

                for (int i = 0; i < workOrders.Count; i++)
                {
                    WorkOrder wor = (WorkOrder)workOrders[i];
                    if (wor.DropNumber == 0)
                    {
                        // A client found among the shipment's groups reuses its drop number; -1
                        // means no such client, and the next number is taken. Example: counter 3,
                        // client X not in the shipment gets 4, and X's other incoming work orders
                        // get 4 from the inner loop, so the outer loop skips them. A new client Y
                        // then gets 5.
                        int intDropNumber = AdvancedShippingControl.GetDropNumberByClient(m_oShipment.WorkOrderGroups, wor.ClientID.ToString());

                        if (intDropNumber == -1)
                        {
                            intMaxDropNumber++;
                            intDropNumber = intMaxDropNumber;
                        } // if

                        workOrders[i].DropNumber = intDropNumber;

                        //   Alter all the WorkOrders for that Client.
                        for (int i1 = 0; i1 < workOrders.Count; i1++)
                        {
                            WorkOrder wor1 = (WorkOrder)workOrders[i1];
                            if (wor1.ClientID == wor.ClientID)
                            {
                                workOrders[i1].DropNumber =wor.DropNumber;
                            }
                        }
                    } // if
                }
            }

            // The shipment is passed by ref, so this call can replace the reference this control
            // holds; everything below reads m_oShipment again.
            m_oDataAccess.AddWorkOrders(ref m_oShipment, workOrders);

            // Set Window Counts and Shipping Method
            if (ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
            {
                // The override method and zone apply only when the details tab has a non-empty
                // value that resolves in the loaded lists; otherwise each work order keeps its own
                // method and zone.
                ShippingMethod sm = null;
                if (this.shipmentDetails1.NewShippingMethod.Length > 0)
                {
                    sm = MyUtilities.FindSelectedShipMethod(m_alShippingMethods, this.shipmentDetails1.NewShippingMethod);
                }
                ShippingZone sz = null;
                if (this.shipmentDetails1.NewShippingZone.Length > 0)
                {
                    sz = MyUtilities.FindSelectedShipZone(m_alShippingZones, this.shipmentDetails1.NewShippingZone);
                }
                // The details tab's tracking number is written to every work order in every group,
                // even when it is empty.
                string TrackingNumber = this.shipmentDetails1.NewTrackingNumber;
                for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
                {
                    WorkOrderGroup wog = (WorkOrderGroup)m_oShipment.WorkOrderGroups[i];

                    // Per group: the window count is the sum over its work orders and the drop
                    // number is their maximum, e.g. drops 2 and 5 give 5. Without an override, the
                    // group's method text lists the distinct work-order methods in first-seen
                    // order, joined with ", ", such as "A, B".
                    int WindowCount = 0;
                    int DropNumber = 0;
                    ArrayList arrShipMethods = new ArrayList();
                    for (int j = 0; j < wog.WorkOrders.Count; j++)
                    {
                        WorkOrder wo = (WorkOrder)wog.WorkOrders[j];

                        WindowCount += wo.TotalWindowCount;
                        if (DropNumber < wo.DropNumber)
                        {
                            DropNumber = wo.DropNumber;
                        } // if

                        wo.TrackingNumber = TrackingNumber;
                        if (sm != null)
                        {
                            wo.ShippingMethod2 = sm.Name;
                            wo.ShippingMethod2ID = sm.ShippingMethodID;
                        }
                        else
                        {
                            // IndexOf == -1 adds each method name only once, so five work orders
                            // sharing one method produce that name a single time.
                            if (arrShipMethods.IndexOf(wo.ShippingMethod2) == -1)
                            {
                                arrShipMethods.Add(wo.ShippingMethod2);
                            } // if
                        }

                        if (sz != null)
                        {
                            wo.ShippingZone2 = sz.Name;
                            wo.ShippingZone2ID = sz.ShippingZoneID;
                        }
                    }
                    if (sm != null)
                    {
                        wog.ShippingMethod = sm.Name;
                    }
                    else
                    {
                        String strShipMethod = String.Empty;
                        for (int j = 0; j < arrShipMethods.Count; j++)
                        {
                            strShipMethod += arrShipMethods[j].ToString();
                            if (j < arrShipMethods.Count - 1)
                            {
                                strShipMethod += ", ";
                            } // if
                        } // for
                        wog.ShippingMethod = strShipMethod;
                    }
                    wog.DropNumber = DropNumber;
                    wog.TotalWindowCount = WindowCount;
                }

                PopulateListView();
            }
            // Dirty is raised in every parent form, including when the data access add is the only
            // change.
            if (Dirty != null)
                Dirty();
        }

        /// <summary>
        /// Drag-out of selected groups, allowed only with the drag permission and when the
        /// closed-shipment lock, recomputed here, is off. DoDragDrop returns after the drop
        /// finishes, and the code then reads DragNDropSuccess, DragNDropTo, StatusMove and
        /// ShipmentID from the same list object it passed, so the drop target's writes to that list
        /// decide what happens next.
        /// </summary>
        private void lvWorkOrderGroups_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            // Only allowed with add or edit permission
            if (m_bDragDrop == true)
            {
                ShipmentStatusShipped = false;
                if ((m_oConfig.CanRemoveWorkOrderOnShipmentClose == false)
                    && (m_oShipment != null)
                    && (m_oShipment.Status == ShipmentStatus.Shipped))
                {
                    ShipmentStatusShipped = true;
                }

                if (ShipmentStatusShipped == false)
                {
                    WorkOrderGroupList woGroups = this.GetSelectedWOGroups();
                    // Drag Operation only for remove from one shipment and add into another shipment
                    lvWorkOrderGroups.DoDragDrop(woGroups, DragDropEffects.Move);
                    // determine if the workorder were put on another shipment
                    if ((woGroups.DragNDropSuccess) && (woGroups.Count > 0))
                    {
                        // Must remove WorkOrder from selected Shipment.
                        string sRefreshShipID = Guid.Empty.ToString();
                        // Dropped on baseShippingControl1: StatusMove 1 removes the groups from
                        // their shipment and 2 moves them to the list's ShipmentID. Dropped on
                        // advancedShippingControl1: they move to the ShipmentID of the first
                        // group. For any other target name no remove or move call is made.
                        if (woGroups.DragNDropTo == "baseShippingControl1")
                        {
                            if (woGroups.StatusMove == 1)
                            {
                                m_oDataAccess.RemoveWOGroupFromShipment(woGroups);
                            }
                            else if (woGroups.StatusMove == 2)
                            {
                                m_oDataAccess.MoveWOGroupToDiffShipment(woGroups, woGroups.ShipmentID);
                                sRefreshShipID = woGroups.ShipmentID;
                            } // else
                        } // if
                        else if (woGroups.DragNDropTo == "advancedShippingControl1")
                        {
                            WorkOrderGroup woGroup = (WorkOrderGroup)woGroups[0];
                            m_oDataAccess.MoveWOGroupToDiffShipment(woGroups, woGroup.ShipmentID);
                            sRefreshShipID = woGroup.ShipmentID;
                        } // else if

                        // reset the manifest and pack list printed flag
                        for (int i = 0; i < woGroups.Count; i++)
                        {
                            WorkOrderGroup woGroup = (WorkOrderGroup)woGroups[i];
                            for (int j = 0; j < woGroup.WorkOrders.Count; j++)
                            {
                                WorkOrder workOrder = (WorkOrder)woGroup.WorkOrders[j];
                                workOrder.WOManifestPrinted = 0;
                                workOrder.WOPackingSlipPrinted = 0;
                                m_oDataAccess.UpdateManifestPackingSlipPrintedforWorkOrders(workOrder);
                            } // for
                        } // for

                        // Update Shipment Status
                        int nShipmentStatus = -1;
                        int nShipmentStatus2 = -1;

                        if (woGroups.DragNDropTo == "baseShippingControl1")
                        {
                            if (woGroups.StatusMove == 1)
                            {
                                // A shipment whose ID is the empty Guid has no database status to
                                // recompute, so the status stays -1.
                                if (m_oShipment.ID != Guid.Empty.ToString())
                                {
                                    nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null,
                                        m_oShipment.ID);
                                }

                                // The source shipment is reported with its new status and no
                                // second shipment, and the removed groups are announced
                                // separately.
                                this.OnRefreshShipment(m_oShipment.ID, nShipmentStatus, -1, String.Empty,
                                    -1, -1);

                                if (this.RefreshRemovedWorkOrderGroup != null)
                                    this.RefreshRemovedWorkOrderGroup(woGroups, String.Empty);
                            } // if
                            else if (woGroups.StatusMove == 2)
                            {
                                if (m_oShipment.ID != Guid.Empty.ToString())
                                {
                                    nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null,
                                        m_oShipment.ID);
                                }

                                // For a move, both the source and the target shipment get their
                                // statuses recomputed and are reported in one OnRefreshShipment
                                // call.
                                if (sRefreshShipID != Guid.Empty.ToString())
                                {
                                    nShipmentStatus2 = m_oDataAccess.UpdateShipmentStatus(null,
                                        sRefreshShipID);
                                }

                                this.OnRefreshShipment(m_oShipment.ID,
                                    nShipmentStatus, -1, sRefreshShipID, nShipmentStatus2, -1);
                            } // else if
                        } // if
                        else if (woGroups.DragNDropTo == "advancedShippingControl1")
                        {
                            // Same two-shipment status update and report as a StatusMove 2 move
                            // onto baseShippingControl1.
                            if (m_oShipment.ID != Guid.Empty.ToString())
                            {
                                nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null,
                                    m_oShipment.ID);
                            }

                            if (sRefreshShipID != Guid.Empty.ToString())
                            {
                                nShipmentStatus2 = m_oDataAccess.UpdateShipmentStatus(null,
                                    sRefreshShipID);
                            }

                            this.OnRefreshShipment(m_oShipment.ID,
                                nShipmentStatus, -1, sRefreshShipID, nShipmentStatus2, -1);
                        } // else if
                    }
                }
                else
                    ZALDETIABox.Show("You can't remove this workorders, because this shipment have been closed !",
                        "Warning", MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Drop-in of a WorkOrderList, allowed only with the drag permission. A Shipped shipment
        /// refuses the drop with a warning; this check uses only the status and not the
        /// configuration flag that the drag-out lock uses. Before asking, the code works out
        /// whether the zone or method differs and, when the configuration enables it, whether load
        /// capacity is exceeded, and passes both to the MoveWorkOrders dialog.
        /// </summary>
        private void lvWorkOrderGroups_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {

            // If we have edit or add rights then allow this function
            if (m_bDragDrop == true)
            {
                if (e.Data.GetDataPresent(typeof(WorkOrderList)))
                {
                    WorkOrderList woList = (WorkOrderList)e.Data.GetData(typeof(WorkOrderList));
                    if (m_oShipment.Status != ShipmentStatus.Shipped)
                    {
                        bool DiffShipMethod = false;
                        DiffShipMethod = !MyUtilities.IsShipZoneNShipMethodMatch(m_oShipment.ShippingZoneID,
                            m_oShipment.ShippingMethodID, woList);

                        bool IsOverCapacity = false;
                        if (m_oConfig.ShipmentOverCapacity)
                        {
                            IsOverCapacity = MyUtilities.OverLoadCapacity(woList, m_oShipment);
                            MyUtilities.OverAreaCapacity(woList, m_oShipment);
                        }

                        MoveWorkOrders mwo = new MoveWorkOrders();
                        mwo.Initialize(woList, m_oShipment.ShipmentNumber, m_oShipment.Status,
                            DiffShipMethod, IsOverCapacity, m_oShipment.WorkOrderGroups);
                        // Only a Yes answer changes anything; any other answer just closes and
                        // disposes the dialog.
                        DialogResult res = mwo.ShowDialog(this);

                        if (res == DialogResult.Yes)
                        {
                            // Removes work orders whose status is Started, Scheduled or AtRisk.
                            // Walking backwards keeps RemoveAt from skipping items: in [a, b, c]
                            // with b Started, c is checked, then b is removed, and then a is
                            // checked.
                            for (int i = woList.Count - 1; 0 <= i; i--)
                            {
                                WorkOrder wo = (WorkOrder)woList[i];
                                if ((wo.CurrentScheduledStatus == ScheduledStatus.Started)
                                    || (wo.CurrentScheduledStatus == ScheduledStatus.Scheduled)
                                    || (wo.CurrentScheduledStatus == ScheduledStatus.AtRisk))
                                {
                                    woList.RemoveAt(i);
                                } // if
                            }  // for

                            // Repaints the control after the modal dialog closes, before the
                            // slower database work starts.
                            Refresh();

                            // Marks success on the dropped list object so the drag source sees it
                            // when its own DoDragDrop returns.
                            woList.DragNDropSuccess = true;
                            // Remove WorkOrder from WorkOrderGroup
                            m_oDataAccess.RemoveWorkOrderFromExistWorkOrderGroup(m_oShipment, woList);

                            this.OnAddWorkOrders(woList);

                            // Groups flagged with StatusUpdate are written through
                            // AddSmartWOGroup.
                            for (int j = 0; j < m_oShipment.WorkOrderGroups.Count; j++)
                            {
                                WorkOrderGroup smartWog = (WorkOrderGroup)m_oShipment.WorkOrderGroups[j];
                                if (smartWog.StatusUpdate)
                                {
                                    m_oDataAccess.AddSmartWOGroup(smartWog);
                                }
                            }

                            int nShipmentStatus = -1;
                            if (m_oShipment.ID != Guid.Empty.ToString())
                            {
                                nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null,
                                    m_oShipment.ID);
                            }

                            this.OnRefreshShipment(m_oShipment.ID,
                                nShipmentStatus, m_WindowCount, String.Empty, -1, -1);
                        } // if
                        if (mwo != null)
                        {
                            mwo.Dispose();
                            mwo.Close();
                            mwo = null;
                        } // if
                    } // if
                    else
                        ZALDETIABox.Show("You can't add WorkOrder into Closed Shipment !",
                            "Warning");
                } // if
            }
        }

        /// <summary>
        /// Sets the Move effect only for a WorkOrderList payload and only with the drag permission;
        /// otherwise the effect stays None, which refuses the drop so DragDrop is not raised.
        /// </summary>
        private void lvWorkOrderGroups_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {

            // If we have edit or add rights then allow this function
            if (m_bDragDrop == true)
            {
                if (e.Data.GetDataPresent(typeof(WorkOrderList)))
                {
                    e.Effect = DragDropEffects.Move;
                } // if
            }
        }

        /// <summary>
        /// Edits the loaded quantity of the first selected group through the AddQuantityLoaded
        /// dialog. The entered value is read before the dialog is closed and disposed, and only an
        /// OK result applies it.
        /// </summary>
        private void miQtyLoaded_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0)
            {
                return;
            }   // if

            ListViewItem lvi = lvWorkOrderGroups.SelectedItems[0];
            WorkOrderGroup wog = (WorkOrderGroup)lvi.Tag;

            AddQuantityLoaded aql = new AddQuantityLoaded();
            aql.Initialize(wog);
            aql.ShowDialog(this);

            int newQuantity = aql.QuantityLoaded;
            // Add Quantity Loaded
            bool IncreaseQty = false;
            if (aql.DialogResult == DialogResult.OK)
            {
                IncreaseQty = true;
            } // if
            aql.Close();
            aql.Dispose();
            aql = null;

            if (IncreaseQty == true)
            {
                this.Refresh();
                // Update WOGroupQtyLoaded
                ConfiguratorTypes configType = ConfiguratorTypes.Counted;
                // The configurator type comes from the group's first work order; a group with no
                // work orders is handled as Counted.
                if (wog.WorkOrders.Count > 0)
                {
                    configType = ((WorkOrder)wog.WorkOrders[0]).ConfiguratorType;
                } // if

                // Counted groups add the entered amount to what is already loaded, e.g. 3 + 2 = 5;
                // other types replace the value with the entered amount.
                if (configType == ConfiguratorTypes.Counted)
                {
                    wog.QuantityLoaded = wog.QuantityLoaded + Convert.ToDouble(newQuantity);
                }
                else
                {
                    // wog.QuantityLoaded is not used for count
                    wog.QuantityLoaded = Convert.ToDouble(newQuantity);
                }

                // The new group quantity is written before the per-work-order load flags are
                // worked out.
                m_oDataAccess.UpdateWOGroupQtyLoaded(wog.ID,
                    wog.QuantityLoaded);

                double newQ = Convert.ToDouble(newQuantity);

                // Update WorkOrder Load Status
                for (int j = 0; j < wog.WorkOrders.Count; j++)
                {
                    bool docklead = false;
                    bool sgroup = false;

                    WorkOrder wo = (WorkOrder)wog.WorkOrders[j];
                    // Non-counted: the first QuantityLoaded work orders are marked loaded and the
                    // rest unloaded, e.g. 2 loaded out of 4 marks j = 0 and 1 and clears j = 2 and
                    // 3, and every work order is written. Counted: the first unloaded work order
                    // whose quantity equals the entered amount is marked loaded, and the amount
                    // drops to 0 so no later one matches. If the group is fully loaded, every work
                    // order is marked loaded; any other work order is left untouched.
                    if (configType != ConfiguratorTypes.Counted)
                    {
                        if (j < wog.QuantityLoaded)
                        {
                            docklead = true;
                        }
                        else
                        {
                            docklead = false;
                        }

                        sgroup = true;
                    }
                    else if ((newQ == wo.WorkOrderQty) && (!wo.IsLoaded))
                    {
                        newQ -= wo.WorkOrderQty;
                        docklead = true;
                        sgroup = true;
                    }
                    // When the whole quantity is loaded every work order is marked as loaded
                    else if (wog.QuantityLoaded == wog.Quantity)
                    {
                        docklead = true;
                        sgroup = true;
                    }


                    
                    if (sgroup)
                    {
                        // docklead is passed by ref and the value after the call becomes IsLoaded,
                        // so the stored flag is whatever the data access call leaves in it.
                        m_oDataAccess.UpdateWOLoadStatus(wo,
                        ref docklead);

                        wo.IsLoaded = docklead;
                    }
                } // for
                    // Update Shipment Status
                string sShipID = wog.ShipmentID;
                int nShipmentStatus = -1;
                if (sShipID != Guid.Empty.ToString())
                {
                    nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null, sShipID);
                }
                // In the AddEditShipment form the rows are rebuilt, and the edited group is first
                // written back into the shipment's list by ID.
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    this.PopulateListView(wog);
                }

                if (this.OnRefreshShipment != null)
                    this.OnRefreshShipment(wog.ShipmentID, nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
            } // if
        }

        /// <summary>
        /// Resets the loaded quantity of every selected group that has something loaded. If none
        /// qualifies, a message is shown and nothing changes. After a Yes, each group is set to 0
        /// in the database and in memory, and each of its work orders is written as unloaded. The
        /// shipment ID for the single status update and refresh is the one from the last group
        /// processed.
        /// </summary>
        private void miReset_Click(object sender, System.EventArgs e)
        {
            WorkOrderGroupList wogList = new WorkOrderGroupList();

            // Retrieving WorkOrderGroups
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                for (int i = 0; i < lvWorkOrderGroups.SelectedItems.Count; i++)
                {
                    ListViewItem lvi = lvWorkOrderGroups.SelectedItems[i];
                    WorkOrderGroup wog = (WorkOrderGroup)lvi.Tag;
                    if (wog.QuantityLoaded != 0)
                    {
                        wogList.Add(wog);
                    }
                } // for
            } // if

            if (wogList.Count == 0)
            {
                ZALDETIABox.Show("All Workorders have been unloaded !",
                    "Warning", MessageBoxButtons.OK);
                return;
            }

            DialogResult res = ZALDETIABox.Show(
                "Do you want to reset the Quantity Loaded?",
                "Warning", MessageBoxButtons.YesNo);

            if (res == DialogResult.Yes)
            {
                string sShipmentID = Guid.Empty.ToString();
                int nShipmentStatus = -1;
                // Reset Quantity Loaded
                for (int i = 0; i < wogList.Count; i++)
                {

                    WorkOrderGroup wog = (WorkOrderGroup)wogList[i];
                    sShipmentID = wog.ShipmentID;
                    if (wog.QuantityLoaded != 0)
                    {
                        m_oDataAccess.UpdateWOGroupQtyLoaded(wog.ID, 0);
                        wog.QuantityLoaded = 0;

                        // Update WorkOrder Load Status
                        for (int j = 0; j < wog.WorkOrders.Count; j++)
                        {
                            WorkOrder wo = (WorkOrder)wog.WorkOrders[j];
                            // Passing false asks for the work order to be unloaded; IsLoaded then
                            // takes the value that comes back.
                            bool docklead = false;
                            m_oDataAccess.UpdateWOLoadStatus(wo,
                                ref docklead);

                            wo.IsLoaded = docklead;
                        } // for
                    } // if
                } // for
                // Update Shipment Status
                if (sShipmentID != Guid.Empty.ToString())
                {
                    nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null, sShipmentID);
                }
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    this.PopulateListView();
                }
                if (this.OnRefreshShipment != null)
                {
                    if (sShipmentID != Guid.Empty.ToString())
                    {
                        this.OnRefreshShipment(sShipmentID, nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
                    }
                }
            } // if
        }

        /// <summary>
        /// Sets one drop number on all selected groups. The dialog is preset to the highest current
        /// drop among them, e.g. 2 and 7 give 7. After OK the selection is read again, and each
        /// work order's new drop is written keyed by its line item and work order IDs before the
        /// group's own drop number is set.
        /// </summary>
        private void miDropNumber_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0)
            {
                return;
            }   // if

            WorkOrderGroupList wogList = GetSelectedWOGroups();

            AddDropNumber adn = new AddDropNumber();

            int DropNumber = 0;
            for (int i = 0; i < wogList.Count; i++)
            {
                WorkOrderGroup wog = (WorkOrderGroup)wogList[i];
                if (DropNumber < wog.DropNumber)
                {
                    DropNumber = wog.DropNumber;
                } // if
            } // for

            adn.Initialize(DropNumber);
            adn.ShowDialog(this);

            if (adn.DialogResult == DialogResult.OK)
            {
                int newDropNumber = adn.DropNumber;
                int nShipmentStatus = -1;
                string sShipmentID = Guid.Empty.ToString();
                // Updating the WorkOrder and WorkOrderGroup
                wogList = GetSelectedWOGroups();
                for (int i = 0; i < wogList.Count; i++)
                {
                    WorkOrderGroup wog = (WorkOrderGroup)wogList[i];
                    // The shipment ID is taken from the group
                    sShipmentID = wog.ShipmentID;
                    for (int j = 0; j < wog.WorkOrders.Count; j++)
                    {
                        WorkOrder wo = (WorkOrder)wog.WorkOrders[j];

                        wo.DropNumber = newDropNumber;
                        m_oDataAccess.UpdateWODropNumber(wo.LineItemID.ToString(),
                            wo.WorkOrderID, wo.DropNumber);
                    } // for

                    wog.DropNumber = newDropNumber;
                } // for

                if (sShipmentID != Guid.Empty.ToString())
                {
                    nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null, sShipmentID);
                } // if

                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    this.PopulateListView();
                }
                if (this.OnRefreshShipment != null)
                    this.OnRefreshShipment(sShipmentID,
                        nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
            } // if
            // The dialog is closed and disposed whatever its result.
            if (adn != null)
            {
                adn.Close();
                adn.Dispose();
                adn = null;
            }
        }

        /// <summary>
        /// Runs before the right-click menu opens and decides visibility by position: 0 Drop
        /// Number, 1 separator, 2 Load, 3 Load All, 4 Reset, 5 and 6 the printed flags, 7 Packaging
        /// Type. All eight are hidden when the closed-shipment lock is on or nothing is selected. A
        /// single selection shows all of them, except that Load is hidden for a fully loaded
        /// Counted group. A multiple selection hides Load and the separator, since Load works on
        /// one group only.
        /// </summary>
        private void contextMenu2_Popup(object sender, System.EventArgs e)
        {
            ShipmentStatusShipped = false;
            if ((m_oConfig.CanRemoveWorkOrderOnShipmentClose == false)
                && (m_oShipment != null)
                && (m_oShipment.Status == ShipmentStatus.Shipped))
            {
                ShipmentStatusShipped = true;
            }

            if (ShipmentStatusShipped == true)
            {
                this.contextMenu2.MenuItems[0].Visible = false;
                this.contextMenu2.MenuItems[1].Visible = false;
                this.contextMenu2.MenuItems[2].Visible = false;
                this.contextMenu2.MenuItems[3].Visible = false;
                this.contextMenu2.MenuItems[4].Visible = false;
                this.contextMenu2.MenuItems[5].Visible = false;
                this.contextMenu2.MenuItems[6].Visible = false;
                this.contextMenu2.MenuItems[7].Visible = false;
            }
            else if (this.lvWorkOrderGroups.SelectedItems != null)
            {
                if (this.lvWorkOrderGroups.SelectedItems.Count == 0)
                {
                    this.contextMenu2.MenuItems[0].Visible = false;
                    this.contextMenu2.MenuItems[1].Visible = false;
                    this.contextMenu2.MenuItems[2].Visible = false;
                    this.contextMenu2.MenuItems[3].Visible = false;
                    this.contextMenu2.MenuItems[4].Visible = false;
                    this.contextMenu2.MenuItems[5].Visible = false;
                    this.contextMenu2.MenuItems[6].Visible = false;
                    this.contextMenu2.MenuItems[7].Visible = false;
                }
                else if (this.lvWorkOrderGroups.SelectedItems.Count == 1)
                {
                    // Load and the separator start hidden in the designer; only this
                    // single-selection branch shows them.
                    this.contextMenu2.MenuItems[0].Visible = true;
                    this.contextMenu2.MenuItems[1].Visible = true;
                    this.contextMenu2.MenuItems[2].Visible = true;

                    ListViewItem lvi = this.lvWorkOrderGroups.SelectedItems[0];
                    WorkOrderGroup wog = (WorkOrderGroup)lvi.Tag;

                    if (wog.WorkOrders.Count > 0)
                    {
                        WorkOrder wo1 = (WorkOrder)wog.WorkOrders[0];
                        if ((wo1.ConfiguratorType == ConfiguratorTypes.Counted)
                            && (wog.Quantity == wog.QuantityLoaded))
                        {
                            this.contextMenu2.MenuItems[2].Visible = false;
                        } // if
                    } // if
                    this.contextMenu2.MenuItems[3].Visible = true;
                    this.contextMenu2.MenuItems[4].Visible = true;
                    this.contextMenu2.MenuItems[5].Visible = true;
                    this.contextMenu2.MenuItems[6].Visible = true;
                    this.contextMenu2.MenuItems[7].Visible = true;
                }
                else
                {
                    this.contextMenu2.MenuItems[0].Visible = true;
                    this.contextMenu2.MenuItems[1].Visible = false;
                    this.contextMenu2.MenuItems[2].Visible = false;

                    this.contextMenu2.MenuItems[3].Visible = true;
                    this.contextMenu2.MenuItems[4].Visible = true;
                    this.contextMenu2.MenuItems[5].Visible = true;
                    this.contextMenu2.MenuItems[6].Visible = true;
                    this.contextMenu2.MenuItems[7].Visible = true;
                }
            } // else if
            else
            {
                this.contextMenu2.MenuItems[0].Visible = false;
                this.contextMenu2.MenuItems[1].Visible = false;
                this.contextMenu2.MenuItems[2].Visible = false;
                this.contextMenu2.MenuItems[3].Visible = false;
                this.contextMenu2.MenuItems[4].Visible = false;
                this.contextMenu2.MenuItems[5].Visible = false;
                this.contextMenu2.MenuItems[6].Visible = false;
                this.contextMenu2.MenuItems[7].Visible = false;
            }
        }

        /// <summary>
        /// Sets the manifest-printed flag on all selected groups from the SettingPrinted dialog
        /// value: the group gets it as a bool (any non-zero is true) and each work order as the
        /// int. Outside the AddEditShipment form each work order is written at once; inside it only
        /// the objects change and the rows are rebuilt. The status is not recomputed, so
        /// OnRefreshShipment receives -1.
        /// </summary>
        private void miSetManifestPrinted_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0)
            {
                return;
            }   // if

            SettingPrinted sp = new SettingPrinted();
            sp.Text = "Set Manifest Printed";
            sp.ShowDialog(this);
            int printedValue = sp.SettingPrintedValue;
            bool SetFlag = false;
            if (sp.DialogResult == DialogResult.OK)
            {
                SetFlag = true;
            } // if
            sp.Close();
            sp.Dispose();
            sp = null;

            if (SetFlag == true)
            {
                WorkOrderGroupList woGroups = this.GetSelectedWOGroups();
                int nShipmentStatus = -1;
                // The shipment ID is taken from the group
                string sShipmentID = Guid.Empty.ToString();
                for (int i = 0; i < woGroups.Count; i++)
                {
                    WorkOrderGroup woGroup = (WorkOrderGroup)woGroups[i];

                    woGroup.ManifestPrinted = Convert.ToBoolean(printedValue);
                    sShipmentID = woGroup.ShipmentID;
                    for (int j = 0; j < woGroup.WorkOrders.Count; j++)
                    {
                        WorkOrder workOrder = (WorkOrder)woGroup.WorkOrders[j];

                        workOrder.WOManifestPrinted = printedValue;

                        if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                        {
                            m_oDataAccess.UpdateManifestPackingSlipPrintedforWorkOrders(workOrder);
                        }
                    } // for
                } // for

                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    this.PopulateListView();
                }

                if (this.OnRefreshShipment != null)
                    this.OnRefreshShipment(sShipmentID,
                        nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
            } // if
        }

        /// <summary>
        /// Same flow as miSetManifestPrinted_Click, applied to the packing-slip flag: group gets
        /// the bool, work orders the int, database write only outside AddEditShipment, and the
        /// status is sent as -1.
        /// </summary>
        private void miSetPackingSlipPrinted_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0)
            {
                return;
            }   // if

            SettingPrinted sp = new SettingPrinted();
            sp.Text = "Set Packing Slip Printed";
            sp.ShowDialog(this);
            int printedValue = sp.SettingPrintedValue;
            bool SetFlag = false;
            if (sp.DialogResult == DialogResult.OK)
            {
                SetFlag = true;
            } // if
            sp.Close();
            sp.Dispose();
            sp = null;

            if (SetFlag == true)
            {
                WorkOrderGroupList woGroups = this.GetSelectedWOGroups();
                int nShipmentStatus = -1;
                // The shipment ID is taken from the group
                string sShipmentID = Guid.Empty.ToString();
                for (int i = 0; i < woGroups.Count; i++)
                {
                    WorkOrderGroup woGroup = (WorkOrderGroup)woGroups[i];

                    woGroup.PackingSlipPrinted = Convert.ToBoolean(printedValue);
                    sShipmentID = woGroup.ShipmentID;
                    for (int j = 0; j < woGroup.WorkOrders.Count; j++)
                    {
                        WorkOrder workOrder = (WorkOrder)woGroup.WorkOrders[j];

                        workOrder.WOPackingSlipPrinted = printedValue;

                        if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                        {
                            m_oDataAccess.UpdateManifestPackingSlipPrintedforWorkOrders(workOrder);
                        }
                    } // for
                } // for

                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    this.PopulateListView();
                }
                if (this.OnRefreshShipment != null)
                    this.OnRefreshShipment(sShipmentID,
                        nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
            } // if
        }

        /// <summary>
        /// Marks every selected group that is not yet fully loaded as fully loaded. If all are
        /// already loaded, a message is shown and nothing changes. After a Yes, QuantityLoaded is
        /// set to Quantity in the database and in memory, and each work order is written as loaded.
        /// The shipment ID for the status update is the one from the last group processed.
        /// </summary>
        private void miLoadAll_Click(object sender, System.EventArgs e)
        {
            WorkOrderGroupList wogList = new WorkOrderGroupList();

            // Retrieving WorkOrderGroups
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                for (int i = 0; i < lvWorkOrderGroups.SelectedItems.Count; i++)
                {
                    ListViewItem lvi = lvWorkOrderGroups.SelectedItems[i];
                    WorkOrderGroup wog = (WorkOrderGroup)lvi.Tag;
                    if (wog.QuantityLoaded != wog.Quantity)
                    {
                        wogList.Add(wog);
                    }
                } // for
            } // if

            if (wogList.Count == 0)
            {
                ZALDETIABox.Show("All Workorders have been loaded !",
                    "Warning", MessageBoxButtons.OK);
                return;
            }

            DialogResult res = ZALDETIABox.Show(
                "Do you want to load all quantity ?",
                "Warning", MessageBoxButtons.YesNo);

            if (res == DialogResult.Yes)
            {
                string sShipmentID = Guid.Empty.ToString();
                int nShipmentStatus = -1;
                // Load all Quantity
                for (int i = 0; i < wogList.Count; i++)
                {
                    WorkOrderGroup wog = (WorkOrderGroup)wogList[i];
                    sShipmentID = wog.ShipmentID;
                    if (wog.QuantityLoaded != wog.Quantity)
                    {
                        m_oDataAccess.UpdateWOGroupQtyLoaded(wog.ID, wog.Quantity);
                        wog.QuantityLoaded = wog.Quantity;

                        // Update WorkOrder Load Status
                        for (int j = 0; j < wog.WorkOrders.Count; j++)
                        {
                            WorkOrder wo = (WorkOrder)wog.WorkOrders[j];
                            // Passing true asks for the work order to be loaded; the value left in
                            // docklead after the call becomes IsLoaded.
                            bool docklead = true;
                            m_oDataAccess.UpdateWOLoadStatus(wo,
                                ref docklead);

                            wo.IsLoaded = docklead;
                        } // for
                    } // if
                } // for
                // Update Shipment Status
                if (sShipmentID != Guid.Empty.ToString())
                {
                    nShipmentStatus = m_oDataAccess.UpdateShipmentStatus(null, sShipmentID);
                }
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    this.PopulateListView();
                }
                if (this.OnRefreshShipment != null)
                {
                    if (sShipmentID != Guid.Empty.ToString())
                    {
                        this.OnRefreshShipment(sShipmentID, nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
                    }
                }
            } // if
        }

        /// <summary>
        /// Applies one packaging choice to every work order of the selected groups. The
        /// PackagingType dialog receives the app object and data access, and an OK result supplies
        /// the packaging ID, weight and name. Cancelling leaves these at the empty Guid string, 0
        /// and empty, and they are not applied.
        /// </summary>
        private void miPackagingType_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0)
            {
                return;
            }   // if

            bool SetFlag = false;
            String PackagingID = Guid.Empty.ToString();
            Double PackagingWeight = 0;
            String PackagingName = String.Empty;
            PackagingType pt = new PackagingType(m_clsAppObject, m_oDataAccess);
            if (pt.DialogResult == DialogResult.Cancel)
            {
                return;
            }
            pt.ShowDialog(this);
            if (pt.DialogResult == DialogResult.OK)
            {
                SetFlag = true;
                PackagingID = pt.PackagingID;
                PackagingWeight = pt.Weight;
                PackagingName = pt.PackagingName;
            } // if
            pt.Close();
            pt.Dispose();
            pt = null;

            if (SetFlag == true)
            {
                WorkOrderGroupList woGroups = this.GetSelectedWOGroups();
                int nShipmentStatus = -1;
                // The shipment ID is taken from the group
                String sShipmentID = Guid.Empty.ToString();
                for (int i = 0; i < woGroups.Count; i++)
                {
                    WorkOrderGroup woGroup = (WorkOrderGroup)woGroups[i];
                    sShipmentID = woGroup.ShipmentID;
                    for (int j = 0; j < woGroup.WorkOrders.Count; j++)
                    {
                        WorkOrder workOrder = (WorkOrder)woGroup.WorkOrders[j];
                        workOrder.PackagingID = PackagingID;
                        workOrder.PackagingWeight = PackagingWeight;
                        workOrder.PackagingName = PackagingName;
                        // Total weight is recomputed per work order as quantity × (item weight +
                        // packaging weight), e.g. 10 × (4 + 0.5) = 45.
                        workOrder.TotalWeight = workOrder.WorkOrderQty * (workOrder.Weight + workOrder.PackagingWeight);

                        // Outside the AddEditShipment form each work order is written immediately;
                        // inside it the change stays in memory and is saved with the shipment
                        // later.
                        if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                        {
                            m_oDataAccess.UpdatePackagingWorkOrders(workOrder);
                        }
                    } // for
                } // for

                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    // Besides the rows, the details tab recomputes its weight figures, since the
                    // packaging weight feeds the total weights.
                    this.PopulateListView();
                    shipmentDetails1.RefreshWeightCalculations();
                }
                if (this.OnRefreshShipment != null)
                    this.OnRefreshShipment(sShipmentID,
                        nShipmentStatus, m_oShipment.TotalWindowCount, String.Empty, -1, -1);
            } // if
        }
    }
}
