/*
 * Opens a dialog for creating or editing one purchase order by wrapping a
 * PurchaseOrderControlRevised and handling the record locking, user rights, part searches and
 * saved window size around it. The caller builds the form, calls Initialize, then shows it.
 * Initialize reads the user's rights, takes a database lock on an existing order (and on a shared
 * vendor shipment, checks the other orders' locks first), then hands the data to the control.
 * Failures are recorded in DialogResult or _lockFailed and acted on when the form is first
 * activated, which closes it. On closing, the form saves its size and releases its own lock.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;
using TormeVex.Purchasing;
using TormeVex;
using ZALDETIA.SchedulerNET.Data;
using IxraRa = ZALDETIA.SchedulerNET.Data.IxraRa;
using ZALDETIA.InventoryManager;
using ZALDETIA.InventoryManager.CommonLibrary;


namespace ZALDETIA.SchedulerNET {
    /// <summary>
    /// This class defines a Form for Editing Purchase Orders
    /// </summary>
    public partial class FormEditPurchaseOrder : System.Windows.Forms.Form {
        /// <summary>
        /// Gives F1 and the caption help button access to the purchase order topic in the compiled
        /// help file.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Purchase_Order_Form.htm";

        List<PurchasedPartsGroup> m_alPurchasedPartGroups = new List<PurchasedPartsGroup>();

        /// <summary>
        /// Vendor and location passed to Initialize, with null replaced by an empty string.
        /// </summary>
        private string m_sSelectedLocation;
        private string m_sSelectedVendor;
        private SchedulerConfiguration m_oSchedulerConfig;
        private BaseDataAccess m_oDataAccess;
        private clsApplicationObject m_clsAppObject;
        private bool m_bPrint;
        private bool m_bElectronicFile;
        private bool m_bIsReorder;
        /// <summary>
        /// Result of the latest RequestLock call; each call overwrites it, so after the shipment
        /// check it holds whichever lock was requested last.
        /// </summary>
        private LockInfo m_oLockInfo;
        private bool m_bAllowUnlock;
        private System.Drawing.Icon m_icon;
        private int m_iPurchaseOrderID;
        private ArrayList m_alInventoryItems;
        /// <summary>
        /// Set only when the lock on this form's own order fails with its dialog visible; read by
        /// the Activated handler to close the form.
        /// </summary>
        private bool _lockFailed;

        public FormEditPurchaseOrder( System.Drawing.Icon icon, clsApplicationObject appObject,
            BaseDataAccess dataAccess) {
            //
            // Required for Windows Form Designer support
            //
            if( icon != null ) {
                // The icon is also stored in m_icon so it can be passed on to the embedded control
                // in Initialize.
                this.Icon = icon;
                m_icon = icon;
            }

            m_oDataAccess = dataAccess;
            // The configuration is taken from the data access object, so dataAccess must not be
            // null.
            m_oSchedulerConfig = dataAccess.SchedulerConfiguration;
            m_clsAppObject = appObject;
            // InitializeComponent must run before the help setup below, which registers this form
            // with the provider.
            InitializeComponent();

            //Set help file properties.

            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword( this, HELP_FILE_TOPIC );
            hpHelpProvider.SetHelpNavigator( this, HelpNavigator.Topic );
            hpHelpProvider.SetShowHelp( this, true );
        }

        public void Initialize(int purchaseOrderID, bool isStock, bool isInternalRequisition,
            string selectedVendor, string selectedLocation, List<PurchasedPartsGroup> PurchasedPartsGroups,
            ArrayList inventoryItems)
        {
            // Zero means a new order: no lock is requested and the vendor and branch checks near
            // the end apply.
            m_iPurchaseOrderID = purchaseOrderID;

            // Null vendor or location becomes an empty string so later string calls on them do not
            // throw.
            if (selectedVendor == null) {
                selectedVendor = string.Empty;
            }

            if (selectedLocation == null) {
                selectedLocation = string.Empty;
            }

            m_sSelectedLocation = selectedLocation;
            m_sSelectedVendor = selectedVendor;
            m_alInventoryItems = inventoryItems;
            // These flags are set on the control before its Initialize call below.
            this.purchaseOrderControlRevised1.IsStock = isStock;
            this.purchaseOrderControlRevised1.InternalRequisition = isInternalRequisition;

            // Must run before any RequestLock call, because RequestLock passes m_bAllowUnlock as
            // the user's right to unlock.
            this.SetUserSecurity();

            if (m_iPurchaseOrderID != 0) {
                // Other orders on the same shipment are checked only when vendor discounts are
                // enabled, since a shipment-wide discount can change those orders when this one is
                // saved.
                if (m_oSchedulerConfig.VendorDiscounts) {
                    var po = m_oDataAccess.LoadPurchaseOrder(m_iPurchaseOrderID, false);
                    // A null order or a VendorShipmentID of 0 means there is no shared shipment,
                    // so only this order is locked.
                    if (po != null && po.VendorShipmentID != 0) {
                        var purchaseOrders = m_oDataAccess.GetPurchaseOrdersForVendorShipmentID(po.VendorShipmentID);

                        // With only one order on the shipment there are no other orders to check.
                        if (purchaseOrders.Count > 1) {
                            var lockedPos = new Dictionary<int, string>();
                            var orderIds = new List<int>();
                            foreach (var purchaseOrder in purchaseOrders) {
                                if (purchaseOrder.PurchaseOrderID != po.PurchaseOrderID) {
                                    // Probes each other order with the lock dialog hidden; a
                                    // non-zero ExistingLockID means another user holds it.
                                    this.RequestLock(purchaseOrder.PurchaseOrderID, true);
                                    if (Convert.ToInt32(m_oLockInfo.ExistingLockID) != 0) {
                                        // Keyed by order number, so two locked orders with the
                                        // same number would make Add throw.
                                        lockedPos.Add(purchaseOrder.PurchaseOrderNumber,
                                            IxraRa.GetUserName(m_oLockInfo.UserID, m_oSchedulerConfig));
                                        orderIds.Add(Convert.ToInt32(m_oLockInfo.ExistingLockID));
                                    } else {
                                        // The order was free, so the probe has just locked it;
                                        // that lock is released at once so only this form's own
                                        // order stays locked.
                                        IxraRa.ReleaseLock(m_oSchedulerConfig.FENMEROConnectionString,
                                            m_oLockInfo.LockID, m_oSchedulerConfig.UseFENMEROSchema);
                                    }
                                }
                            }

                            if (lockedPos.Count > 0) {
                                var message = "The following purchase orders on this vendor shipment are currently locked. " +
                                              Environment.NewLine;
                                foreach (var key in lockedPos.Keys) {
                                    message += Environment.NewLine + "PO # " + key + " - " + lockedPos[key];
                                }
                                message += Environment.NewLine + Environment.NewLine +
                                           "Saving this purchase order may overwrite changes on other purchase orders on the shipment if any discounts are set to be calculated across the entire shipment. Are you sure you want to continue? This will unlock all purchase orders on the shipment." +
                                           Environment.NewLine;

                                // Choosing No cancels the form; the Activated handler then closes
                                // it.
                                if (MessageBox.Show(message, "Locked Purchase Orders on Shipment", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No) {
                                    this.DialogResult = DialogResult.Cancel;
                                } else {
                                    // Locks this form's own order with the dialog shown, then
                                    // removes the other users' locks recorded in orderIds, as the
                                    // message warns.
                                    this.RequestLock(po.PurchaseOrderID, false);
                                    foreach (var lockID in orderIds) {
                                        IxraRa.ReleaseLock(m_oSchedulerConfig.FENMEROConnectionString, lockID.ToString(), m_oSchedulerConfig.UseFENMEROSchema);
                                    }

                                    // Probing a locked order returns a LockID of 0, and
                                    // RequestLock then sets Cancel; this clears it so the form can
                                    // open. If this order's own lock failed, _lockFailed is still
                                    // set and Activated closes the form.
                                    DialogResult = DialogResult.None;
                                }
                            } else {
                                RequestLock(po.PurchaseOrderID, false);
                            }
                        } else {
                            RequestLock(m_iPurchaseOrderID, false);
                        }
                    } else {
                        RequestLock(m_iPurchaseOrderID, false);
                    }
                } else {
                    RequestLock(m_iPurchaseOrderID, false);
                }
            }

            if (this.DialogResult != DialogResult.Cancel) {
                var SelectedVendor = m_sSelectedVendor;
                var SelectedLocation = m_sSelectedLocation;
                // The lock ID goes to the control only for an existing order with lock info; a new
                // order passes 0.
                var lockId = m_oLockInfo != null && m_iPurchaseOrderID != 0 ? Convert.ToInt32(m_oLockInfo.LockID) : 0;
                var isReorder = false;

                if (m_iPurchaseOrderID.Equals(string.Empty) && m_sSelectedLocation.Equals(string.Empty)) {
                    if (m_oLockInfo == null || m_iPurchaseOrderID == 0) {
                        SelectedVendor = string.Empty;
                        SelectedLocation = string.Empty;
                    }
                } else {
                    isReorder = m_bIsReorder;
                }

                this.purchaseOrderControlRevised1.Initialize(
                    PurchasedPartsGroups, m_oDataAccess, m_iPurchaseOrderID,
                    SelectedVendor, SelectedLocation, isReorder, lockId, 
                    m_alInventoryItems, m_icon, m_clsAppObject);

                // The control raises AddPurchasedPart when the user wants to add parts; SearchForm
                // chooses the search dialog.
                this.purchaseOrderControlRevised1.AddPurchasedPart += SearchForm;

                // Only a new order is checked: if the control finds no vendor, or no branch,
                // common to all the parts, the order cannot be created and the form is cancelled.
                if (purchaseOrderID == 0) {
                    if (!this.purchaseOrderControlRevised1.HasVendors()) {
                        MessageBox.Show("There is no common vendor for the parts. The purchase order cannot be created.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        this.DialogResult = DialogResult.Cancel;
                    } else if (!this.purchaseOrderControlRevised1.HasBranches()) {
                        MessageBox.Show("There is no common branch for the parts. The purchase order cannot be created.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        this.DialogResult = DialogResult.Cancel;
                    }
                }
            }

            // Runs even when the form has been cancelled, so the saved size is applied before the
            // form closes.
            LoadPreferences();
        }

        /// <summary>
        /// Loads the user preferences for this form from the scan preference
        /// record.
        /// </summary>
        private void LoadPreferences() {
            //Width and height

            ScanPreferencesList spl = null;
            // Preferences are read for the FormPurchaseOrder type and the application path, the
            // same keys SavePreferences writes.
            spl = m_oDataAccess.LoadPreferencesScanning(ScanPreferencesEnum.FormPurchaseOrder, m_oSchedulerConfig.ApplicationPath);

            // Any parse or lookup error is swallowed and the designer size stays. For example, a
            // width of "900" sets Width to 900, but a width of "abc" throws before the height is
            // read, so neither value is applied.
            try {
                if (spl != null && spl.Count > 0) {
                    ScanPreferences sp = null;

                    sp = spl["PurchaseOrderFormWidth"];
                    if (sp != null && sp.Value != string.Empty) {
                        this.Width = int.Parse(sp.Value);
                    }

                    sp = spl["PurchaseOrderFormHeight"];
                    if (sp != null && sp.Value != string.Empty) {
                        this.Height = int.Parse(sp.Value);
                    }
                }
            } catch {
            }

            spl = null;
        }

        /// <summary>
        /// Saves the user preferences for this form in the scan preferences
        /// record in the database.
        /// </summary>
        private void SavePreferences() {
            // Stores the current size as strings under the names LoadPreferences reads; called
            // from FormClosing, so the size at closing is what the next opening uses.
            ScanPreferencesList spl = new ScanPreferencesList();
            spl.ScanPreferencesEnum = ScanPreferencesEnum.FormPurchaseOrder;

            ScanPreferences sp = new ScanPreferences();
            sp.Name = "PurchaseOrderFormWidth";
            sp.Value = this.Width.ToString();
            spl.Add(sp);

            sp = new ScanPreferences();
            sp.Name = "PurchaseOrderFormHeight";
            sp.Value = this.Height.ToString();
            spl.Add(sp);

            m_oDataAccess.SavePreferencesScanning(spl, m_oSchedulerConfig.ApplicationPath);
        }//SavePreferences

        /// <summary>
        /// Defines the User's Security Settings on this form
        /// </summary>
        private void SetUserSecurity() {
            // Without an application object all three rights stay false.
            if (m_clsAppObject != null) {
                m_bPrint = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPPurchaseOrderPrint");
                m_bElectronicFile = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPPurchaseOrderElectronicFile");
                m_bAllowUnlock = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPPurchaseOrderUnLock");
            }
        }

        /// <summary>
        /// Display the part list search form.
        /// </summary>
        private void SearchForm(string SelectedVendor, string SelectedLocation, bool isStock, int vendorId, List<POVendor> availableVendors) {
            // Stock orders search the part list filtered by vendor, location and the available
            // vendors; other orders search special parts for the single vendor ID.
            if (isStock) {
                ShowSearchForm(SelectedVendor, SelectedLocation, availableVendors);
            } else {
                ShowSearchFormSpecialPartOrder(vendorId);
            }
        }

        /// <summary>
        /// Display the part list search form.
        /// </summary>
        private void ShowSearchForm(string SelectedVendor, string SelectedLocation, List<POVendor> availableVendors) {
            // The wait cursor covers only the building of the search form and is reset before the
            // dialog is shown.
            this.Cursor = Cursors.WaitCursor;
            FormSearch oFormSearch = new FormSearch(m_oDataAccess, CallMenuTypes.PurchaseOrderForm, SelectedVendor, SelectedLocation, availableVendors);
            oFormSearch.ScanPreferenceSearchType = ScanPreferenceSearchFormType.Default;
            this.Cursor = Cursors.Default;
            if( oFormSearch.ShowDialog( this ) == DialogResult.OK ) {
                List<Int32> selectedItemIDs = oFormSearch.SelectedItemMasterIDs;
                List<InventoryItem> selectedItems = new List<InventoryItem>();

                foreach( Int32 id in selectedItemIDs ) {
                    // Each selected ID is loaded as a full inventory item one at a time, so a
                    // large selection makes one call per item.
                    InventoryItem item = m_oDataAccess.GetInventoryItem(id);
                    selectedItems.Add(item);
                }

                // The groups use the location stored by Initialize, not the SelectedLocation
                // argument, and are added as stock lines.
                this.purchaseOrderControlRevised1.AddPurchasedPartGroups(m_oDataAccess.CreatePurchasedPartsGroupsFromInventoryItem(selectedItems, false, m_sSelectedLocation),
                    PurchaseOrderType.Stock);
            }  // if( oFormSearch.ShowDialog( this ) == DialogResult.OK )

            oFormSearch.Dispose();
            oFormSearch = null;
        }

        /// <summary>
        /// Show the search form for special part orders
        /// </summary>
        private void ShowSearchFormSpecialPartOrder(int vendorId) {
            this.Cursor = Cursors.WaitCursor;
            // Holds the groups built from the selected parts; it stays empty and nothing is added
            // if the dialog is not confirmed.
            List<PurchasedPartsGroup> specialPartOrderItems = new List<PurchasedPartsGroup>();

            FormSearchSpecialPartOrder oFormSearchSpecialPartOrder = new FormSearchSpecialPartOrder(m_oDataAccess);
            this.Cursor = Cursors.Default;
            if (oFormSearchSpecialPartOrder.ShowDialog(this) == DialogResult.OK) {
                foreach (int id in oFormSearchSpecialPartOrder.SelectedItemIDs) {
                    // Each selected part sequence is priced for the given vendor, gets its part
                    // instructions and is marked new before being merged into the list.
                    PurchasedPartsGroup parts = m_oDataAccess.GetPurchasedPartsGroupFromPartSequenceID(id, vendorId);
                    parts.PartInstructions = m_oDataAccess.GetPartInstructionsForPart(parts.PartID);
                    parts.IsNew = true;
                    PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(specialPartOrderItems, parts);
                }

                this.purchaseOrderControlRevised1.AddPurchasedPartGroups(specialPartOrderItems,
                    PurchaseOrderType.SpecialPartsOrder);
            } // if( oFormSearchSpecialPartOrder.ShowDialog( this ) == DialogResult.OK )

            oFormSearchSpecialPartOrder.Dispose();
            oFormSearchSpecialPartOrder = null;
        }

        private void RequestLock(int poID, bool HideDialog)
        {
            // Requests the purchase order lock for the current user. HideDialog suppresses the
            // lock dialog, as used by the shipment probe in Initialize.
            m_oLockInfo = IxraRa.RequestLock(m_oSchedulerConfig, m_clsAppObject.User.UserID.ToString(), "CalnoVio", MasterTables.PurchaseOrder, poID.ToString(), m_bAllowUnlock, false, HideDialog);

            // A null result leaves DialogResult and _lockFailed unchanged.
            if (m_oLockInfo != null) {
                // A LockID of 0 means the lock was not obtained, so the form is cancelled. Only a
                // visible request sets _lockFailed, so hidden probes can still be undone by
                // resetting DialogResult.
                if (Convert.ToInt32(m_oLockInfo.LockID) == 0) {
                    this.DialogResult = DialogResult.Cancel;
                    if (!HideDialog) {
                        _lockFailed = true;
                    }
                }
            }
        } // RequestLock

        private void CloseForm()
        {
            // Close is followed by posting message 0x0010 to the form's own window, which is
            // queued and handled after the current event returns.
            this.Close();
            PostMessage(this.Handle, 0x0010, 0, 0);
        }

        #region Public Methods

        public bool HasVendors()
        {
            // Lets the caller check for a common vendor before showing the form.
            return this.purchaseOrderControlRevised1.HasVendors();
        }

        /// <summary>
        /// Can be used if this PO is being created from an estimate - then the Close and Cancel buttons need to 
        /// be reversed.
        /// </summary>
        public void HideCancelButton()
        {
            this.purchaseOrderControlRevised1.HideCancelButton();
        }

        /// <summary>
        /// Called from the Work Order form to print the purchase order when the user clicks the 'Print PO'
        /// button.
        /// </summary>
        public void PrintPurchaseOrder()
        {
            // Prints only when a configuration is present; setting OK makes a modal ShowDialog
            // return OK.
            if (m_oSchedulerConfig != null)
            {
                this.purchaseOrderControlRevised1.PrintPurchaseOrder();
                this.DialogResult = DialogResult.OK;
            }
        }

        public PurchaseOrder PurchaseOrder {
            get {
                // Returns null only if the control is missing; otherwise it returns whatever the
                // control holds, possibly nothing for an unsaved order.
                if (this.purchaseOrderControlRevised1 != null) {
                    return this.purchaseOrderControlRevised1.PurchaseOrder;
                } else {
                    return null;
                }
            }
        }

        #endregion

        #region Events
        private void FormEditPurchaseOrder_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e) {
            // Saves the size before releasing the lock, so it is stored even if the form was
            // cancelled during Initialize.
            SavePreferences();

            // Only a non-zero LockID is released; a new order or a failed lock has nothing to
            // release.
            if (m_oLockInfo != null && Convert.ToInt32(m_oLockInfo.LockID) != 0) {
                IxraRa.ReleaseLock(m_oSchedulerConfig.FENMEROConnectionString, m_oLockInfo.LockID, m_oSchedulerConfig.UseFENMEROSchema);
            }

            base.OnClosing(e);
        }

        private void FormEditPurchaseOrder_Activated(object sender, System.EventArgs e)
        {
            // Initialize runs before the form is visible and records failures in DialogResult or
            // _lockFailed; this closes the form on the first activation when either shows failure.
            if (this.DialogResult == DialogResult.Cancel || _lockFailed)
            {
                this.DialogResult = DialogResult.Cancel;
                this.CloseForm();
            }
        }
        #endregion

        #region Windows Declarations
        /// <summary>
        /// Win32 PostMessage from user32, used by CloseForm to queue a message to the form's own
        /// window.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "PostMessageA")]
        static extern int PostMessage(IntPtr hwnd, int wMsg, int wParam, int lParam);
        #endregion
    }
}
