/*
 * A user control for viewing and editing one shipment: tabs for the summary, details and trailer
 * child controls sit above a list of the shipment's work order groups, and each row holds its
 * group object in Tag. Initialize must run after construction, because it stores the data access,
 * configuration and shipment, fills the list, restores saved column widths, wires child events and
 * applies the user's permissions. Row moves, context-menu actions and drag-and-drop change those
 * group objects and the shared m_oShipment, then rebuild the list and raise Dirty or
 * OnRefreshShipment for the host. When the parent form is named AddEditShipment, several edits
 * stay in memory until SaveInputs; in other hosts they are written to the database immediately.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex.Scheduling;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Errorhandler;
using ZALDETIA.SchedulerNET.ShippingRevised.Properties;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public class AddEditShipmentControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// True only when the configuration forbids removing work orders from a closed shipment and
        /// the shipment's status is Shipped. Initialize and lvWorkOrderGroups_ItemDrag compute it
        /// that way, while contextMenu2_Popup also counts InTransit as closed. In Initialize it
        /// disables the details and trailer tabs, and in ItemDrag it blocks dragging groups out.
        /// </summary>
        private bool ShipmentStatusShipped = false;

        /// <summary>
        /// Signature of the parameterless PopulateListView, so that overload can re-invoke itself
        /// on the UI thread.
        /// </summary>
        public delegate void PopulateListViewDelegate();

        private clsApplicationObject m_clsAppObject;
        /// <summary>
        /// Permission flags filled by SetUserSecurity. Each stays false when there is no
        /// application object, and SetSecurityToControl turns them into the Enabled state of the
        /// matching context-menu items.
        /// </summary>
        private bool m_bDropNumber;
        private bool m_bQtyLoaded;
        private bool m_bReset;
        /// <summary>
        /// Gates both starting a drag from the list and accepting a drop onto it. It is true when
        /// the user holds either the add or the edit shipment permission.
        /// </summary>
        private bool m_bDragDrop = false;
        private const string PREFERENCE_FILE_NAME = "AddEditShipment.xml";
        /// <summary>
        /// Full path of the preferences file, rebuilt by both LoadPreferences and SavePreferences
        /// each time they run. It is a terminal-server directory when the shared-folder setting is
        /// on and the session is a terminal session; otherwise it is the folder of the assembly
        /// that holds AdvancedShippingControl.
        /// </summary>
        private string m_sPreferenceFile;
        private bool m_bSetPrinted;
        private bool m_bQtyLoadedAll;
        private bool m_bPackagingType;
        private int m_WindowCount = 0;
        private BaseDataAccess m_oDataAccess;
        private SchedulerConfiguration m_oConfig;
        /// <summary>
        /// Lookup lists loaded once in Initialize and not refreshed afterwards. The override
        /// handlers and OnAddWorkOrders resolve a typed name to a zone or method object through
        /// them.
        /// </summary>
        private ShippingZoneList m_alShippingZones;
        private ShippingMethodList m_alShippingMethods;
        /// <summary>
        /// The shipment being edited. RefreshControls, both drag handlers and contextMenu2_Popup
        /// replace it with a fresh copy, so row Tags can point at group objects of the earlier copy
        /// until the next PopulateListView.
        /// </summary>
        private Shipment m_oShipment;
        private bool m_bIsEdit;
        private System.Windows.Forms.ContextMenuStrip contextMenu2;
        private System.Windows.Forms.ToolStripMenuItem miQtyLoaded;
        private System.Windows.Forms.ToolStripMenuItem miReset;
        private System.Windows.Forms.ToolStripMenuItem miDropNumber;
        /// <summary>
        /// Displayed index of the last clicked column and its current direction. A click on the
        /// same index flips the direction; a click on another index resets it to ascending.
        /// </summary>
        private int m_iColumn;
        private System.Windows.Forms.SortOrder m_eSortOrder;
        /// <summary>
        /// Value type per column, indexed by the designer positions in ColumnConstants rather than
        /// by displayed position. It is handed to ListViewItemComparer with each sort.
        /// </summary>
        private Type[] m_oTypes;


        /// <summary>
        /// Event indicating the workOrderGroup has been modified.
        /// </summary>
        public event ShippingEventHandler5 RefreshRemovedWorkOrderGroup;
        /// <summary>
        /// Event indicating the document was modified.
        /// </summary>
        public event ShippingEventHandler Dirty;
        /// <summary>
        /// Event Handler to Save WorkOrderGroup Ordering
        /// </summary>
        public event ShippingEventHandler4 SaveWorkOrderGroupOrdering;
        /// <summary>
        /// Event Handler to child control to print the exception report
        /// </summary>
        public event ShippingEventHandler4 PrintExceptionReport;
        /// <summary>
        /// Event Handler to child control to refresh shipment
        /// </summary>
        public event ShippingEventHandler6 OnRefreshShipment;

        #region ColumnConstants
        /// <summary>
        /// Positions of the columns in the order InitializeComponent adds them. Removing Window
        /// Count or Return in InitializeListView shifts every later displayed column left by one,
        /// so displayed indexes and these constants agree only up to the first removed column.
        /// </summary>
        private const int WO_NUMBER_COL = 0;
        private const int SO_NUMBER_COL = 1;
        private const int LI_NUMBER_COL = 2;
        private const int STATUS_COL = 3;
        private const int QTY_LOADED_COL = 4;
        private const int QTY_COL = 5;
        private const int WINDOW_COUNT_COL = 6;
        private const int DROP_STATUS_COL = 7;
        private const int DROP_TIME_COL = 8;
        private const int RETURN_COL = 9;
        private const int CUSTOMER_COL = 10;
        private const int ADDRESS1_COL = 11;
        private const int ADDRESS2_COL = 12;
        private const int ADDRESS3_COL = 13;
        private const int CITY_COL = 14;
        private const int STATE_COL = 15;
        private const int SHIP_ZONE_COL = 16;
        private const int DROP_NUMBER_COL = 17;
        private const int SHIPPING_METHOD_COL = 18;
        private const int CONTAINER_CODE_COL = 19;
        private const int MANIFESTPRINTED_COL = 20;
        private const int PACKINGSLIPPRINTED_COL = 21;
        private const int TTLPACKAGINGWEIGHT_COL = 22;
        private const int PACKAGINGTYPE_COL = 23;
        private const int SHIPPING_ETA_COL = 24;

        #endregion
        private System.Windows.Forms.MenuItem miOrderByShipZone;
        private System.Windows.Forms.MenuItem miOrderByDropNumber;
        private System.Windows.Forms.MenuItem miOrderByBoth;
        private ShipmentSummary shipmentSummary1;
        private ShipmentDetails shipmentDetails1;
        private ShipmentTrailer shipmentTrailer1;
        private System.Windows.Forms.ListView lvWorkOrderGroups;
        private System.Windows.Forms.ColumnHeader chWONum;
        private System.Windows.Forms.ColumnHeader chDropStatus;
        private System.Windows.Forms.ColumnHeader chDropTime;
        private System.Windows.Forms.ColumnHeader chSONum;
        private System.Windows.Forms.ColumnHeader chQtyLoaded;
        private System.Windows.Forms.ColumnHeader chQty;
        private System.Windows.Forms.ColumnHeader chWindowCount;
        private System.Windows.Forms.ColumnHeader chReturn;
        private System.Windows.Forms.ColumnHeader chShippingName;
        private System.Windows.Forms.ColumnHeader chCity;
        private System.Windows.Forms.ColumnHeader chState;
        private System.Windows.Forms.ColumnHeader chShipZone;
        private System.Windows.Forms.ColumnHeader chDropNum;
        private System.Windows.Forms.ColumnHeader chShippingMethod;
        private System.Windows.Forms.ColumnHeader chContainerCode;
        private System.Windows.Forms.ColumnHeader chManifestPrinted;
        private System.Windows.Forms.ColumnHeader chPackingSlipPrinted;
        private System.Windows.Forms.ToolStripMenuItem miSetManifestPrinted;
        private System.Windows.Forms.ToolStripMenuItem miSetPackingSlipPrinted;
        private System.Windows.Forms.ColumnHeader chAddress1;
        private System.Windows.Forms.ColumnHeader chAddress2;
        private System.Windows.Forms.ColumnHeader chAddress3;
        private System.Windows.Forms.ToolStripMenuItem miLoadAll;
        private System.Windows.Forms.ToolStripMenuItem miPackagingType;
        private System.Windows.Forms.ColumnHeader chTotalPackagingWeight;
        private System.Windows.Forms.ColumnHeader chPackagingType;
        private System.Windows.Forms.ColumnHeader ETAColumnHeader;
        private System.Windows.Forms.TabControl tabShipment;
        private System.Windows.Forms.TabPage tpSummary;
        private System.Windows.Forms.TabPage tpShipment;
        private System.Windows.Forms.TabPage tpTrailer;
        private System.Windows.Forms.ColumnHeader chLineNumber;
        private System.Windows.Forms.ColumnHeader chStatus;
        private System.Windows.Forms.ToolStripSeparator miDash;
        private System.Windows.Forms.ToolStripMenuItem splitAssembliesToolStripMenuItem;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton btnMoveUp;
        private System.Windows.Forms.ToolStripButton btnMoveDown;
        private System.Windows.Forms.ToolStripButton btnXML;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripLabel labelSelect;
        private System.Windows.Forms.ToolStripButton btnAll;
        private System.Windows.Forms.ToolStripButton btnNone;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Builds the child controls only. No data, configuration or permissions exist until
        /// Initialize is called, and most members read m_oConfig or m_oShipment.
        /// </summary>
        public AddEditShipmentControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns whatever m_oShipment holds now. After a drag, a context-menu opening or
        /// RefreshControls, that can be a different object from the one passed to Initialize.
        /// </summary>
        public Shipment ShipmentObj
        {
            get { return m_oShipment; }
        }

        /// <summary>
        /// Must be called before use. m_oConfig and m_oDataAccess are set first because
        /// InitializeListView and PopulateListView read them. The child controls are then
        /// initialised with the same shipment object, and FromForm true detaches the row context
        /// menu entirely.
        /// </summary>
        public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, SchedulerConfiguration config, Shipment shipment, bool isEdit, bool FromForm)
        {
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;
            m_oConfig = config;
            m_oShipment = shipment;
            m_bIsEdit = isEdit;
            // Both lists are read once per Initialize, so zones or methods added later are not
            // found by the override handlers.
            m_alShippingZones = m_oDataAccess.GetShippingZones();
            m_alShippingMethods = m_oDataAccess.GetShippingMethods();


            // InitializeListView removes the configured columns before PopulateListView adds
            // subitems, so each row's subitem count matches the columns that remain.
            InitializeListView();
            PopulateListView();

            // Widths are matched by header text, so this must follow InitializeListView, which may
            // rename the Return header to ReturnDisplayName.
            LoadPreferences();
            // Only a Shipped status counts here. An InTransit shipment keeps its tabs enabled and
            // instead has its update options limited further down.
            ShipmentStatusShipped = false;
            if (!m_oConfig.CanRemoveWorkOrderOnShipmentClose)
            {
                if (m_oShipment != null && m_oShipment.Status == ShipmentStatus.Shipped)
                {
                    ShipmentStatusShipped = true;
                }
            }



            // The summary is initialised before its event is wired, so an exception report
            // requested during its Initialize would not reach OnPrintExceptionReport.
            shipmentSummary1.Initialize(shipment, isEdit, m_oDataAccess);
            shipmentSummary1.PrintExceptionReport += new ShippingEventHandler(OnPrintExceptionReport);

            // Dirty and TrailerNeeded are wired before the details control's Initialize, so
            // changes it reports while loading are forwarded. The override and add-work-order
            // events are wired only after it.
            shipmentDetails1.Dirty += new ShippingEventHandler(OnDirty);
            shipmentDetails1.TrailerNeeded += new ShippingTrailerEventHandler(OnShippingMethodChanged);
            shipmentDetails1.Initialize(m_clsAppObject, shipment, isEdit, m_oDataAccess, m_oConfig);
            shipmentDetails1.OverrideShipMethod += new ShippingEventHandler2(OnOverrideShipMethod);
            shipmentDetails1.OverrideShipZone += new ShippingEventHandler2(OnOverrideShipZone);
            shipmentDetails1.OverrideTrackingNumber += new ShippingEventHandler2(OnOverrideTrackingNumber);
            shipmentDetails1.AddWorkOrders += new ShippingEventHandler3(OnAddWorkOrders);
            // A closed shipment disables the whole details tab. An in-transit one keeps the tab
            // enabled but calls DisableUpdateOptionsForInTransitShipments.
            if (ShipmentStatusShipped)
            {
                shipmentDetails1.Enabled = false;
            }
            else if (m_oShipment != null && m_oShipment.Status == ShipmentStatus.InTransit)
            {
                shipmentDetails1.DisableUpdateOptionsForInTransitShipments();
            }

            shipmentTrailer1.Dirty += new ShippingEventHandler(OnDirty);
            shipmentTrailer1.RefreshData += new ShippingEventHandler(OnRefreshData);
            shipmentTrailer1.Initialize(shipment, isEdit, m_oDataAccess);
            // The trailer starts marked as needed. The details control later changes this through
            // TrailerNeeded and OnShippingMethodChanged.
            shipmentTrailer1.SetIsTrailerNeeded(true);
            if (ShipmentStatusShipped)
            {
                shipmentTrailer1.Enabled = false;
            }

            // SetUserSecurity overwrites m_bDragDrop from the user's permissions. The status
            // checks that follow must come after it to switch dragging off for in-transit or
            // internally shipped shipments.
            SetUserSecurity();
            if (m_oShipment != null)
            {
                if (m_oShipment.Status == ShipmentStatus.InTransit)
                {
                    m_bDragDrop = false;
                }
                else if (m_oShipment.InternalShipmentStatus == InternalShipmentStatus.Shipped) //Disable drag & drop for Internal and shipped
                {
                    m_bDragDrop = false;
                }
            }

            // When the control is hosted from a form, the row context menu is removed, so none of
            // the menu handlers can run. Otherwise the menu is attached again, although the
            // designer already assigned it.
            if (FromForm)
            {
                lvWorkOrderGroups.ContextMenuStrip = null;
            }
            else
            {
                this.lvWorkOrderGroups.ContextMenuStrip = contextMenu2;
            }

            // contextMenu2_Popup sets this visibility again in every branch, so this value only
            // lasts until the menu is first opened.
            splitAssembliesToolStripMenuItem.Visible = m_oConfig.AllowSplitAssemblies;
        }

        /// <summary>
        /// Reads each permission by key through BaseDataAccess.GetUserSecurity and pushes the flags
        /// to the menu. SetSecurityToControl runs before and after the reads, so the menu first
        /// reflects the flags' current values and then the user's. Without an application object,
        /// the flags keep their current values.
        /// </summary>
        private void SetUserSecurity()
        {
            SetSecurityToControl();
            if (m_clsAppObject != null)
            {
                m_bDropNumber = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                "MPShpDropNumber");
                m_bQtyLoaded = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                "MPShpLoadQty");
                m_bReset = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                "MPShpResetQty");
                // Drag-and-drop needs only one of the two keys: add shipment or edit shipment.
                m_bDragDrop =
                    BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpAddShip")
                    || BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpEditShip");
                m_bSetPrinted = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                "MPShpSetPrinted");
                m_bQtyLoadedAll = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                "MPShpLoadAllQty");
                m_bPackagingType = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                "MPShpPackagingType");
            }
            SetSecurityToControl();
        }

        /// <summary>
        /// Sets Enabled only; contextMenu2_Popup controls Visible. For a single selection, the
        /// popup also overwrites Enabled on the two reset-printed items with the group's printed
        /// flags.
        /// </summary>
        private void SetSecurityToControl()
        {
            miDropNumber.Enabled = m_bDropNumber;
            miQtyLoaded.Enabled = m_bQtyLoaded;
            miReset.Enabled = m_bReset;
            miSetManifestPrinted.Enabled = m_bSetPrinted;
            miSetPackingSlipPrinted.Enabled = m_bSetPrinted;
            miLoadAll.Enabled = m_bQtyLoadedAll;
            miPackagingType.Enabled = m_bPackagingType;
        }
        
        /// <summary>
        /// Refresh Controls
        /// </summary>
        /// <param name="shipment"></param>
        public void RefreshControls(Shipment shipment)
        {
            // Refreshes all three tabs and rebuilds the list.
            RefreshControls(shipment, true, true, true, true);
        }
        
        /// <summary>
        /// m_oShipment is replaced even when every flag is false, so later list actions use the new
        /// object even if nothing is redrawn.
        /// </summary>
        public void RefreshControls(Shipment shipment, bool summaryView, bool shipmentView, bool trailerView, bool workOrderView)
        {
            m_oShipment = shipment;
            if (summaryView)
            {
                shipmentSummary1.RefreshControl(m_oShipment);
            }
            if (shipmentView)
            {
                shipmentDetails1.RefreshControl(m_oShipment);
            }
            if (trailerView)
            {
                shipmentTrailer1.RefreshControl(m_oShipment);
            }
            if (workOrderView)
            {
                PopulateListView();
            }
        }

        /// <summary>
        /// Keeps only the Summary tab. RemoveByKey matches the TabPage Name, so these calls depend
        /// on the designer names tpTrailer and tpShipment. The top panel is then fixed at 150
        /// pixels.
        /// </summary>
        public void ShowSummaryViewOnly()
        {
            tabShipment.TabPages.RemoveByKey("tpTrailer");
            tabShipment.TabPages.RemoveByKey("tpShipment");
            splitContainer1.Panel1MinSize = 150;
            splitContainer1.SplitterDistance = 150;
        }

        /// <summary>
        /// Removes the Summary tab and sizes the top panel to fit the Shipment page. The size is
        /// the page height plus the tab header height plus the top and bottom margins of both the
        /// page and the tab control. With a page height of 371, margins of 5 and a 21-pixel header,
        /// this gives 371 + 21 + 10 + 10 = 412.
        /// </summary>
        public void HideSummaryViewOnly()
        {
            tabShipment.TabPages.RemoveByKey("tpSummary");
            splitContainer1.SplitterDistance = tpShipment.Height + tabShipment.ItemSize.Height + tpShipment.Margin.Top + tpShipment.Margin.Bottom
                + tabShipment.Margin.Top + tabShipment.Margin.Bottom;
            // The minimum starts at 300. It grows by 25 with branch filtering and by 75 with
            // internal shipments, so it is 400 with both.
            splitContainer1.Panel1MinSize = 300;

            //add the height for any controls that are enabled or required that are not currently part of the base code
            if (m_oConfig.BranchFiltering) { splitContainer1.Panel1MinSize += 25; }
            if (m_oConfig.InternalShipments) { splitContainer1.Panel1MinSize += 75; }
        }

        /// <summary>
        /// Copies the list order into the shipment, then saves the trailer, and saves the details
        /// only if both earlier steps succeeded. The &amp;= operator does not short-circuit, so the
        /// trailer save runs whatever the first result was; SaveInput here always returns true.
        /// </summary>
        public bool SaveInputs()
        {
            bool success = true;

            success &= SaveInput();
            success &= shipmentTrailer1.SaveInput();
            
            if (success)
            {
                success &= shipmentDetails1.SaveInput();
            }

            // This runs even when a save failed, so the shipment always takes the details
            // control's shipment number.
            m_oShipment.ShipmentNumber = shipmentDetails1.NewShipmentNumber; //This must be the last line of this savemethod

            return success;
        }
        
        /// <summary>
        /// Writes each row's displayed position into its group's Ordering before calling SortMe on
        /// the shipment's group list. That way SortMe sees the order currently on screen, including
        /// a column sort or a manual move.
        /// </summary>
        public bool SaveInput()
        {
            SaveWOGroupOrdering();
            m_oShipment.WorkOrderGroups.SortMe();

            return true;
        }

        #region Main Methods
        /// <summary>
        /// Resets sorting to the first column ascending, fills the per-column type table and drops
        /// the columns the configuration disables. It is the only place columns are removed, and it
        /// runs before any rows exist.
        /// </summary>
        private void InitializeListView()
        {
            m_iColumn = 0;
            m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            m_oTypes = new Type[25];
            m_oTypes[WO_NUMBER_COL] = typeof(string);
            m_oTypes[LI_NUMBER_COL] = typeof(LineItemMasterComparer);
            m_oTypes[STATUS_COL] = typeof(string);
            m_oTypes[SO_NUMBER_COL] = typeof(LineItemMasterComparer);
            m_oTypes[QTY_LOADED_COL] = typeof(double);
            m_oTypes[QTY_COL] = typeof(double);
            m_oTypes[WINDOW_COUNT_COL] = typeof(double);
            m_oTypes[DROP_STATUS_COL] = typeof(string);
            m_oTypes[DROP_TIME_COL] = typeof(DateTime);
            m_oTypes[RETURN_COL] = typeof(string);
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
            m_oTypes[SHIPPING_ETA_COL] = typeof(string);
            
            // Dealer systems lose the Window Count column. PopulateListView skips that subitem
            // under the same flag, and the column-click handler shifts indexes for it, so all
            // three must change together.
            if (m_oConfig.DealerSystem)
            {
                lvWorkOrderGroups.Columns.Remove(chWindowCount);
            }
            // Without returned goods, the Return column is removed. With returned goods, the
            // header takes the configured display name, which is also the name LoadPreferences
            // matches widths against.
            if (!m_oConfig.ReturnedGoods)
            {
                lvWorkOrderGroups.Columns.Remove(chReturn);
            }
            else
            {
                chReturn.Text = m_oConfig.ReturnDisplayName;
            }

            // The list starts empty; rows come only from PopulateListView.
            lvWorkOrderGroups.BeginUpdate();
            lvWorkOrderGroups.Items.Clear();
            lvWorkOrderGroups.EndUpdate();
        }

        /// <summary>
        /// Rebuilds every row from m_oShipment.WorkOrderGroups. A non-null argument first replaces
        /// the list entry with a matching ID, so an edited group object is the one shown and kept;
        /// with no match, nothing is replaced. Subitems are added in designer column order,
        /// skipping the columns InitializeListView removed, and each row's Tag is the group itself.
        /// </summary>
        private void PopulateListView(WorkOrderGroup oWorkOrderGroup)
        {

            ListViewItem item;
            WorkOrderGroup workOrderGroup;

            if (oWorkOrderGroup != null && m_oShipment.WorkOrderGroups.Count > 0)
            {
                for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
                {
                    if (m_oShipment.WorkOrderGroups[i].ID == oWorkOrderGroup.ID)
                    {
                        m_oShipment.WorkOrderGroups[i] = oWorkOrderGroup;
                        break;
                    }
                }
            }

            // With no shipment, the list is shown empty and no connection is taken.
            if (m_oShipment == null)
            {
                lvWorkOrderGroups.BeginUpdate();
                lvWorkOrderGroups.Items.Clear();
                lvWorkOrderGroups.EndUpdate();
                return;
            }

            lvWorkOrderGroups.BeginUpdate();
            lvWorkOrderGroups.Items.Clear();
            if (m_oShipment.WorkOrderGroups.Count > 0)
            {
                // One connection is taken only when there are groups. Every return lookup in the
                // loop shares it, and it is closed and disposed after the last row.
                SqlConnection conn = m_oDataAccess.GetFENMEROConn(); //acquire pooled connection

                for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
                {
                    workOrderGroup = (WorkOrderGroup)m_oShipment.WorkOrderGroups[i];

                    //Shorten Work Order number to not display revision
                    String tempWorkOrderGroupNumber = workOrderGroup.WorkOrderGroupNumber.Trim();
                    // Keeps the text before the first space, so 1234 R2 shows as 1234. The number
                    // was trimmed first, so a space cannot be at index 0. With no space, IndexOf
                    // gives -1 and the full number is shown.
                    int endPos = tempWorkOrderGroupNumber.IndexOf(" ");
                    if (endPos > 0)
                    {
                        tempWorkOrderGroupNumber = tempWorkOrderGroupNumber.Substring(0, endPos);
                        tempWorkOrderGroupNumber = tempWorkOrderGroupNumber.Trim();
                    }
                    item = new ListViewItem(tempWorkOrderGroupNumber);
                    item.SubItems.Add(workOrderGroup.SalesOrderNumber);
                    item.SubItems.Add(workOrderGroup.LineNumber);
                    item.SubItems.Add(workOrderGroup.ManufacturingStatus.ToString());
                    item.SubItems.Add(workOrderGroup.QuantityLoaded.ToString());
                    item.SubItems.Add(workOrderGroup.Quantity.ToString());
                    // This subitem is added only on non-dealer systems, matching the column
                    // InitializeListView removes, so later subitems stay under the right headers.
                    if (!m_oConfig.DealerSystem)
                    {
                        item.SubItems.Add(workOrderGroup.TotalWindowCount.ToString());
                    }
                    // Completed shows the status name. Closed, Deferred and Voided all show
                    // Skipped, and any other status leaves the cell blank.
                    if (workOrderGroup.DropStatus == CalculatedDeliveryStatus.Completed)
                    {
                        item.SubItems.Add(workOrderGroup.DropStatus.ToString());
                    }
                    else if (workOrderGroup.DropStatus == CalculatedDeliveryStatus.Closed
                        || workOrderGroup.DropStatus == CalculatedDeliveryStatus.Deferred
                        || workOrderGroup.DropStatus == CalculatedDeliveryStatus.Voided)
                    {
                        item.SubItems.Add("Skipped");
                    }
                    else
                    {
                        item.SubItems.Add("");
                    }

                    // DateTime.MinValue stands for no drop time and shows as a blank cell instead
                    // of the minimum date.
                    if (workOrderGroup.DropTime != DateTime.MinValue)
                    {
                        item.SubItems.Add(workOrderGroup.DropTime.ToString());
                    }
                    else
                    {
                        item.SubItems.Add("");
                    }
                    // Added only when returned goods are on, matching the Return column. Each row
                    // costs one database check on the shared connection.
                    if (m_oConfig.ReturnedGoods)
                    {
                        String temp = "No";
                        if (m_oDataAccess.CheckWorkOrderGrouphasReturns(workOrderGroup.ID, conn))
                        {
                            temp = "Yes";
                        }
                        item.SubItems.Add(temp);
                    }

                    item.SubItems.Add(workOrderGroup.ShippingName);
                    item.SubItems.Add(workOrderGroup.ShipAddress1);
                    item.SubItems.Add(workOrderGroup.ShipAddress2);
                    item.SubItems.Add(workOrderGroup.ShipAddress3);
                    item.SubItems.Add(workOrderGroup.ShippingCity);
                    item.SubItems.Add(workOrderGroup.ShippingState);
                    item.SubItems.Add(workOrderGroup.ShippingZone2);
                    item.SubItems.Add(workOrderGroup.DropNumber.ToString());
                    item.SubItems.Add(workOrderGroup.ShippingMethod.ToString());
                    item.SubItems.Add(workOrderGroup.ContainerCode.ToString());
                    item.SubItems.Add(workOrderGroup.ManifestPrinted ? "Yes" : "No");
                    item.SubItems.Add(workOrderGroup.PackingSlipPrinted ? "Yes" : "No");
                    // Packaging comes from the first work order when the group's WorkOrders list
                    // has entries, otherwise from the group itself. The total is group quantity
                    // times unit packaging weight, so quantity 4 at 2.5 each shows 10.
                    if (workOrderGroup.WorkOrders.Count != 0)
                    {
                        item.SubItems.Add(System.Convert.ToString((workOrderGroup.Quantity * workOrderGroup.WorkOrders[0].PackagingWeight)));
                        item.SubItems.Add(workOrderGroup.WorkOrders[0].PackagingName.ToString());
                    }
                    else
                    {
                        item.SubItems.Add(Convert.ToString((workOrderGroup.Quantity * workOrderGroup.PackagingWeight))); //total packaging weight
                        item.SubItems.Add(workOrderGroup.PackagingName.ToString());
                    }
                    // A stored ETA is parsed with Convert.ToDateTime under the current culture and
                    // shown as yyyy-MM-dd. A non-empty string that does not parse throws
                    // FormatException out of the rebuild.
                    if (!string.IsNullOrEmpty(workOrderGroup.ShippingETA))
                    {
                        DateTime dt = Convert.ToDateTime(workOrderGroup.ShippingETA);
                        item.SubItems.Add(dt.ToString("yyyy-MM-dd"));
                    }
                    else
                    {
                        item.SubItems.Add(string.Empty);
                    }

                    // Hold takes precedence over back order, so a group with held work orders is
                    // yellow even if it is back-ordered. The back-order colour applies when the
                    // reason ID is not -1 or the comment is non-empty. Reason -1 with an empty
                    // comment keeps the default colour.
                    if (workOrderGroup.HasHoldWorkOrders.HasValue && workOrderGroup.HasHoldWorkOrders.Value)
                    {
                        item.BackColor = Color.Yellow;
                    }
                    else if (!(workOrderGroup.BackOrderReasonID == -1 && string.IsNullOrEmpty(workOrderGroup.BackOrderComment)))
                    {
                        item.BackColor = m_oConfig.BackOrderedColor;
                    }

                    // Ordering is renumbered from list position on every rebuild, so after SortMe
                    // the saved order follows the new positions. The Tag holds the object taken
                    // from the shipment's list, so edits made through a row change the shipment.
                    workOrderGroup.Ordering = i;
                    item.Tag = workOrderGroup;
                    lvWorkOrderGroups.Items.Add(item);
                }
                if (conn != null)
                {
                    if (conn.State == ConnectionState.Open) conn.Close();
                    conn.Dispose();
                }
            }
            lvWorkOrderGroups.EndUpdate();
        }

        /// <summary>
        /// Invoke is synchronous, so a caller on another thread returns only after the UI thread
        /// has rebuilt the list.
        /// </summary>
        private void PopulateListView()
        {
            if (this.InvokeRequired)
            {
            PopulateListViewDelegate del = new PopulateListViewDelegate(PopulateListView);
            this.Invoke(del); //invoke a delegate;m_alWorkOrderGroups may have changed in another process, unable to enumerate it
            return;
            }
            PopulateListView(null);
        }

        /// <summary>
        /// The row index becomes Ordering. After a column click the Items collection is already in
        /// sorted order, so this also stores the sorted order.
        /// </summary>
        private void SaveWOGroupOrdering()
        {
            for (int i = 0; i < lvWorkOrderGroups.Items.Count; i++)
            {
                ((WorkOrderGroup)lvWorkOrderGroups.Items[i].Tag).Ordering = i;
            }
        }

        /// <summary>
        /// This function returns the selected work order groups
        /// </summary>
        /// <returns></returns>
        private WorkOrderGroupList GetSelectedWOGroups()
        {
            // Builds a new list from the selected rows' Tag objects in selection order. The list
            // is empty when nothing is selected, so callers that index [0] must check the
            // selection first.
            WorkOrderGroupList oWOG = new WorkOrderGroupList();
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                ListViewItem oItem;
                for (int i = 0; i < lvWorkOrderGroups.SelectedItems.Count; i++)
                {
                    oItem = lvWorkOrderGroups.SelectedItems[i];
                    oWOG.Add((WorkOrderGroup)oItem.Tag);
                }
            }
            return oWOG;
        }

        /// <summary>
        /// This function returns the selected work order groups with work orders for Drag & Drop
        /// </summary>
        /// <returns></returns>
        private WorkOrderGroupList GetSelectedWOGroupsForItemDrags()
        {
            // Like GetSelectedWOGroups, but each group first gets its work orders from the
            // database appended to its WorkOrders list. That list is not cleared beforehand.
            WorkOrderGroupList woGroupList = new WorkOrderGroupList();
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                for (int i = 0; i < lvWorkOrderGroups.SelectedItems.Count; i++)
                {
                    var temp = (WorkOrderGroup)lvWorkOrderGroups.SelectedItems[i].Tag;
                    temp.WorkOrders.AddRange(m_oDataAccess.GetWorkOrdersForShippingConform(temp.ID));
                    woGroupList.Add(temp);
                }
            }
            return woGroupList;
        }
        #endregion



        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddEditShipmentControl));
            this.contextMenu2 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.miDropNumber = new System.Windows.Forms.ToolStripMenuItem();
            this.miDash = new System.Windows.Forms.ToolStripSeparator();
            this.miQtyLoaded = new System.Windows.Forms.ToolStripMenuItem();
            this.miLoadAll = new System.Windows.Forms.ToolStripMenuItem();
            this.miReset = new System.Windows.Forms.ToolStripMenuItem();
            this.miSetManifestPrinted = new System.Windows.Forms.ToolStripMenuItem();
            this.miSetPackingSlipPrinted = new System.Windows.Forms.ToolStripMenuItem();
            this.miPackagingType = new System.Windows.Forms.ToolStripMenuItem();
            this.splitAssembliesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miOrderByShipZone = new System.Windows.Forms.MenuItem();
            this.miOrderByDropNumber = new System.Windows.Forms.MenuItem();
            this.miOrderByBoth = new System.Windows.Forms.MenuItem();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.tabShipment = new System.Windows.Forms.TabControl();
            this.tpSummary = new System.Windows.Forms.TabPage();
            this.shipmentSummary1 = new ZALDETIA.SchedulerNET.ShippingRevised.ShipmentSummary();
            this.tpShipment = new System.Windows.Forms.TabPage();
            this.shipmentDetails1 = new ZALDETIA.SchedulerNET.ShippingRevised.ShipmentDetails();
            this.tpTrailer = new System.Windows.Forms.TabPage();
            this.shipmentTrailer1 = new ZALDETIA.SchedulerNET.ShippingRevised.ShipmentTrailer();
            this.lvWorkOrderGroups = new System.Windows.Forms.ListView();
            this.chWONum = new System.Windows.Forms.ColumnHeader();
            this.chSONum = new System.Windows.Forms.ColumnHeader();
            this.chLineNumber = new System.Windows.Forms.ColumnHeader();
            this.chStatus = new System.Windows.Forms.ColumnHeader();
            this.chQtyLoaded = new System.Windows.Forms.ColumnHeader();
            this.chQty = new System.Windows.Forms.ColumnHeader();
            this.chWindowCount = new System.Windows.Forms.ColumnHeader();
            this.chDropStatus = new System.Windows.Forms.ColumnHeader();
            this.chDropTime = new System.Windows.Forms.ColumnHeader();
            this.chReturn = new System.Windows.Forms.ColumnHeader();
            this.chShippingName = new System.Windows.Forms.ColumnHeader();
            this.chAddress1 = new System.Windows.Forms.ColumnHeader();
            this.chAddress2 = new System.Windows.Forms.ColumnHeader();
            this.chAddress3 = new System.Windows.Forms.ColumnHeader();
            this.chCity = new System.Windows.Forms.ColumnHeader();
            this.chState = new System.Windows.Forms.ColumnHeader();
            this.chShipZone = new System.Windows.Forms.ColumnHeader();
            this.chDropNum = new System.Windows.Forms.ColumnHeader();
            this.chShippingMethod = new System.Windows.Forms.ColumnHeader();
            this.chContainerCode = new System.Windows.Forms.ColumnHeader();
            this.chManifestPrinted = new System.Windows.Forms.ColumnHeader();
            this.chPackingSlipPrinted = new System.Windows.Forms.ColumnHeader();
            this.chTotalPackagingWeight = new System.Windows.Forms.ColumnHeader();
            this.chPackagingType = new System.Windows.Forms.ColumnHeader();
            this.ETAColumnHeader = new System.Windows.Forms.ColumnHeader();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.btnMoveUp = new System.Windows.Forms.ToolStripButton();
            this.btnMoveDown = new System.Windows.Forms.ToolStripButton();
            this.btnXML = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.labelSelect = new System.Windows.Forms.ToolStripLabel();
            this.btnAll = new System.Windows.Forms.ToolStripButton();
            this.btnNone = new System.Windows.Forms.ToolStripButton();
            this.contextMenu2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.tabShipment.SuspendLayout();
            this.tpSummary.SuspendLayout();
            this.tpShipment.SuspendLayout();
            this.tpTrailer.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // contextMenu2
            // 
            this.contextMenu2.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenu2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miDropNumber,
            this.miDash,
            this.miQtyLoaded,
            this.miLoadAll,
            this.miReset,
            this.miSetManifestPrinted,
            this.miSetPackingSlipPrinted,
            this.miPackagingType,
            this.splitAssembliesToolStripMenuItem});
            this.contextMenu2.Name = "contextMenu2";
            this.contextMenu2.Size = new System.Drawing.Size(249, 202);
            this.contextMenu2.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenu2_Popup);
            // 
            // miDropNumber
            // 
            this.miDropNumber.Name = "miDropNumber";
            this.miDropNumber.Size = new System.Drawing.Size(248, 24);
            this.miDropNumber.Text = "Drop Number";
            this.miDropNumber.Click += new System.EventHandler(this.miDropNumber_Click);
            // 
            // miDash
            // 
            this.miDash.Name = "miDash";
            this.miDash.Size = new System.Drawing.Size(245, 6);
            // 
            // miQtyLoaded
            // 
            this.miQtyLoaded.Name = "miQtyLoaded";
            this.miQtyLoaded.Size = new System.Drawing.Size(248, 24);
            this.miQtyLoaded.Text = "Load";
            this.miQtyLoaded.Visible = false;
            this.miQtyLoaded.Click += new System.EventHandler(this.miQtyLoaded_Click);
            // 
            // miLoadAll
            // 
            this.miLoadAll.Name = "miLoadAll";
            this.miLoadAll.Size = new System.Drawing.Size(248, 24);
            this.miLoadAll.Text = "Load All";
            this.miLoadAll.Click += new System.EventHandler(this.miLoadAll_Click);
            // 
            // miReset
            // 
            this.miReset.Name = "miReset";
            this.miReset.Size = new System.Drawing.Size(248, 24);
            this.miReset.Text = "Reset";
            this.miReset.Click += new System.EventHandler(this.miReset_Click);
            // 
            // miSetManifestPrinted
            // 
            this.miSetManifestPrinted.Name = "miSetManifestPrinted";
            this.miSetManifestPrinted.Size = new System.Drawing.Size(248, 24);
            this.miSetManifestPrinted.Text = "Reset Manifest Printed";
            this.miSetManifestPrinted.Click += new System.EventHandler(this.miSetManifestPrinted_Click);
            // 
            // miSetPackingSlipPrinted
            // 
            this.miSetPackingSlipPrinted.Name = "miSetPackingSlipPrinted";
            this.miSetPackingSlipPrinted.Size = new System.Drawing.Size(248, 24);
            this.miSetPackingSlipPrinted.Text = "Reset Packing Slip Printed";
            this.miSetPackingSlipPrinted.Click += new System.EventHandler(this.miSetPackingSlipPrinted_Click);
            // 
            // miPackagingType
            // 
            this.miPackagingType.Name = "miPackagingType";
            this.miPackagingType.Size = new System.Drawing.Size(248, 24);
            this.miPackagingType.Text = "Packaging Type";
            this.miPackagingType.Click += new System.EventHandler(this.miPackagingType_Click);
            // 
            // splitAssembliesToolStripMenuItem
            // 
            this.splitAssembliesToolStripMenuItem.Name = "splitAssembliesToolStripMenuItem";
            this.splitAssembliesToolStripMenuItem.Size = new System.Drawing.Size(248, 24);
            this.splitAssembliesToolStripMenuItem.Text = "Split Assemblies...";
            this.splitAssembliesToolStripMenuItem.Click += new System.EventHandler(this.splitAssembliesToolStripMenuItem_Click);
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
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.AutoScroll = true;
            this.splitContainer1.Panel1.Controls.Add(this.tabShipment);
            this.splitContainer1.Panel1MinSize = 300;
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.AutoScroll = true;
            this.splitContainer1.Panel2.Controls.Add(this.lvWorkOrderGroups);
            this.splitContainer1.Panel2.Controls.Add(this.toolStrip1);
            this.splitContainer1.Size = new System.Drawing.Size(1215, 753);
            this.splitContainer1.SplitterDistance = 400;
            this.splitContainer1.SplitterWidth = 6;
            this.splitContainer1.TabIndex = 3;
            // 
            // tabShipment
            // 
            this.tabShipment.Controls.Add(this.tpSummary);
            this.tabShipment.Controls.Add(this.tpShipment);
            this.tabShipment.Controls.Add(this.tpTrailer);
            this.tabShipment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabShipment.Location = new System.Drawing.Point(0, 0);
            this.tabShipment.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tabShipment.Name = "tabShipment";
            this.tabShipment.SelectedIndex = 0;
            this.tabShipment.Size = new System.Drawing.Size(1215, 400);
            this.tabShipment.TabIndex = 0;
            // 
            // tpSummary
            // 
            this.tpSummary.Controls.Add(this.shipmentSummary1);
            this.tpSummary.Location = new System.Drawing.Point(4, 25);
            this.tpSummary.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tpSummary.Name = "tpSummary";
            this.tpSummary.Padding = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tpSummary.Size = new System.Drawing.Size(1207, 371);
            this.tpSummary.TabIndex = 0;
            this.tpSummary.Text = "Summary";
            this.tpSummary.UseVisualStyleBackColor = true;
            // 
            // shipmentSummary1
            // 
            this.shipmentSummary1.AutoScroll = true;
            this.shipmentSummary1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentSummary1.Location = new System.Drawing.Point(5, 5);
            this.shipmentSummary1.Margin = new System.Windows.Forms.Padding(7, 6, 7, 6);
            this.shipmentSummary1.Name = "shipmentSummary1";
            this.shipmentSummary1.Size = new System.Drawing.Size(1197, 361);
            this.shipmentSummary1.TabIndex = 1;
            // 
            // tpShipment
            // 
            this.tpShipment.Controls.Add(this.shipmentDetails1);
            this.tpShipment.Location = new System.Drawing.Point(4, 25);
            this.tpShipment.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tpShipment.Name = "tpShipment";
            this.tpShipment.Padding = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tpShipment.Size = new System.Drawing.Size(1207, 371);
            this.tpShipment.TabIndex = 1;
            this.tpShipment.Text = "Shipment";
            this.tpShipment.UseVisualStyleBackColor = true;
            // 
            // shipmentDetails1
            // 
            this.shipmentDetails1.AutoScroll = true;
            this.shipmentDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentDetails1.Location = new System.Drawing.Point(5, 5);
            this.shipmentDetails1.Margin = new System.Windows.Forms.Padding(7, 6, 7, 6);
            this.shipmentDetails1.Name = "shipmentDetails1";
            this.shipmentDetails1.Size = new System.Drawing.Size(1197, 361);
            this.shipmentDetails1.TabIndex = 2;
            // 
            // tpTrailer
            // 
            this.tpTrailer.Controls.Add(this.shipmentTrailer1);
            this.tpTrailer.Location = new System.Drawing.Point(4, 25);
            this.tpTrailer.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tpTrailer.Name = "tpTrailer";
            this.tpTrailer.Padding = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.tpTrailer.Size = new System.Drawing.Size(1207, 371);
            this.tpTrailer.TabIndex = 2;
            this.tpTrailer.Text = "Trailer";
            this.tpTrailer.UseVisualStyleBackColor = true;
            // 
            // shipmentTrailer1
            // 
            this.shipmentTrailer1.AutoScroll = true;
            this.shipmentTrailer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentTrailer1.Location = new System.Drawing.Point(5, 5);
            this.shipmentTrailer1.Margin = new System.Windows.Forms.Padding(7, 6, 7, 6);
            this.shipmentTrailer1.Name = "shipmentTrailer1";
            this.shipmentTrailer1.Size = new System.Drawing.Size(1197, 361);
            this.shipmentTrailer1.TabIndex = 3;
            // 
            // lvWorkOrderGroups
            // 
            this.lvWorkOrderGroups.AllowDrop = true;
            this.lvWorkOrderGroups.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chWONum,
            this.chSONum,
            this.chLineNumber,
            this.chStatus,
            this.chQtyLoaded,
            this.chQty,
            this.chWindowCount,
            this.chDropStatus,
            this.chDropTime,
            this.chReturn,
            this.chShippingName,
            this.chAddress1,
            this.chAddress2,
            this.chAddress3,
            this.chCity,
            this.chState,
            this.chShipZone,
            this.chDropNum,
            this.chShippingMethod,
            this.chContainerCode,
            this.chManifestPrinted,
            this.chPackingSlipPrinted,
            this.chTotalPackagingWeight,
            this.chPackagingType,
            this.ETAColumnHeader});
            this.lvWorkOrderGroups.ContextMenuStrip = this.contextMenu2;
            this.lvWorkOrderGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvWorkOrderGroups.FullRowSelect = true;
            this.lvWorkOrderGroups.HideSelection = false;
            this.lvWorkOrderGroups.Location = new System.Drawing.Point(0, 42);
            this.lvWorkOrderGroups.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.lvWorkOrderGroups.Name = "lvWorkOrderGroups";
            this.lvWorkOrderGroups.Size = new System.Drawing.Size(1215, 305);
            this.lvWorkOrderGroups.TabIndex = 6;
            this.lvWorkOrderGroups.UseCompatibleStateImageBehavior = false;
            this.lvWorkOrderGroups.View = System.Windows.Forms.View.Details;
            this.lvWorkOrderGroups.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvWorkOrderGroups_ColumnClick);
            this.lvWorkOrderGroups.ColumnWidthChanged += new System.Windows.Forms.ColumnWidthChangedEventHandler(this.lvWorkOrderGroups_ColumnResize);
            this.lvWorkOrderGroups.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lvWorkOrderGroups_ItemDrag);
            this.lvWorkOrderGroups.DragDrop += new System.Windows.Forms.DragEventHandler(this.lvWorkOrderGroups_DragDrop);
            this.lvWorkOrderGroups.DragEnter += new System.Windows.Forms.DragEventHandler(this.lvWorkOrderGroups_DragEnter);
            // 
            // chWONum
            // 
            this.chWONum.Text = "WO#";
            this.chWONum.Width = 50;
            // 
            // chSONum
            // 
            this.chSONum.Text = "SO#";
            this.chSONum.Width = 50;
            // 
            // chLineNumber
            // 
            this.chLineNumber.Text = "Line #";
            // 
            // chStatus
            // 
            this.chStatus.Text = "Status";
            // 
            // chQtyLoaded
            // 
            this.chQtyLoaded.Text = "Qty Loaded";
            this.chQtyLoaded.Width = 70;
            // 
            // chQty
            // 
            this.chQty.Text = "Qty";
            this.chQty.Width = 50;
            // 
            // chWindowCount
            // 
            this.chWindowCount.Text = "Window Count";
            this.chWindowCount.Width = 85;
            // 
            // chDropStatus
            // 
            this.chDropStatus.Text = "Drop Status";
            this.chDropStatus.Width = 50;
            // 
            // chDropTime
            // 
            this.chDropTime.Text = "Drop Time";
            this.chDropTime.Width = 75;
            // 
            // chReturn
            // 
            this.chReturn.Text = "Return";
            // 
            // chShippingName
            // 
            this.chShippingName.Text = "Shipping Name";
            this.chShippingName.Width = 70;
            // 
            // chAddress1
            // 
            this.chAddress1.Text = "Address1";
            // 
            // chAddress2
            // 
            this.chAddress2.Text = "Address2";
            // 
            // chAddress3
            // 
            this.chAddress3.Text = "Address3";
            // 
            // chCity
            // 
            this.chCity.Text = "City";
            // 
            // chState
            // 
            this.chState.Text = "State";
            // 
            // chShipZone
            // 
            this.chShipZone.Text = "Ship Zone";
            this.chShipZone.Width = 80;
            // 
            // chDropNum
            // 
            this.chDropNum.Text = "Drop#";
            // 
            // chShippingMethod
            // 
            this.chShippingMethod.Text = "Shipping Method";
            this.chShippingMethod.Width = 100;
            // 
            // chContainerCode
            // 
            this.chContainerCode.Text = "Container Code";
            this.chContainerCode.Width = 100;
            // 
            // chManifestPrinted
            // 
            this.chManifestPrinted.Text = "Manifest Printed";
            this.chManifestPrinted.Width = 40;
            // 
            // chPackingSlipPrinted
            // 
            this.chPackingSlipPrinted.Text = "PackingSlip Printed";
            this.chPackingSlipPrinted.Width = 40;
            // 
            // chTotalPackagingWeight
            // 
            this.chTotalPackagingWeight.Text = "Total Packaging Weight";
            // 
            // chPackagingType
            // 
            this.chPackagingType.Text = "Packaging Type";
            // 
            // ETAColumnHeader
            // 
            this.ETAColumnHeader.Text = "ETA";
            this.ETAColumnHeader.Width = 150;
            // 
            // toolStrip1
            // 
            this.toolStrip1.AutoSize = false;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnMoveUp,
            this.btnMoveDown,
            this.btnXML,
            this.toolStripSeparator1,
            this.labelSelect,
            this.btnAll,
            this.btnNone});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.toolStrip1.Size = new System.Drawing.Size(1215, 42);
            this.toolStrip1.TabIndex = 11;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // btnMoveUp
            // 
            this.btnMoveUp.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveUp.Image")));
            this.btnMoveUp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnMoveUp.Name = "btnMoveUp";
            this.btnMoveUp.Size = new System.Drawing.Size(93, 39);
            this.btnMoveUp.Text = "Move Up";
            this.btnMoveUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnMoveDown
            // 
            this.btnMoveDown.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveDown.Image")));
            this.btnMoveDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnMoveDown.Name = "btnMoveDown";
            this.btnMoveDown.Size = new System.Drawing.Size(113, 39);
            this.btnMoveDown.Text = "Move Down";
            this.btnMoveDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // btnXML
            // 
            this.btnXML.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPExportData1;
            this.btnXML.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnXML.Name = "btnXML";
            this.btnXML.Size = new System.Drawing.Size(62, 39);
            this.btnXML.Text = "XML";
            this.btnXML.Click += new System.EventHandler(this.btnXML_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 42);
            // 
            // labelSelect
            // 
            this.labelSelect.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPSelect;
            this.labelSelect.Name = "labelSelect";
            this.labelSelect.Size = new System.Drawing.Size(72, 39);
            this.labelSelect.Text = "Select:";
            // 
            // btnAll
            // 
            this.btnAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAll.Name = "btnAll";
            this.btnAll.Size = new System.Drawing.Size(31, 39);
            this.btnAll.Text = "All";
            this.btnAll.Click += new System.EventHandler(this.btnAll_Click);
            // 
            // btnNone
            // 
            this.btnNone.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnNone.Name = "btnNone";
            this.btnNone.Size = new System.Drawing.Size(49, 39);
            this.btnNone.Text = "None";
            this.btnNone.Click += new System.EventHandler(this.btnNone_Click);
            // 
            // AddEditShipmentControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(0, 350);
            this.Controls.Add(this.splitContainer1);
            this.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.Name = "AddEditShipmentControl";
            this.Size = new System.Drawing.Size(1215, 753);
            this.contextMenu2.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.tabShipment.ResumeLayout(false);
            this.tpSummary.ResumeLayout(false);
            this.tpShipment.ResumeLayout(false);
            this.tpTrailer.ResumeLayout(false);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        #region EventHandlers
        /// <summary>
        /// Moves only the first selected row up one place. The sorter is cleared first so the
        /// reinserted row stays at its index instead of being placed by the sort. For example, a
        /// row at index 3 goes to 2, and Ordering is rewritten 0 to n-1 for all rows. At index 0
        /// nothing moves and Dirty is not raised.
        /// </summary>
        private void btnUp_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                ListViewItem oItem = lvWorkOrderGroups.SelectedItems[0];
                int iIndex = lvWorkOrderGroups.Items.IndexOf(oItem);
                if (iIndex > 0)
                {
                    lvWorkOrderGroups.ListViewItemSorter = null;
                    lvWorkOrderGroups.Items.RemoveAt(iIndex);
                    iIndex -= 1;
                    lvWorkOrderGroups.Items.Insert(iIndex, oItem);
                    SaveWOGroupOrdering();

                    if (Dirty != null)
                    {
                        Dirty();
                    }
                }
                // Selection and focus are set again on the row and it is scrolled into view; this
                // also runs when the row was already at the top.
                oItem.Selected = true;
                oItem.Focused = true;
                oItem.EnsureVisible();

                //temporary fix unsaved shipment
                if (SaveWorkOrderGroupOrdering != null)
                {
                    // The host is asked to save the ordering whenever something is selected, even
                    // when the row did not move.
                    SaveWorkOrderGroupOrdering(m_oShipment);
                }

            }
        }

        /// <summary>
        /// Mirror of btnUp_Click: the first selected row moves down one place, and the last row
        /// stays put without raising Dirty.
        /// </summary>
        private void btnDown_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                ListViewItem oItem = lvWorkOrderGroups.SelectedItems[0];
                int iIndex = lvWorkOrderGroups.Items.IndexOf(oItem);
                if (iIndex < lvWorkOrderGroups.Items.Count - 1)
                {
                    lvWorkOrderGroups.ListViewItemSorter = null;
                    lvWorkOrderGroups.Items.RemoveAt(iIndex);
                    iIndex += 1;
                    lvWorkOrderGroups.Items.Insert(iIndex, oItem);
                    SaveWOGroupOrdering();
                    if (Dirty != null)
                    {
                        Dirty();
                    }
                }
                oItem.Selected = true;
                oItem.Focused = true;
                oItem.EnsureVisible();

                //temporary fix unsaved shipment
                if (SaveWorkOrderGroupOrdering != null)
                {
                    SaveWorkOrderGroupOrdering(m_oShipment);
                }

            }
        }

        private void btnOrderBy_Click(object sender, System.EventArgs e)
        {//not used
        }

        /// <summary>
        /// Each of the three order-by handlers does the same thing. It calls SortMe on the
        /// shipment's groups, rebuilds the list (which renumbers Ordering from the new positions)
        /// and then raises Dirty.
        /// </summary>
        private void miOrderByShipZone_Click(object sender, System.EventArgs e)
        {
            m_oShipment.WorkOrderGroups.SortMe();
            PopulateListView();
            if (Dirty != null)
            {
                Dirty();
            }
        }

        private void miOrderByDropNumber_Click(object sender, System.EventArgs e)
        {
            m_oShipment.WorkOrderGroups.SortMe();
            PopulateListView();
            if (Dirty != null)
            {
                Dirty();
            }
        }

        private void miOrderByBoth_Click(object sender, System.EventArgs e)
        {
            m_oShipment.WorkOrderGroups.SortMe();
            PopulateListView();
            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Sorts the list on the clicked column. A new column starts ascending and a repeat click
        /// flips the direction: column 4 clicked twice gives ascending then descending, and a click
        /// on column 5 then gives ascending again. The comparer gets the displayed index, which
        /// matches the row's subitem index, and gets the type from the shifted designer index.
        /// </summary>
        private void lvWorkOrderGroups_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            Type oType;
            int designerColumn = e.Column;
            // With both columns removed, displayed column 8 shifts to 9 for Window Count and again
            // to 10 for Return. It therefore reads the type of the customer column, which is what
            // that position shows.
            if (m_oConfig.DealerSystem && designerColumn >= WINDOW_COUNT_COL)
            {
                designerColumn++;
            }
            if (!m_oConfig.ReturnedGoods && designerColumn >= RETURN_COL)
            {
                designerColumn++;
            }
            // m_oTypes is indexed by designer column position, but e.Column is the displayed
            // position after Window Count and Return may have been removed: each removed column
            // at or before the clicked one shifts it by one. Example: with only Return removed,
            // displayed column 6 is still Window Count and displayed column 9 reads m_oTypes[10].
            oType = m_oTypes[designerColumn];

            if (e.Column != m_iColumn)
            {
                m_iColumn = e.Column;
                m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            }
            else if (m_eSortOrder == System.Windows.Forms.SortOrder.Ascending)
            {
                m_eSortOrder = System.Windows.Forms.SortOrder.Descending;
            }
            else
            {
                m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            }
            // Assigning a sorter sorts the rows at once. Dirty is raised because that visible
            // order is what SaveWOGroupOrdering later stores.
            this.lvWorkOrderGroups.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, oType);
            if (Dirty != null)
            {
                Dirty();
            }
        }

        private void lvWorkOrderGroups_ColumnResize(object sender, System.Windows.Forms.ColumnWidthChangedEventArgs e)
        {
            // Every width change rewrites the whole preferences file.
            SavePreferences();
        }

        /// <summary>
        /// Writes one Column element with the header text and width for each current column.
        /// Nothing is written while the list is empty, which also skips width changes made during
        /// setup before rows exist. Any exception is swallowed, possibly leaving no file or a
        /// partial one.
        /// </summary>
        private void SavePreferences()
        {
            if (lvWorkOrderGroups.Items.Count == 0) return;

            try
            {
                if (m_oConfig.SharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
                {
                    m_sPreferenceFile = m_clsAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + PREFERENCE_FILE_NAME;
                }
                else
                {
                    string appPath = typeof(AdvancedShippingControl).Assembly.Location;
                    m_sPreferenceFile = appPath.Substring(0, appPath.LastIndexOf(Path.DirectorySeparatorChar)) + Path.DirectorySeparatorChar + PREFERENCE_FILE_NAME;
                }
                // The file is marked hidden after writing, and creating over an existing hidden
                // file fails on Windows, so the old file is deleted first.
                if (File.Exists(m_sPreferenceFile))
                {
                    File.Delete(m_sPreferenceFile);
                }
                System.Xml.XmlTextWriter oWriter;
                // UTF8Encoding(false) writes UTF-8 without a byte-order mark.
                oWriter = new System.Xml.XmlTextWriter(m_sPreferenceFile, new UTF8Encoding(false));
                oWriter.Formatting = System.Xml.Formatting.Indented;
                oWriter.WriteStartDocument();
                oWriter.WriteStartElement("AddEditShipmentControlPreferences");
                foreach (ColumnHeader ch in lvWorkOrderGroups.Columns)
                {
                    oWriter.WriteStartElement("Column");
                    oWriter.WriteElementString("Name", ch.Text);
                    oWriter.WriteElementString("Width", ch.Width.ToString());
                    oWriter.WriteEndElement();
                }
                oWriter.WriteEndDocument();
                oWriter.Close();
                File.SetAttributes(m_sPreferenceFile, FileAttributes.Hidden);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Applies saved widths by header text, and a missing file keeps the designer widths. Each
        /// saved name goes to the first column with that text, and names with no matching column
        /// are ignored. A Width that is not an integer throws into the catch, so widths already
        /// applied are kept and the rest are skipped.
        /// </summary>
        private void LoadPreferences()
        {
            // Same path rule as SavePreferences. It sits outside the try, so a failure while
            // building the path is not swallowed here.
            if (m_oConfig.SharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
            {
                m_sPreferenceFile = m_clsAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + PREFERENCE_FILE_NAME;
            }
            else
            {
                string appPath = typeof(AdvancedShippingControl).Assembly.Location;
                m_sPreferenceFile = appPath.Substring(0, appPath.LastIndexOf(Path.DirectorySeparatorChar)) + Path.DirectorySeparatorChar + PREFERENCE_FILE_NAME;
            }
            if (!File.Exists(m_sPreferenceFile)) return;

            try
            {
                System.Xml.XmlTextReader oReader = new System.Xml.XmlTextReader(m_sPreferenceFile);
                // Prohibiting DTD processing makes a file that contains a DTD fail to load, which
                // ends in the empty catch.
                oReader.DtdProcessing = System.Xml.DtdProcessing.Prohibit;
                System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
                xmlDoc.Load(oReader);
                // A relative name finds only Column elements directly under the root element,
                // which is the layout SavePreferences writes.
                System.Xml.XmlNodeList oNodes = xmlDoc.DocumentElement.SelectNodes("Column");
                if (oNodes == null)
                    return;
                foreach (System.Xml.XmlNode oNode in oNodes)
                {
                    string sName = oNode.SelectSingleNode("Name").InnerText;
                    int iWidth = Convert.ToInt32(oNode.SelectSingleNode("Width").InnerText);
                    foreach (ColumnHeader ch in lvWorkOrderGroups.Columns)
                    {
                        if (ch.Text == sName)
                        {
                            ch.Width = iWidth;
                            break;
                        }
                    }
                }
                oReader.Close();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Runs when the trailer reports changed data. Its inputs are saved into the shipment
        /// first, so the details tab then redraws from the updated object.
        /// </summary>
        private void OnRefreshData()
        {
            shipmentTrailer1.SaveInput();
            shipmentDetails1.RefreshControl(m_oShipment);
        }

        /// <summary>
        /// Relays a child's Dirty to this control's subscribers; nothing happens when none are
        /// attached.
        /// </summary>
        private void OnDirty()
        {
            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Relays the summary's print request and adds the current shipment.
        /// </summary>
        private void OnPrintExceptionReport()
        {
            if (PrintExceptionReport != null)
            {
                PrintExceptionReport(m_oShipment);
            }
        }

        /// <summary>
        /// Applies a method chosen in the details tab to every group and work order on the
        /// shipment; a name not found in the lookup changes nothing. Each group is flagged
        /// StatusUpdate, which lvWorkOrderGroups_DragDrop later uses to pick groups to save. The
        /// group's display text becomes the single method name.
        /// </summary>
        private void OnOverrideShipMethod(string newShipMethod)
        {
            ShippingMethod selectedShipMethod = MyUtilities.FindSelectedShipMethod(m_alShippingMethods, newShipMethod);
            if (selectedShipMethod == null)
            {
                return;
            }
            for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
            {
                WorkOrderGroup oWOG = (WorkOrderGroup)m_oShipment.WorkOrderGroups[i];
                oWOG.StatusUpdate = true;
                for (int j = 0; j < oWOG.WorkOrders.Count; j++)
                {
                    WorkOrder oWO = oWOG.WorkOrders[j];
                    oWO.ShippingMethod2 = selectedShipMethod.Name;
                    oWO.ShippingMethod2ID = selectedShipMethod.ShippingMethodID;
                }
                oWOG.ShippingMethod = selectedShipMethod.Name;
            }
            PopulateListView();
        }

        /// <summary>
        /// Same pattern for the zone: every work order gets the zone name and ID and each group
        /// shows the new name. StatusUpdate is not set here.
        /// </summary>
        private void OnOverrideShipZone(string newShipZone)
        {
            ShippingZone selectedShipZone = MyUtilities.FindSelectedShipZone(m_alShippingZones, newShipZone);
            if (selectedShipZone == null)
            {
                return;
            }
            for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
            {
                WorkOrderGroup oWOG = m_oShipment.WorkOrderGroups[i];
                for (int j = 0; j < oWOG.WorkOrders.Count; j++)
                {
                    WorkOrder oWO = oWOG.WorkOrders[j];
                    oWO.ShippingZone2 = selectedShipZone.Name;
                    oWO.ShippingZone2ID = selectedShipZone.ShippingZoneID;
                }
                oWOG.ShippingZone2 = selectedShipZone.Name;
            }
            PopulateListView();
        }

        /// <summary>
        /// There is no lookup here: the text, even when empty, goes to every work order on the
        /// shipment. Groups are not changed, but the list is still rebuilt.
        /// </summary>
        private void OnOverrideTrackingNumber(String newTrackingNumber)
        {
            for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
            {
                WorkOrderGroup oWOG = (WorkOrderGroup)m_oShipment.WorkOrderGroups[i];
                for (int j = 0; j < oWOG.WorkOrders.Count; j++)
                {
                    WorkOrder oWO = oWOG.WorkOrders[j];
                    oWO.TrackingNumber = newTrackingNumber;
                }
            }
            PopulateListView();
        }

        /// <summary>
        /// Passes the details control's trailer-needed decision on to the trailer tab.
        /// </summary>
        private void OnShippingMethodChanged(object sender, Boolean isTrailerNeeded, EventArgs e)
        {
            shipmentTrailer1.SetIsTrailerNeeded(isTrailerNeeded);
        }


        /// <summary>
        /// Adds dropped work orders to the shipment. In the AddEditShipment form it first clears
        /// their drop numbers and printed flags and assigns drop numbers. After the add, it applies
        /// the details tab's pending method, zone and tracking number to every group and recomputes
        /// group totals. In other forms only the add and Dirty happen.
        /// </summary>
        private void OnAddWorkOrders(WorkOrderList workOrders)
        {
            if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
            {
                for (int i = 0; i < workOrders.Count; i++)
                {
                    var temp = workOrders[i];
                    // Zeroing every drop number first means the loop below treats each work order
                    // as unassigned.
                    temp.DropNumber = 0;
                    temp.WOManifestPrinted = 0;
                    temp.WOPackingSlipPrinted = 0;
                }
                int drop = 0;
                // drop starts at the shipment's global drop number and is increased once for each
                // new client. For example, with drop at 3, a work order whose client has no number
                // on the shipment or in the database gets 4, other work orders of that client and
                // quote also get 4, and the next new client gets 5.
                drop = AdvancedShippingControl.FindGlobalDropNumber(m_oShipment.WorkOrderGroups);
                for (int i = 0; i < workOrders.Count; i++)
                {
                    WorkOrder workOrder = workOrders[i];
                    if (workOrder.DropNumber == 0)
                    {
                        // The lookup order is: a number the client already has on this shipment,
                        // then the client's stored number for the quote, then the next new number.
                        // -1 means not found at each step.
                        int dropNumber = AdvancedShippingControl.GetDropNumberByClient(m_oShipment.WorkOrderGroups, workOrder.ClientID);
                        if (dropNumber == -1 && m_oDataAccess != null)
                        {
                            dropNumber = m_oDataAccess.GetClientDropNumber(workOrder.QuoteID, workOrder.ClientID);
                        }
                        if (dropNumber == -1)
                        {
                            drop++;
                            dropNumber = drop;
                        }
                        //set the drop number with a distinct values
                        workOrders[i].DropNumber = dropNumber;
                        //loop work order list
                        //set the subsequent group drop numbers to this drop number
                        for (int j = 0; j < workOrders.Count; j++)
                        {
                            WorkOrder co_wo = workOrders[j];
                            // Spreads the number to other work orders with the same client and
                            // quote, so they are skipped as already numbered. The same client
                            // under another quote can get a different number.
                            if (co_wo.ClientID == workOrder.ClientID && co_wo.QuoteID == workOrder.QuoteID) //same ClientID and QuoteID use the same drop number
                            {
                                workOrders[j].DropNumber = workOrder.DropNumber;
                            }
                        }
                    }
                }
            }

            // The shipment is passed by ref, so the field may refer to a different object after
            // this call, and everything below reads the field again.
            m_oDataAccess.AddWorkOrders(ref m_oShipment, workOrders);
            if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
            {
                ShippingMethod oSM = null;
                // An empty name from the details tab means no override for that field, so oSM or
                // oSZ stays null.
                if (shipmentDetails1.NewShippingMethod.Length > 0)
                {//new method specified
                    oSM = MyUtilities.FindSelectedShipMethod(m_alShippingMethods, shipmentDetails1.NewShippingMethod);
                }
                ShippingZone oSZ = null;
                if (shipmentDetails1.NewShippingZone.Length > 0)
                {//new zone specified
                    oSZ = MyUtilities.FindSelectedShipZone(m_alShippingZones, shipmentDetails1.NewShippingZone);
                }
                // Applied to every work order on the shipment, not just the new ones, and even
                // when the text is empty.
                string newTrackingNumber = shipmentDetails1.NewTrackingNumber;
                for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
                {
                    WorkOrderGroup oWOG = m_oShipment.WorkOrderGroups[i];
                    // Per group, the drop number becomes the highest of its work orders' numbers,
                    // or 0 when there are none. Window count adds up split work orders, but a
                    // non-split one replaces the running total, and a non-split group is then
                    // multiplied by quantity. Example: a non-split group with quantity 3 and
                    // window count 2 gives 6, while a split group with 2 and 5 gives 7.
                    int windowCount = 0;
                    int dropNumber = 0;
                    ArrayList sArray = new ArrayList(); //For Special Case: records with multiple shipping methods
                    for (int j = 0; j < oWOG.WorkOrders.Count; j++)
                    {
                        WorkOrder oWO = oWOG.WorkOrders[j];
                        if (oWO.SplitFlag)
                        {
                            windowCount += oWO.WindowCount;
                        }
                        else
                        {
                            windowCount = oWO.WindowCount;
                        }
                        if (dropNumber < oWO.DropNumber)
                        {
                            dropNumber = oWO.DropNumber;
                        }
                        oWO.TrackingNumber = newTrackingNumber;
                        if (oSM != null)
                        {
                            oWO.ShippingMethod2 = oSM.Name;
                            oWO.ShippingMethod2ID = oSM.ShippingMethodID;
                        }
                        else
                        {
                            // Without a method override, the group's text lists each distinct
                            // method of its work orders in first-seen order, joined by a comma and
                            // a space. Methods A, B, A give A, B.
                            if (sArray.IndexOf(oWO.ShippingMethod2) == -1) //avoid duplicate elements
                                sArray.Add(oWO.ShippingMethod2);
                        }
                        if (oSZ != null)
                        {
                            oWO.ShippingZone2 = oSZ.Name;
                            oWO.ShippingZone2ID = oSZ.ShippingZoneID;
                        }
                    }
                    if (oSM != null)
                    {
                        oWOG.ShippingMethod = oSM.Name;
                    }
                    else
                    {
                        //For Special Case: formating and combining multiple shipping methods from Array  
                        string temp = String.Empty;
                        for (int s = 0; s < sArray.Count; s++)
                        {
                            temp += sArray[s].ToString();
                            if (s < sArray.Count - 1)
                            { temp += ", "; }
                        }
                        oWOG.ShippingMethod = temp;

                    }
                    oWOG.DropNumber = dropNumber;
                    if (!oWOG.SplitFlag)
                    {
                        windowCount *= Convert.ToInt32(oWOG.Quantity);
                    }
                    oWOG.TotalWindowCount = windowCount;
                }

                PopulateListView();
            }

            // Raised in both form cases once the work orders are on the shipment.
            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Starts dragging the selected groups out of this list. The shipment is reread first so
        /// the status checks use current data. In-transit or internally shipped shipments and users
        /// without drag permission get nothing, and a closed shipment with removal forbidden gets a
        /// warning.
        /// </summary>
        private void lvWorkOrderGroups_ItemDrag(object sender, ItemDragEventArgs e)
        {
            // When the query returns nothing, the current object is kept, including a null one.
            ShipmentList shipmentObject = m_oShipment != null ? m_oDataAccess.GetShipments(new List<int>() { m_oShipment.ID }, null) : new ShipmentList();

            if (shipmentObject.Count > 0)
            {
                m_oShipment = shipmentObject[0];
            }

            if (m_oShipment != null)
            {
                if (m_oShipment.Status == ShipmentStatus.InTransit)
                {
                    return;
                }
                else if (m_oShipment.InternalShipmentStatus == InternalShipmentStatus.Shipped) //Disable drag & drop for Internal and shipped
                {
                    return;
                }
            }

            if (m_bDragDrop)
            {
                ShipmentStatusShipped = false;
                if (!m_oConfig.CanRemoveWorkOrderOnShipmentClose)
                {
                    if (m_oShipment != null && m_oShipment.Status == ShipmentStatus.Shipped)
                    {
                        ShipmentStatusShipped = true;
                    }
                }

                if (!ShipmentStatusShipped)
                {
                    // The using block disposes the connection however the drop ends, and every
                    // database call in this branch shares it.
                    using (SqlConnection conn = m_oDataAccess.GetFENMEROConn()) //acquire pooled connection
                    {
                        WorkOrderGroupList woGroups = GetSelectedWOGroups();

                        // Source shipment of the drag, taken from the first selected group before
                        // the drop can change it.
                        int ShipmentID = woGroups[0].ShipmentID;

                        // Blocks until the drop ends. The list itself is the dragged data, and
                        // afterwards DragNDropTo, DragNDropSuccess, StatusMove and ShipmentID are
                        // read from it, so the drop target reports its outcome through those
                        // properties.
                        lvWorkOrderGroups.DoDragDrop(woGroups, DragDropEffects.Move);

                        bool isOmniDragging = (woGroups.DragNDropTo == "advancedShippingControl1");
                        if (woGroups.DragNDropSuccess && woGroups.Count > 0)
                        {
                            // Dropped on the base shipping control: StatusMove 1 removes the
                            // groups from their shipment, and 2 moves them to the list's
                            // ShipmentID. That list value then becomes ShipmentID here.
                            if (woGroups.DragNDropTo == "baseShippingControl1")
                            {
                                if (woGroups.StatusMove == 1)
                                {
                                    m_oDataAccess.RemoveWOGroupFromShipmentRevised(woGroups, conn);
                                }
                                else if (woGroups.StatusMove == 2)
                                {
                                    m_oDataAccess.MoveWOGroupToDiffShipmentRevised(woGroups, woGroups.ShipmentID, conn); //to ensure the drag/drop destination                            
                                }
                                ShipmentID = woGroups.ShipmentID;
                            }
                            else if (isOmniDragging)
                            {
                                // Omni drop: the destination is read from the first group's
                                // ShipmentID. An internal destination gets each group's work
                                // orders added and is saved as a whole; otherwise the groups are
                                // moved to it.
                                WorkOrderGroup oWGTemp = woGroups[0];
                                Shipment tempShipment = m_oDataAccess.GetShipment(oWGTemp.ShipmentID);
                                if (tempShipment.IsInternal)
                                {
                                    foreach (WorkOrderGroup wog in woGroups)
                                    {
                                        m_oDataAccess.AddWorkOrders(ref tempShipment, wog.WorkOrders);
                                    }

                                    m_oDataAccess.AddSmartShipment(tempShipment, conn);
                                }
                                else
                                {
                                    m_oDataAccess.MoveWOGroupToDiffShipmentRevised(woGroups, oWGTemp.ShipmentID, conn);
                                }
                            }

                            string activityType = "Plan Work Order";
                            string activityDesc = "Work order has been {0} for shipment #{1}.";

                            // History for each work order flagged RemoveFromShipment: an unplanned
                            // note and, when the two shipments differ, a planned note. In omni
                            // drags ShipmentID is the source and the group's ShipmentID is the
                            // destination; for the base control it is the other way round, so the
                            // two arguments swap.
                            foreach (WorkOrderGroup myWOG in woGroups)
                            {
                                foreach (WorkOrder co_wo in myWOG.WorkOrders)
                                {
                                    if (co_wo.RemoveFromShipment)
                                    {
                                        m_oDataAccess.AddWorkOrdersHistory(co_wo.WorkOrderID,
                                           activityType,
                                           string.Format(activityDesc, "unplanned",
                                           isOmniDragging ? ShipmentID : myWOG.ShipmentID));
                                        if (myWOG.ShipmentID != ShipmentID)
                                            m_oDataAccess.AddWorkOrdersHistory(co_wo.WorkOrderID,
                                            activityType,
                                            string.Format(activityDesc, "planned",
                                            isOmniDragging ? myWOG.ShipmentID : ShipmentID));
                                    }
                                }
                            }

                            // Every dragged group has both printed flags cleared in the database
                            // after a successful drop.
                            for (int i = 0; i < woGroups.Count; i++)
                            {
                                WorkOrderGroup oWOGTemp = woGroups[i];
                                string newValues = "ManifestPrinted = 0,PackingSlipPrinted =0 ";
                                string condition = "WorkOrderGroupID ='" + oWOGTemp.ID.ToString() + "'";
                                m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(condition, newValues, conn);
                            }

                            // -1 is passed for a status that was not recomputed, such as when the
                            // shipment ID is 0.
                            int retVal = -1;
                            int retVal2 = -1;

                            if (woGroups.DragNDropTo == "baseShippingControl1")
                            {
                                // A removal recomputes only the source, passes 0 as the
                                // destination and raises RefreshRemovedWorkOrderGroup so the host
                                // can drop the groups from its view. A move recomputes both source
                                // and destination.
                                if (woGroups.StatusMove == 1)  // Updating for the LHS dragndrop for source shipmentID
                                {
                                    if (m_oShipment.ID != 0)
                                    {
                                        retVal = m_oDataAccess.UpdateShipmentStatus(conn, m_oShipment.ID);
                                    }

                                    OnRefreshShipment(m_oShipment.ID, retVal, -1, 0, -1, -1);
                                    //In the current UI the drag n drop collapses items removed.
                                    if (RefreshRemovedWorkOrderGroup != null)
                                        RefreshRemovedWorkOrderGroup(woGroups, 0); //create delegate to pass tree node (WOG Node) in current view 
                                }
                                else if (woGroups.StatusMove == 2)
                                {
                                    if (m_oShipment.ID != 0)
                                    {
                                        retVal = m_oDataAccess.UpdateShipmentStatus(conn, m_oShipment.ID);
                                    }
                                    if (ShipmentID != 0)
                                    {
                                        retVal2 = m_oDataAccess.UpdateShipmentStatus(conn, ShipmentID);
                                    }
                                    OnRefreshShipment(m_oShipment.ID, retVal, -1, ShipmentID, retVal2, -1); // Updating for the LHS dragndrop for source AND destination shipmentID
                                }
                            }
                            else if (woGroups.DragNDropTo == "advancedShippingControl1")
                            {
                                // Omni drags recompute both statuses; the destination is skipped
                                // when ShipmentID is 0.
                                if (m_oShipment.ID != 0)
                                {
                                    retVal = m_oDataAccess.UpdateShipmentStatus(conn, m_oShipment.ID);
                                }
                                if (ShipmentID != 0) //handle drag Shipping Tab to Shipping Tab
                                {
                                    retVal2 = m_oDataAccess.UpdateShipmentStatus(conn, ShipmentID);
                                }
                                OnRefreshShipment(m_oShipment.ID, retVal, -1, ShipmentID, retVal2, -1); // updating for the OMNI AddEditShipment dragndrop on both source AND destination shipmentID
                            }
                        }
                    }
                }
                else
                {
                    ZALDETIABox.Show("You can not remove this workorder, because this shipment has been closed.", "Warning", MessageBoxButtons.OK);
                }
            }
        }


        /// <summary>
        /// Called when the drag-and-drop operation is complete.
        /// Adds the dropped work orders to the shipment.
        /// </summary>
        private void lvWorkOrderGroups_DragDrop(object sender, DragEventArgs e)
        {
            // Adds work orders dropped from elsewhere. The shipment is reread, and the drop is
            // refused for Shipped, InTransit or internally shipped shipments. Mismatch, capacity
            // and location checks feed a confirmation dialog. On Yes, unsuitable work orders are
            // filtered out, split-assembly ones go to their own dialog, and the rest join through
            // OnAddWorkOrders before groups are saved and the host is refreshed.
            string message = "";
            if (m_bDragDrop)
            {
                // Reread so the status check below uses the database state rather than the copy
                // loaded earlier.
                ShipmentList shipmentObject = m_oDataAccess.GetShipments(new List<int>() { m_oShipment.ID }, null);
                if (shipmentObject.Count > 0)
                {
                    m_oShipment = shipmentObject[0];
                }

                if (e.Data.GetDataPresent(typeof(WorkOrderList)) && m_oShipment != null)
                {
                    // Only a WorkOrderList is read; other data formats end the handler without a
                    // message.
                    WorkOrderList tmpWOList = (WorkOrderList)e.Data.GetData(typeof(WorkOrderList));
                    if (m_oShipment.Status != ShipmentStatus.Shipped && m_oShipment.Status != ShipmentStatus.InTransit
                        && m_oShipment.InternalShipmentStatus != InternalShipmentStatus.Shipped) //Disable drag & drop for Internal and shipped
                    {
                        using (SqlConnection conn = m_oDataAccess.GetFENMEROConn()) //acquire pooled connection
                        {
                            bool bInvalidShippingMethod = false;
                            bInvalidShippingMethod = !(MyUtilities.IsShipZoneNShipMethodMatch(m_oShipment.ShippingZoneID, m_oShipment.ShippingMethodID, tmpWOList));
                            bool overLoadCapacity = false;
                            bool overAreaCapacity = false;
                            // Capacity checks run only when over-capacity warnings are configured;
                            // otherwise both flags stay false.
                            if (m_oConfig.ShipmentOverCapacity)
                            {
                                overLoadCapacity = MyUtilities.OverLoadCapacity(tmpWOList, m_oShipment);
                                overAreaCapacity = MyUtilities.OverAreaCapacity(tmpWOList, m_oShipment);
                            }
                            // message is overwritten for each work order, so the dialog shows the
                            // warning from the last work order that raised one. Internal shipments
                            // compare against the receiving branch, and other shipments against
                            // the shipment's own branch.
                            if (m_oConfig.ShippingWarnOnInvalidLocation)
                            {
                                foreach (WorkOrder oWO in tmpWOList)
                                {
                                    string WOLocation = string.Empty;
                                    WorkOrder tmpWO = m_oDataAccess.GetWorkOrderByWorkOrderID(oWO.WorkOrderID, conn); //using conn pass from loop
                                    if (tmpWO != null)
                                    {
                                        WOLocation = tmpWO.Location;
                                    }

                                    if (m_oShipment.InternalShipmentStatus != InternalShipmentStatus.NotInternal)
                                    {
                                        if (WOLocation == m_oDataAccess.GetBranchName(m_oShipment.ReceivingBranchID))
                                        {
                                            message = "Warning: At least one Work Order is already located at the Shipment's Receiving Location";
                                        }
                                        else if (m_oDataAccess.GetParentBranchID(m_oShipment.ReceivingBranchID, true) != m_oDataAccess.GetParentBranchIDByQuoteID(oWO.QuoteID))
                                        {
                                            message = "Warning: At least one Work Order has a shipping location different than the Shipment's Receiving Location";
                                        }
                                    }
                                    else
                                    {
                                        if (m_oShipment.BranchID != m_oDataAccess.GetParentBranchIDByBranchName(WOLocation))
                                        {
                                            message = "Warning: At least one Work Order is not located at the Shipment's Branch";
                                        }
                                    }
                                }
                            }

                            // The dialog receives all the findings, and only a Yes result changes
                            // anything.
                            MoveWorkOrders oMoveWorkOrders = new MoveWorkOrders();
                            oMoveWorkOrders.Initialize(tmpWOList, m_oShipment.ShipmentNumber, m_oShipment.Status, bInvalidShippingMethod, overLoadCapacity, overAreaCapacity, message, m_oShipment.InternalShipmentStatus != InternalShipmentStatus.NotInternal, m_oShipment.WorkOrderGroups, m_oDataAccess);
                            if (oMoveWorkOrders.ShowDialog(this) == DialogResult.Yes)
                            {
                                foreach (WorkOrder wo in tmpWOList)
                                {
                                    m_oDataAccess.AddBackOrderReasonToWorkOrders(wo, m_oShipment.ID);
                                }

                                WorkOrderList multipleAssemblyWOList = new WorkOrderList();
                                // Walks backwards so RemoveAt does not shift entries still to be
                                // visited: with three entries where 2 and 0 are removed, index 1
                                // is still checked. Frozen or reserved work orders already on a
                                // shipment and completed ones are dropped, and split-assembly ones
                                // move to multipleAssemblyWOList.
                                for (int i = tmpWOList.Count - 1; 0 <= i; i--)
                                {
                                    WorkOrder tmpWO = m_oDataAccess.GetWorkOrderByWorkOrderID(tmpWOList[i].WorkOrderID, conn); //constructing temporary workorder, using conn pass from loop
                                    if ((tmpWO.CurrentScheduledStatus == ScheduledStatus.COFreeze && tmpWO.ShipmentNumber != 0)
                                        || (tmpWO.CurrentScheduledStatus == ScheduledStatus.COReserved && tmpWO.ShipmentNumber != 0)
                                        || tmpWO.CurrentScheduledStatus == ScheduledStatus.COWorkOrderComplete
                                        )
                                    {
                                        tmpWOList.RemoveAt(i);
                                        continue;
                                    }
                                    if (tmpWO.HasSplitAssembly)
                                    {
                                        tmpWOList.RemoveAt(i);
                                        multipleAssemblyWOList.Add(tmpWO);
                                    }
                                }
                                Refresh();
                                // Marks the dragged list as successful, so the drag source can
                                // read the outcome once its DoDragDrop returns.
                                tmpWOList.DragNDropSuccess = true;

                                // Split-assembly work orders skip OnAddWorkOrders and are handled
                                // entirely by this dialog.
                                if (multipleAssemblyWOList.Count > 0)
                                {
                                    SplitWorkOrderIntoAssemblies dlg = new SplitWorkOrderIntoAssemblies();
                                    dlg.Initialize(m_oConfig, multipleAssemblyWOList, m_oShipment);
                                    dlg.oDataAccess = m_oDataAccess;
                                    dlg.ShowDialog();
                                    dlg.Dispose();
                                }
                                if (tmpWOList.Count > 0)
                                {
                                    // Ship-date notes apply only to non-internal shipments that
                                    // have a ship date, and only when the setting is on. A note
                                    // goes to the queue only if the user confirms the dialog.
                                    if (m_oShipment.InternalShipmentStatus == InternalShipmentStatus.NotInternal
                                        && m_oShipment.ShipDate != DateTime.MinValue && m_oConfig.SendShipDateCommunication) //add for internal and empty shipdate
                                    {
                                        WorkOrderList workOrdersWithChangedShipDate = m_oDataAccess.GetWorkOrdersWithChangedShipDate(tmpWOList, m_oShipment.ShipDate, ShipDateCheckTypes.Shipment);
                                        if (workOrdersWithChangedShipDate.Count > 0)
                                        {
                                            FormChangeShipDate dlg = new FormChangeShipDate(true);
                                            dlg.HideDateTimePicker();
                                            dlg.FormTitle = "Add Communication Note";
                                            if (dlg.ShowDialog(this) == DialogResult.OK)
                                            {
                                                string commentToAdd = dlg.CommunicationNotes;
                                                dlg.Close(); dlg.Dispose(); dlg = null;
                                                m_oDataAccess.SendWorkOrdersToShipDateComQueue(workOrdersWithChangedShipDate, commentToAdd); //send to local DB queue
                                            }
                                        }
                                    }
                                    //start - remove work order from tempShipment WorkOrderGroupList(Display List)
                                    WorkOrderList tmpWOList_displaylist = new WorkOrderList();
                                    // Internal shipments add nothing to this list, so nothing is
                                    // removed for them. The copies carry only the IDs, line item
                                    // and split flag.
                                    foreach (WorkOrder wo in tmpWOList)
                                    {
                                        if (!m_oShipment.IsInternal) //do not run the below code for internal shipping
                                        {
                                            WorkOrder tmpWO = new WorkOrder();
                                            tmpWO.WorkOrderID = wo.WorkOrderID;
                                            tmpWO.WorkOrderGroupID = wo.WorkOrderGroupID;
                                            tmpWO.LineItemID = wo.LineItemID;
                                            tmpWO.SplitFlag = wo.SplitFlag;
                                            tmpWOList_displaylist.Add(tmpWO);
                                        }
                                    }
                                    m_oDataAccess.RemoveWorkOrderFromExistWorkOrderGroup(m_oShipment, tmpWOList_displaylist);
                                    //end - remove work order from tempShipment WorkOrderGroupList(Display List) 
                                    OnAddWorkOrders(tmpWOList);
                                    // Only groups flagged StatusUpdate, such as those touched by
                                    // OnOverrideShipMethod, are saved here with the shared
                                    // connection.
                                    for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
                                    {
                                        WorkOrderGroup workOrderGroup = (WorkOrderGroup)m_oShipment.WorkOrderGroups[i];
                                        if (workOrderGroup.StatusUpdate)
                                        {
                                            m_oDataAccess.AddSmartWOGroup(workOrderGroup, conn); //using conn pass from loop
                                        }
                                    }
                                }
                                // The status is recomputed even when every work order was filtered
                                // out.
                                int retVal = -1;
                                if (m_oShipment.ID != 0)
                                {
                                    retVal = m_oDataAccess.UpdateShipmentStatus(conn, m_oShipment.ID); //using conn pass from loop
                                }

                                OnRefreshShipment(m_oShipment.ID, retVal, m_WindowCount, 0, -1, -1);
                            }
                            // Runs whatever the dialog answer was, so the dialog is released in
                            // every case.
                            if (oMoveWorkOrders != null)
                            {
                                oMoveWorkOrders.Dispose();
                                oMoveWorkOrders.Close();
                                oMoveWorkOrders = null;
                            }
                        }
                    }
                    else
                    {
                        ZALDETIABox.Show("Adding a work order to a shipment that is shipped or in-transit is not allowed."
                            , "Warning");
                    }
                }
            }
        }

        /// <summary>
        /// Accepts only a WorkOrderList and only with drag permission; otherwise Effect stays None
        /// and no drop event follows.
        /// </summary>
        private void lvWorkOrderGroups_DragEnter(object sender, DragEventArgs e)
        {
            if (m_bDragDrop && e.Data.GetDataPresent(typeof(WorkOrderList)))
            {
                e.Effect = DragDropEffects.Move;
            }
        }

        /// <summary>
        /// Records a loaded quantity for the first selected group. Sash and window groups add the
        /// entered amount to what is already loaded and mark work orders whose quantity matches.
        /// Other groups take the entered amount as the total and mark that many work orders by
        /// position.
        /// </summary>
        private void miQtyLoaded_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0) return;

            WorkOrderGroup woGroup = ((WorkOrderGroup)lvWorkOrderGroups.SelectedItems[0].Tag);


            // Checked before the dialog, so no quantity is asked for when the client is on credit
            // hold.
            if (m_oConfig.PreventLoadForCreditHold && m_oDataAccess.GetClientCreditHold(woGroup.ClientID))
            {
                ZALDETIABox.Show("Cannot load item(s) due to credit hold. Please contact finance.", "Warning", MessageBoxButtons.OK);
                return;
            }


            ConfiguratorTypes configurators = ConfiguratorTypes.Default;
            configurators = woGroup.ConfiguratorTypes;
            if (configurators == ConfiguratorTypes.Sash || configurators == ConfiguratorTypes.Window)
            {
                // Sash and window groups need their work orders in memory to mark them, so the
                // work orders are fetched when the list is empty.
                if (woGroup.WorkOrders.Count <= 0)
                {
                    woGroup.WorkOrders.AddRange(m_oDataAccess.GetWorkOrdersForWorkOrderGroup(woGroup.ID));
                }
            }

            AddQuantityLoaded oAddQtyLoaded = new AddQuantityLoaded();
            oAddQtyLoaded.Initialize(woGroup);
            oAddQtyLoaded.ShowDialog(this);
            // Read before the dialog result is checked, but used only after OK.
            int iQtyLoaded = oAddQtyLoaded.QuantityLoaded;
            bool bOk = false;
            if (oAddQtyLoaded.DialogResult == DialogResult.OK) // if cancel we bail and don't do any updates
            {
                bOk = true;
            }
            oAddQtyLoaded.Close();
            oAddQtyLoaded.Dispose();

            if (bOk)
            {


                this.Refresh();

                configurators = ConfiguratorTypes.Default;
                configurators = woGroup.ConfiguratorTypes;
                if (configurators == ConfiguratorTypes.Sash || configurators == ConfiguratorTypes.Window)
                {
                    // Example: with 2 loaded and 3 entered, a sash or window group stores 5, while
                    // other types store 3.
                    woGroup.QuantityLoaded = woGroup.QuantityLoaded + Convert.ToDouble(iQtyLoaded);
                }
                else
                {
                    woGroup.QuantityLoaded = Convert.ToDouble(iQtyLoaded);
                }
                double iQtyLoadedRemainder = Convert.ToDouble(iQtyLoaded);
                if (woGroup.WorkOrders.Count > 0)
                {
                    for (int i = 0; i < woGroup.WorkOrders.Count; i++)
                    {
                        bool bChecked = false;
                        bool bprocess = false;
                        WorkOrder oWO = woGroup.WorkOrders[i];
                        switch (configurators)
                        {
                            // Example: 2 entered on a group with 5 of 9 loaded and unloaded work
                            // orders of quantity 1, 2 and 2. The first does not match, the second
                            // matches and uses up the 2, and the third no longer matches. When the
                            // group is fully loaded, every work order is marked.
                            case ConfiguratorTypes.Sash:
                            case ConfiguratorTypes.Window:
                                if (iQtyLoadedRemainder == oWO.WorkOrderQty && !oWO.IsLoaded)//Handle duplicate work orders(work orders that have the same qty)
                                {
                                    iQtyLoadedRemainder -= oWO.WorkOrderQty;
                                    bChecked = true;
                                    bprocess = true;
                                }
                                else if (woGroup.QuantityLoaded == woGroup.Quantity)
                                {
                                    bChecked = true;
                                    bprocess = true;
                                }
                                break;
                            default:
                                // Other types mark work orders by position: with 3 loaded, indexes
                                // 0 to 2 are loaded and the rest unloaded, so lowering the
                                // quantity unloads the tail.
                                if (i < woGroup.QuantityLoaded)
                                {
                                    bChecked = true;
                                }
                                else
                                {
                                    bChecked = false;
                                }
                                bprocess = true;
                                break;
                        }
                        if (bprocess)
                        {
                            // bChecked is passed by ref, and IsLoaded takes whatever value the
                            // data layer leaves in it.
                            m_oDataAccess.UpdateWOLoadStatus(oWO, ref bChecked);
                            oWO.IsLoaded = bChecked;
                        }
                    }
                }
                else
                {
                    switch (configurators)
                    {
                        case ConfiguratorTypes.Sash:
                        case ConfiguratorTypes.Window:
                            break;
                        default:
                            // With no work orders in memory, the group is cleared and then set to
                            // the new total in two group-level updates. Sash and window groups
                            // have no such path.
                            bool bCheck = false;
                            //Clear quantity loaded
                            m_oDataAccess.UpdateWOLoadStatus(woGroup.ID, woGroup.LineItemID, ref bCheck, woGroup.ShipmentNumber, 0);
                            bCheck = true;
                            m_oDataAccess.UpdateWOLoadStatus(woGroup.ID, woGroup.LineItemID, ref bCheck, woGroup.ShipmentNumber, Convert.ToInt32(woGroup.QuantityLoaded));
                            break;
                    }
                }

                int shipmentID = woGroup.ShipmentID;
                int retVal = -1;
                if (shipmentID != 0)
                {
                    // Passes a null connection. The status is recomputed for the group's shipment
                    // only when that shipment has an ID.
                    retVal = m_oDataAccess.UpdateShipmentStatus(null, shipmentID);
                }

                // Only the AddEditShipment form rebuilds here, swapping in this group object;
                // other hosts redraw through OnRefreshShipment.
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    PopulateListView(woGroup); 
                }
                if (OnRefreshShipment != null)
                {
                    OnRefreshShipment(woGroup.ShipmentID, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
                }
            }
        }

        /// <summary>
        /// Clears the loaded quantity of the selected groups. A group counts when it has a loaded
        /// quantity or has assemblies on the shipment, found by one database lookup for all
        /// selected groups; TryGetValue leaves 0 for groups missing from the result. With no such
        /// groups, a message is shown and nothing changes.
        /// </summary>
        private void miReset_Click(object sender, System.EventArgs e)
        {
            // create a new WorkOrderGroup
            var selectedWorkOrderGroups = new WorkOrderGroupList();

            // create a dictionary to hold item and assembly count lookup values
            IDictionary<Guid, int> workOrderGroupAssembliesCounts = new Dictionary<Guid, int>();

            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                // take the selected work order groups
                var query = lvWorkOrderGroups.SelectedItems.Cast<ListViewItem>()
                    .Select(item => new { item, wog = item.Tag as WorkOrderGroup })
                    .Where(x => x.wog != null)
                    .Select(x => x.wog);

                // look up the assembly counts for the selected work order groups
                workOrderGroupAssembliesCounts = m_oDataAccess.GetCountOfAssembliesOnShipmentForWorkOrderGroup(query);

                foreach (ListViewItem item in lvWorkOrderGroups.SelectedItems)
                {
                    var myWorkOrderGroup = item.Tag as WorkOrderGroup;

                    if (myWorkOrderGroup != null)
                    {
                        var woGroupId = myWorkOrderGroup.ID;

                        int assemblyCount = 0;
                        workOrderGroupAssembliesCounts.TryGetValue(woGroupId, out assemblyCount);

                        if (myWorkOrderGroup.QuantityLoaded != 0 || assemblyCount > 0)
                        {
                            selectedWorkOrderGroups.Add(myWorkOrderGroup);
                        }
                    }
                }
            }

            // check if there is anything to do, otherwise exit
            if (selectedWorkOrderGroups.Count == 0)
            {
                ZALDETIABox.Show("All Workorders were already unloaded!", "Warning", MessageBoxButtons.OK);
                return;
            }

            // do the work if they say to...
            if (ZALDETIABox.Show(@"Do you want to reset the Quantity Loaded?", "Warning", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // shipmentId ends as the last processed group's shipment, and only that shipment's
                // status is recomputed.
                int shipmentId = 0;
                int retVal = -1;

                foreach (var wog in selectedWorkOrderGroups)
                {
                    shipmentId = wog.ShipmentID;
                    int assemblyCount = 0;
                    Guid woGroupId = Guid.Empty;
                    woGroupId = wog.ID;
                    workOrderGroupAssembliesCounts.TryGetValue(woGroupId, out assemblyCount);
                    if (wog.QuantityLoaded == 0 && assemblyCount == 0) { continue; }

                    wog.QuantityLoaded = 0;
                    // Work orders in memory are unloaded one by one and the group-level update is
                    // skipped. Otherwise a single group-level update with quantity 0 does the
                    // reset.
                    if (wog.WorkOrders.Count > 0)
                    {
                        foreach (WorkOrder wo in wog.WorkOrders)
                        {
                            bool check = false;
                            m_oDataAccess.UpdateWOLoadStatus(wo, ref check);
                            wo.IsLoaded = check;
                        }
                        continue;
                    }

                    bool bCheck = false;
                    m_oDataAccess.UpdateWOLoadStatus(wog.ID, wog.LineItemID, ref bCheck, wog.ShipmentNumber, 0);
                }

                // do the updates if it is a valid shipment
                if (shipmentId != 0)
                {
                    retVal = m_oDataAccess.UpdateShipmentStatus(null, shipmentId);
                }

                // refresh the window as necessary
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    PopulateListView();
                }

                if (OnRefreshShipment != null && shipmentId != 0)
                {
                    OnRefreshShipment(shipmentId, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
                }
            }
        }

        /// <summary>
        /// Sets one drop number on all selected groups. The dialog starts from the highest current
        /// number, so groups with 2, 5 and 3 give 5. Work orders in memory take the number, and a
        /// group without them is updated in the database directly.
        /// </summary>
        private void miDropNumber_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0) return;

            WorkOrderGroupList oWOG = GetSelectedWOGroups();
            AddDropNumber oDropNum = new AddDropNumber();
            int maxDropNum = 0;
            for (int i = 0; i < oWOG.Count; i++)
            {
                WorkOrderGroup myWOG = (WorkOrderGroup)oWOG[i];
                if (maxDropNum < myWOG.DropNumber) maxDropNum = myWOG.DropNumber;
            }
            oDropNum.Initialize(maxDropNum);
            oDropNum.ShowDialog(this);
            if (oDropNum.DialogResult == DialogResult.OK)
            {
                int iDropNum = oDropNum.DropNumber;
                int retVal = -1;
                int lastShipmentID = 0;
                WorkOrderGroupList oWOG2 = GetSelectedWOGroups();
                for (int i = 0; i < oWOG2.Count; i++)
                {
                    WorkOrderGroup myWOG = (WorkOrderGroup)oWOG[i];
                    lastShipmentID = myWOG.ShipmentID;
                    if (myWOG.WorkOrders.Count > 0)
                    {
                        for (int j = 0; j < myWOG.WorkOrders.Count; j++)
                        {
                            myWOG.WorkOrders[j].DropNumber = iDropNum;
                        }
                    }
                    else
                    {
                        m_oDataAccess.UpdateWODropNumber(myWOG.ID, iDropNum);
                    }
                    myWOG.DropNumber = iDropNum;
                }
                // Only the last group's shipment has its status recomputed, and an ID of 0 skips
                // the update.
                if (lastShipmentID != 0)
                {
                    retVal = m_oDataAccess.UpdateShipmentStatus(null, lastShipmentID);
                }
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    PopulateListView();
                }
                if (OnRefreshShipment != null)
                {
                    OnRefreshShipment(lastShipmentID, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
                }
            }
            if (oDropNum != null)
            {
                oDropNum.Close();
                oDropNum.Dispose();
                oDropNum = null;
            }
        }

        /// <summary>
        /// Clears the manifest-printed flag on the selected groups. In the AddEditShipment form the
        /// change stays in memory and the list is rebuilt. Elsewhere each work order, or the group
        /// when it has none in memory, is written at once. No status is recomputed, so -1 goes to
        /// OnRefreshShipment.
        /// </summary>
        private void miSetManifestPrinted_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0) return;

            WorkOrderGroupList oWOG = GetSelectedWOGroups();
            int retVal = -1;
            int lastShipmentID = 0;
            for (int i = 0; i < oWOG.Count; i++)
            {
                WorkOrderGroup myWOG = (WorkOrderGroup)oWOG[i];
                myWOG.ManifestPrinted = false;
                lastShipmentID = myWOG.ShipmentID;
                if (myWOG.WorkOrders.Count > 0)
                {
                    for (int j = 0; j < myWOG.WorkOrders.Count; j++)
                    {
                        WorkOrder oWO = myWOG.WorkOrders[j];
                        oWO.WOManifestPrinted = 0;
                        if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                        {
                            m_oDataAccess.UpdateManifestPackingSlipPrintedforWorkOrders(oWO);
                        }
                    }
                }
                else
                {
                    if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                    {
                        string newValues = "ManifestPrinted = 0 ";
                        string condition = "WorkOrderGroupID ='" + myWOG.ID.ToString() + "'";
                        m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(condition, newValues);
                    }
                }
            }
            if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
            {
                PopulateListView();
            }
            if (OnRefreshShipment != null)
            {
                OnRefreshShipment(lastShipmentID, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
            }
        }

        /// <summary>
        /// Same as miSetManifestPrinted_Click, but for the packing-slip flag.
        /// </summary>
        private void miSetPackingSlipPrinted_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0) return;

            WorkOrderGroupList oWOG = GetSelectedWOGroups();
            int retVal = -1;
            int lastShipmentID = 0;
            for (int i = 0; i < oWOG.Count; i++)
            {
                WorkOrderGroup myWOG = (WorkOrderGroup)oWOG[i];
                myWOG.PackingSlipPrinted = false;
                lastShipmentID = myWOG.ShipmentID;
                if (myWOG.WorkOrders.Count > 0)
                {
                    for (int j = 0; j < myWOG.WorkOrders.Count; j++)
                    {
                        WorkOrder oWO = myWOG.WorkOrders[j];
                        oWO.WOPackingSlipPrinted = 0;
                        if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                        {
                            m_oDataAccess.UpdateManifestPackingSlipPrintedforWorkOrders(oWO);
                        }
                    }
                }
                else
                {
                    if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                    {
                        string newValues = " PackingSlipPrinted = 0 ";
                        string condition = " WorkOrderGroupID ='" + myWOG.ID.ToString() + "'";
                        m_oDataAccess.UpdatePackingSlipPrintedforWorkOrders(condition, newValues);
                    }
                }
            }
            if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
            {
                PopulateListView();
            }
            if (OnRefreshShipment != null)
            {
                OnRefreshShipment(lastShipmentID, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
            }
        }

        /// <summary>
        /// Loads the full quantity on selected groups that are not yet fully loaded. With
        /// credit-hold prevention on, each distinct client is checked once and cached. Any held
        /// client blocks the whole action, and the message lists its sales orders comma-separated,
        /// for example 1001,1002.
        /// </summary>
        private void miLoadAll_Click(object sender, System.EventArgs e)
        {
            WorkOrderGroupList oWOGList = new WorkOrderGroupList();
            if (lvWorkOrderGroups.SelectedItems.Count > 0)
            {
                for (int i = 0; i < lvWorkOrderGroups.SelectedItems.Count; i++)
                {
                    WorkOrderGroup myWOG = (WorkOrderGroup)lvWorkOrderGroups.SelectedItems[i].Tag;
                    if (myWOG.QuantityLoaded != myWOG.Quantity) //Making sure that it does revert from out of range numbers
                    {
                        oWOGList.Add(myWOG);
                    }
                }
            }


            if (m_oConfig.PreventLoadForCreditHold)
            {
                HashSet<string> noloadSalesOrderNumber = new HashSet<string>();

                // Dictionary to store the result of credit holds for each client
                Dictionary<Guid, bool> clientCreditChecks = new Dictionary<Guid, bool>();


                // The credit check covers every selected group, including fully loaded ones that
                // were left out of oWOGList.
                if (lvWorkOrderGroups.SelectedItems.Count > 0)
                {
                    for (int i = 0; i < lvWorkOrderGroups.SelectedItems.Count; i++)
                    {
                        WorkOrderGroup myWOG = (WorkOrderGroup)lvWorkOrderGroups.SelectedItems[i].Tag;
                        if (!clientCreditChecks.ContainsKey(myWOG.ClientID))
                        {
                            bool creditHold = m_oDataAccess.GetClientCreditHold(myWOG.ClientID);
                            clientCreditChecks.Add(myWOG.ClientID, creditHold);
                            if (creditHold)
                            {
                                if (!noloadSalesOrderNumber.Contains(myWOG.SalesOrderNumber))
                                {
                                    noloadSalesOrderNumber.Add(myWOG.SalesOrderNumber);
                                }
                            }

                        }
                        else
                        {
                            if (clientCreditChecks[myWOG.ClientID])
                            {

                                if (!noloadSalesOrderNumber.Contains(myWOG.SalesOrderNumber))
                                {
                                    noloadSalesOrderNumber.Add(myWOG.SalesOrderNumber);
                                }


                            }
                        }

                    }
                }
                if (noloadSalesOrderNumber.Count > 0)
                {
                    ZALDETIABox.Show("Cannot load below sales orders due to credit hold. Please contact finance." + Environment.NewLine + string.Join(",", noloadSalesOrderNumber.ToArray()), "Warning", MessageBoxButtons.OK);
                    return;
                }
            }






            if (oWOGList.Count == 0)
            {
                ZALDETIABox.Show("All Workorders have been loaded.", "Warning", MessageBoxButtons.OK);
                return;
            }

            // Nothing changes unless the user answers Yes.
            if (ZALDETIABox.Show("Do you want to load all quantity?", "Warning", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {

                int shipmentId = 0;
                int retVal = -1;

                for (int i = 0; i < oWOGList.Count; i++)
                {
                    WorkOrderGroup myWOG = (WorkOrderGroup)oWOGList[i];
                    shipmentId = myWOG.ShipmentID;
                    // The loaded quantity becomes the full quantity. Work orders in memory are
                    // each marked loaded; otherwise one group-level update marks the group, with a
                    // quantity argument of 0.
                    if (myWOG.QuantityLoaded != myWOG.Quantity)
                    {
                        myWOG.QuantityLoaded = myWOG.Quantity;
                        if (myWOG.WorkOrders.Count > 0)
                        {
                            for (int j = 0; j < myWOG.WorkOrders.Count; j++)
                            {
                                WorkOrder oWO = myWOG.WorkOrders[j];
                                bool bChecked = true;
                                m_oDataAccess.UpdateWOLoadStatus(oWO, ref bChecked);
                                oWO.IsLoaded = bChecked;
                            }
                        }
                        else
                        {
                            bool bChecked = true;
                            m_oDataAccess.UpdateWOLoadStatus(myWOG.ID, myWOG.LineItemID, ref bChecked, myWOG.ShipmentNumber, 0);
                        }
                    }
                }

                // As in the other handlers, only the last group's shipment has its status
                // recomputed.
                if (shipmentId != 0)
                {
                    retVal = m_oDataAccess.UpdateShipmentStatus(null, shipmentId);
                }
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    PopulateListView();
                }
                if (OnRefreshShipment != null && shipmentId != 0)
                {
                    OnRefreshShipment(shipmentId, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
                }
            }
        }

        /// <summary>
        /// Changes packaging on the selected groups, skipping the dialog when it already reports
        /// Cancel after construction. For each work order, the old packaging weight is taken off
        /// the total and the new one added. Total 110, old packaging 5 and quantity 2 give a weight
        /// of 100, and new packaging 8 gives a total of 116. Split work orders use WorkOrderQty
        /// instead of Quantity.
        /// </summary>
        private void miPackagingType_Click(object sender, System.EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count <= 0) return;

            bool updatePackaging = false;
            int packagingID = 0;
            double packagingWeight = 0;
            String packagingName = String.Empty;
            PackagingType dlg = new PackagingType(m_clsAppObject, m_oDataAccess);
            if (dlg.DialogResult == DialogResult.Cancel)
            {
                return;
            }
            dlg.ShowDialog(this);
            if (dlg.DialogResult == DialogResult.OK)
            {
                updatePackaging = true;
                packagingID = dlg.PackagingID;
                packagingWeight = dlg.Weight;
                packagingName = dlg.PackagingName;
            }
            dlg.Close();
            dlg.Dispose();
            dlg = null;

            if (updatePackaging)
            {
                WorkOrderGroupList oWOG = GetSelectedWOGroups();
                int retVal = -1;
                int lastShipmentID = 0;
                for (int i = 0; i < oWOG.Count; i++)
                {
                    WorkOrderGroup myWOG = (WorkOrderGroup)oWOG[i];
                    lastShipmentID = myWOG.ShipmentID;
                    if (myWOG.WorkOrders.Count > 0)
                    {
                        for (int j = 0; j < myWOG.WorkOrders.Count; j++)
                        {
                            WorkOrder oWO = myWOG.WorkOrders[j];
                            if (oWO.SplitFlag)
                            {
                                oWO.Weight = oWO.TotalWeight - oWO.PackagingWeight * oWO.WorkOrderQty;
                            }
                            else
                            {
                                oWO.Weight = oWO.TotalWeight - oWO.PackagingWeight * oWO.Quantity;
                            }
                            oWO.PackagingID = packagingID;
                            oWO.PackagingWeight = packagingWeight;
                            oWO.PackagingName = packagingName;
                            if (oWO.SplitFlag)
                            {
                                oWO.TotalWeight = oWO.Weight + (oWO.PackagingWeight * oWO.WorkOrderQty);
                            }
                            else
                            {
                                oWO.TotalWeight = oWO.Weight + (oWO.PackagingWeight * oWO.Quantity);
                            }
                            if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                            {
                                m_oDataAccess.UpdatePackagingWorkOrders(oWO);
                            }
                        }
                    }
                    else
                    {
                        // Groups without work orders in memory change only their displayed name
                        // and weight. Outside AddEditShipment, the packaging ID is written by
                        // group.
                        myWOG.PackagingName = packagingName;
                        myWOG.PackagingWeight = packagingWeight;

                        if (this.ParentForm.Name.ToLower() != "AddEditShipment".ToLower())
                        {
                            m_oDataAccess.UpdatePackagingWorkOrders(myWOG.ID, packagingID);
                        }
                    }
                }

                // In AddEditShipment nothing has been written yet, so the list and the details
                // tab's weights are recomputed from memory.
                if (this.ParentForm.Name.ToLower() == "AddEditShipment".ToLower())
                {
                    PopulateListView();
                    shipmentDetails1.RefreshWeightCalculations();
                }
                if (OnRefreshShipment != null)
                {
                    OnRefreshShipment(lastShipmentID, retVal, m_oShipment.TotalWindowCount, 0, -1, -1);
                }
            }
        }

        /// <summary>
        /// Works only on exactly one selected group. Its work orders come from memory or, when
        /// there are none, from GetWorkOrdersByWorkOrderGroupID; an empty result shows no dialog.
        /// </summary>
        private void splitAssembliesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems != null)
            {
                if (lvWorkOrderGroups.SelectedItems.Count == 1)
                {
                    WorkOrderGroup selectedWorkOrderGroup = (WorkOrderGroup)lvWorkOrderGroups.SelectedItems[0].Tag;
                    if (selectedWorkOrderGroup != null)
                    {
                        WorkOrderList workOrdersOnWorkOrderGroup = selectedWorkOrderGroup.WorkOrders;
                        if (workOrdersOnWorkOrderGroup == null || workOrdersOnWorkOrderGroup.Count == 0)
                        {
                            workOrdersOnWorkOrderGroup = GetWorkOrdersByWorkOrderGroupID(selectedWorkOrderGroup.ID);
                        }
                        if (workOrdersOnWorkOrderGroup != null && workOrdersOnWorkOrderGroup.Count > 0)
                        {
                            SplitWorkOrderIntoAssemblies dlg = new SplitWorkOrderIntoAssemblies();
                            dlg.Initialize(m_oConfig, workOrdersOnWorkOrderGroup, m_oShipment);
                            dlg.oDataAccess = m_oDataAccess;
                            dlg.ShowDialog();
                            dlg.Dispose();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Runs a stored procedure and returns work orders that hold only the ID, number and line
        /// item ID. On error the error dialog is shown and whatever was read so far is returned;
        /// the reader and connection are closed in finally.
        /// </summary>
        private WorkOrderList GetWorkOrdersByWorkOrderGroupID(Guid workOrderGroupID)
        {
            WorkOrderList workOrders = new WorkOrderList();
            SqlConnection conn = null;
            SqlDataReader oReader = null;
            try
            {
                // Opens its own connection from the configured string rather than using
                // GetFENMEROConn, with the configured command timeout.
                conn = new SqlConnection(m_oConfig.FENMEROConnectionString);
                conn.Open();
                SqlCommand oComm = new SqlCommand("GetWorkOrdersForWorkOrderGroupByWorkOrderGroupID", conn);
                oComm.CommandType = CommandType.StoredProcedure;
                oComm.CommandTimeout = m_oConfig.CommandTimeOut;
                oComm.Parameters.Add("@WorkOrderGroupID", SqlDbType.UniqueIdentifier);
                oComm.Parameters["@WorkOrderGroupID"].Value = workOrderGroupID;
                oReader = oComm.ExecuteReader();

                while (oReader.Read())
                {
                    WorkOrder workOrder = new WorkOrder();
                    if (oReader["WorkOrderID"] != System.DBNull.Value) workOrder.WorkOrderID = Convert.ToInt32(oReader["WorkOrderID"]);
                    if (oReader["WorkOrderNumber"] != System.DBNull.Value) workOrder.WorkOrderNumber = oReader["WorkOrderNumber"].ToString();
                    // The GUID is parsed from the string form of the reader's value.
                    if (oReader["LineItemID"] != System.DBNull.Value) workOrder.LineItemID = new Guid(oReader["LineItemID"].ToString());
                    workOrder.SplitFlag = true; // because it's WorkOrderGroupID it's guaranteed to be split!

                    workOrders.Add(workOrder);
                }
            }
            catch (Exception ex)
            {
                ErrorHandler oErrHandler = new ErrorHandler(ex);
                oErrHandler.ShowDialog();
                oErrHandler.Dispose();
            }
            finally
            {
                if (oReader != null && oReader.IsClosed != true) { oReader.Close(); oReader = null; }
                if (conn != null && conn.State != ConnectionState.Closed) { conn.Close(); conn = null; }
            }
            return workOrders;
        }


        /// <summary>
        /// Exports the shipment manifest to XML for the first selected group's sales order. The
        /// quote ID is looked up by sales order number, and an error is shown when none is found.
        /// The shipment is cloned and wrapped in a one-item list, and nothing is written if the
        /// save dialog is cancelled.
        /// </summary>
        private void btnXML_Click(object sender, EventArgs e)
        {
            if (lvWorkOrderGroups.SelectedItems.Count < 1)
            {
                MessageBox.Show("No work orders are selected.", this.Name, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            WorkOrderGroup SelectedWorkOrderGroup = (WorkOrderGroup)(lvWorkOrderGroups.SelectedItems[0].Tag);

            //lets get QuoteID
            DataSet oQuoteDS = m_oDataAccess.GetQuoteInfoByQuoteNumber(SelectedWorkOrderGroup.SalesOrderNumber);
            // Only the first matching quote row is used.
            if (oQuoteDS.Tables[0].Rows.Count > 0)
            {
                DataRow oRow = oQuoteDS.Tables[0].Rows[0];
                Guid myQuoteID = new Guid(oRow["QuoteID"].ToString());

                //get export file name
                SaveFileDialog ofd = new SaveFileDialog();
                ofd.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*";

                Shipment myShipment = m_oShipment.CloneMe();


                ShipmentList shipments = new ShipmentList();
                shipments.Add(myShipment);

                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    ReportingShared.GenerateShippingManifestXmlAll(ofd.FileName, shipments, 0, 40, myQuoteID, m_oDataAccess, m_oConfig.PreventLoadForCreditHold);
                }
            }
            else
            {
                MessageBox.Show("Sales order information was not found.", this.Name, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
        }

        /// <summary>
        /// Selects every row one at a time.
        /// </summary>
        private void btnAll_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in lvWorkOrderGroups.Items)
            {
                item.Selected = true;
            }
        }

        private void btnNone_Click(object sender, EventArgs e)
        {
            lvWorkOrderGroups.SelectedItems.Clear();
        }

        /// <summary>
        /// Rebuilds the context menu's visibility each time it opens. The shipment is reread, and
        /// here InTransit also counts as closed. Items by index: 0 Drop Number, 1 separator, 2
        /// Load, 3 Load All, 4 Reset, 5 Reset Manifest Printed, 6 Reset Packing Slip Printed, 7
        /// Packaging Type; Split Assemblies is set through its own field.
        /// </summary>
        private void contextMenu2_Popup(object sender, System.ComponentModel.CancelEventArgs e)
        {
            ShipmentList shipmentObject = m_oShipment != null ? m_oDataAccess.GetShipments(new List<int>() { m_oShipment.ID }, null) : new ShipmentList();

            if (shipmentObject.Count > 0)
            {
                m_oShipment = shipmentObject[0];
            }
            ShipmentStatusShipped = false;

            if (!m_oConfig.CanRemoveWorkOrderOnShipmentClose && m_oShipment != null)
            {
                if (m_oShipment.Status == ShipmentStatus.Shipped ||
                    m_oShipment.Status == ShipmentStatus.InTransit)
                {
                    ShipmentStatusShipped = true;
                }
            }

            // For a closed shipment, only the two reset-printed items stay visible.
            if (ShipmentStatusShipped)
            {
                this.contextMenu2.Items[0].Visible = false;
                this.contextMenu2.Items[1].Visible = false;
                this.contextMenu2.Items[2].Visible = false;
                this.contextMenu2.Items[3].Visible = false;
                this.contextMenu2.Items[4].Visible = false;
                this.contextMenu2.Items[5].Visible = true;
                this.contextMenu2.Items[6].Visible = true;
                this.contextMenu2.Items[7].Visible = false;

                this.splitAssembliesToolStripMenuItem.Visible = false;
                return;
            }

            if (lvWorkOrderGroups.SelectedItems != null)
            {
                // With nothing selected, every item is hidden.
                if (lvWorkOrderGroups.SelectedItems.Count == 0)
                {
                    this.contextMenu2.Items[0].Visible = false;
                    this.contextMenu2.Items[1].Visible = false;
                    this.contextMenu2.Items[2].Visible = false;
                    this.contextMenu2.Items[3].Visible = false;
                    this.contextMenu2.Items[4].Visible = false;
                    this.contextMenu2.Items[5].Visible = false;
                    this.contextMenu2.Items[6].Visible = false;
                    this.contextMenu2.Items[7].Visible = false;

                    this.splitAssembliesToolStripMenuItem.Visible = false;
                }
                else if (lvWorkOrderGroups.SelectedItems.Count == 1)
                {

                    // A single selection shows every item. Load is hidden again for a fully loaded
                    // sash or window group, and the reset-printed items are enabled only when
                    // their flag is set, replacing the permission-based Enabled.
                    this.contextMenu2.Items[0].Visible = true;
                    this.contextMenu2.Items[1].Visible = true;
                    this.contextMenu2.Items[2].Visible = true;

                    WorkOrderGroup myWOG = (WorkOrderGroup)(lvWorkOrderGroups.SelectedItems[0].Tag);
                    this.contextMenu2.Items[5].Enabled = myWOG.ManifestPrinted;
                    this.contextMenu2.Items[6].Enabled = myWOG.PackingSlipPrinted;

                    if (myWOG.WorkOrders.Count > 0)
                    {
                        WorkOrder workOrder = myWOG.WorkOrders[0];
                        if (workOrder.ConfiguratorType == ConfiguratorTypes.Sash || workOrder.ConfiguratorType == ConfiguratorTypes.Window)
                        {
                            if (myWOG.Quantity == myWOG.QuantityLoaded)
                            {
                                contextMenu2.Items[2].Visible = false;
                            }
                        }
                    }

                    this.contextMenu2.Items[3].Visible = true;
                    this.contextMenu2.Items[4].Visible = true;
                    this.contextMenu2.Items[5].Visible = true;
                    this.contextMenu2.Items[6].Visible = true;
                    this.contextMenu2.Items[7].Visible = true;

                    this.splitAssembliesToolStripMenuItem.Visible = m_oConfig.AllowSplitAssemblies;
                }
                else
                {
                    // With several rows selected, the separator and Load are hidden, since Load
                    // acts only on the first selected group; Split Assemblies is hidden too.
                    this.contextMenu2.Items[0].Visible = true;
                    this.contextMenu2.Items[1].Visible = false;
                    this.contextMenu2.Items[2].Visible = false;
                    this.contextMenu2.Items[3].Visible = true;
                    this.contextMenu2.Items[4].Visible = true;
                    this.contextMenu2.Items[5].Visible = true;
                    this.contextMenu2.Items[6].Visible = true;
                    this.contextMenu2.Items[7].Visible = true;

                    this.splitAssembliesToolStripMenuItem.Visible = false;
                }
            }
            else
            {
                // Without a selection collection, every item is hidden.
                this.contextMenu2.Items[0].Visible = false;
                this.contextMenu2.Items[1].Visible = false;
                this.contextMenu2.Items[2].Visible = false;
                this.contextMenu2.Items[3].Visible = false;
                this.contextMenu2.Items[4].Visible = false;
                this.contextMenu2.Items[5].Visible = false;
                this.contextMenu2.Items[6].Visible = false;
                this.contextMenu2.Items[7].Visible = false;

                this.splitAssembliesToolStripMenuItem.Visible = false;
            }
        }
        #endregion
    }
}
