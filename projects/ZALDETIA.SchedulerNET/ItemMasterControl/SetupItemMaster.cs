/*
 * Hosts an ItemMasterControl tab strip and fills it with tabs: an inventory reorder summary, a
 * dashboard, a weekly usage view, and one AddEditItemMaster editor per opened, new or copied item.
 * The inner tab control is only created by the Initialize overloads. DataAccess must be assigned
 * before those calls and before any editing, because every read and write goes through m_oDA. Each
 * editor tab is wired to handlers here that save through data access, close and dispose the tab,
 * and pass journal, chart and purchase-order requests up to the host through public events.
 * Toolbar events from the tab strip (save, close, delete, copy) act on the selected tab's control,
 * chosen by the name of its runtime type.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;
using TormeVex.Purchasing;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BaseControls;
using TormeVex;

using ZALDETIA.Errorhandler;
using ZALDETIA.GeneralUI;

namespace ZALDETIA.ItemMasterControl
{
    public class SetupItemMaster : System.Windows.Forms.UserControl
    {

        /// <summary>
        /// Passed to itemMasterControl1.Initialize(bool) by SetItemMasterControlData; the
        /// constructor sets it to true.
        /// </summary>
        private bool m_bShowTree;
        /// <summary>
        /// Replaced by each Initialize overload; the SetupItemMasterControlType overload sets it to
        /// null, and opening items from the summary resets it to an empty list.
        /// </summary>
        private List<InventoryItemGroup> m_alItemMasterGroups;
        /// <summary>
        /// Set only through DataAccess; a null value here makes ActivePurchaseOrderID, item
        /// editing, saving, deleting and copying throw NullReferenceException.
        /// </summary>
        private ZALDETIA.SchedulerNET.BaseDataAccess m_oDA;

        /// <summary>
        /// Shown only while both this flag and itemMasterControl1.isMessageShowed are false, and
        /// both are set together after the "no more item" message. Nothing in this class resets
        /// them, so that message appears at most once.
        /// </summary>
        public bool isMessageShowed = false;

        public event ShowJournalHandler ShowJournalBasedOnLocation;
        public event ShowChartHandler ShowChartBasedOnLocation;
        /// <summary>
        /// Raised through OnDisplayPurchaseOrder when the reorder summary asks for a purchase
        /// order; the returned form goes back to the summary.
        /// </summary>
        public event DisplayPurchaseOrderHandler DisplayPurchaseOrder;

        /// <summary>
        /// Read from data access on every get, not cached.
        /// </summary>
        public string ActivePurchaseOrderID => m_oDA.GetActivePurchaseOrderID();

        /// <summary>
        /// Handed to every child control created here; the dashboard also takes its virtual path
        /// from it.
        /// </summary>
        public SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// Null until InitializeItemMasterControl runs, so one of the Initialize overloads must be
        /// called before EditItemMaster, NewItemMaster or any toolbar event.
        /// </summary>
        private ItemMasterControl itemMasterControl1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        private clsApplicationObject m_clsAppObject;

        /// <summary>
        /// Created on the first Initialize(List) call that finds no tab with ID 0, then reused for
        /// later calls.
        /// </summary>
        private ItemMasterReorderSummary m_oIMS;

        /// <summary>
        /// Only stores dependencies; the inner tab control and its event wiring are created later,
        /// in InitializeItemMasterControl.
        /// </summary>
        public SetupItemMaster(clsApplicationObject clsAppObject, SchedulerConfiguration SchConfig)
        {
            m_oSchedulerConfig = SchConfig;
            InitializeComponent();
            m_clsAppObject = clsAppObject;
            m_bShowTree = true;
            m_alItemMasterGroups = new List<InventoryItemGroup>();
            
        }

        public SchedulerNET.BaseDataAccess DataAccess
        {
            get { return m_oDA; }
            set { m_oDA = value; }
        }

        /// <summary>
        /// Background tasks are cancelled and every handler is detached before the inner control is
        /// disposed, so neither the summary nor the tab strip calls back into this control once it
        /// is torn down.
        /// </summary>
        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if( m_oIMS != null ) {
                    m_oIMS.CancelBackgroundTasks();
                    m_oIMS.OnOpenItemMaster -= new ItemMasterReorderSummary.OpenItemMaster(oIMS_OnOpenItemMaster);
                }
                if (itemMasterControl1 != null)
                {
                    itemMasterControl1.TabPageSave -= new EventHandler(OnTabStripPanelItemSave);
                    itemMasterControl1.TabPageClose -= new EventHandler(OnTabStripPanelItemClose);
                    itemMasterControl1.TabStripPanelDeleteItem -= new EventHandler(OnTabStripPanelItemDelete);
                    itemMasterControl1.TabStripPanelCopyItem -= new EventHandler(OnTabStripPanelItemCopy);

                    itemMasterControl1.Dispose();
                }
  
                if (components != null) {
                    components.Dispose();
                }
            }

            base.Dispose( disposing );
        }

        /// <summary>
        /// Returns early once the control exists. Running the subscriptions a second time would
        /// fire each toolbar handler twice per click.
        /// </summary>
        private void InitializeItemMasterControl()
        {
            if (this.itemMasterControl1 != null)
                return;
            this.itemMasterControl1 = new ZALDETIA.ItemMasterControl.ItemMasterControl(this.m_clsAppObject);
            // Layout is held while the control is configured and added; ResumeLayout(false)
            // releases it without forcing an immediate layout pass.
            this.SuspendLayout();
            // 
            // itemMasterControl1
            // 
            this.itemMasterControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.itemMasterControl1.Name = "itemMasterControl1";
            this.itemMasterControl1.Size = new System.Drawing.Size(472, 344);
            this.itemMasterControl1.TabIndex = 0;
            this.itemMasterControl1.TabPageSave += new EventHandler(OnTabStripPanelItemSave);
            this.itemMasterControl1.TabPageClose += new EventHandler(OnTabStripPanelItemClose);
            this.itemMasterControl1.TabStripPanelDeleteItem += new EventHandler(OnTabStripPanelItemDelete);
            this.itemMasterControl1.TabStripPanelCopyItem += new EventHandler(OnTabStripPanelItemCopy);

            // 
            // SetupItemMaster
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.itemMasterControl1});
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Creates the inner control if needed, stores the tree flag and groups, then
        /// re-initializes the tab strip with the flag.
        /// </summary>
        public void Initialize(bool showTree, List<InventoryItemGroup> itemMasterGroupsInfo)
        {
            InitializeItemMasterControl();
            m_bShowTree = showTree;
            m_alItemMasterGroups = itemMasterGroupsInfo;

            SetItemMasterControlData();
        }

        /// <summary>
        /// Only m_bShowTree reaches the inner control; the groups are wrapped in a local TagObject
        /// that is not passed on.
        /// </summary>
        private void SetItemMasterControlData()
        {
            TagObject oTag = new TagObject(0, (object)m_alItemMasterGroups);
            this.itemMasterControl1.Initialize(m_bShowTree);
        }


        /// <summary>
        /// Adds the "Inventory Management" summary tab, tagged with ID 0, only when no panel with
        /// ID 0 exists, so repeated calls do not duplicate it. The summary is re-initialized each
        /// time it is added.
        /// </summary>
        public void Initialize(List<InventoryItemGroup> itemMasterGroups)
        {
            InitializeItemMasterControl();
            m_alItemMasterGroups = itemMasterGroups;


            this.itemMasterControl1.Initialize();
            int iPanelIndex = 0;
            if (this.itemMasterControl1.IsPanelItemExist(0, ref iPanelIndex) == false)
            {
                if (m_oIMS == null)
                {
                    m_oIMS = new ItemMasterReorderSummary(m_clsAppObject, m_oSchedulerConfig, m_oDA);
                    // These subscriptions happen only when the summary is created, so reusing it
                    // never attaches the handlers twice.
                    m_oIMS.OnOpenItemMaster += new ItemMasterReorderSummary.OpenItemMaster(this.oIMS_OnOpenItemMaster);
                    m_oIMS.DisplayPurchaseOrderEvent += new DisplayPurchaseOrderHandler(this.OnDisplayPurchaseOrder);
                }

                m_oIMS.Initialize();
                TagObject oTag = new TagObject(0, null);

                this.itemMasterControl1.AddTabPage("Inventory Management", -1, oTag, m_oIMS);
            }
        }


        /// <summary>
        /// Resets the groups and tab strip, then loads each requested item again from data access
        /// by its ItemID instead of using the passed objects. IDs that return null are skipped.
        /// Each loaded item goes through EditItemMaster, which either opens a tab or selects the
        /// existing one.
        /// </summary>
        void oIMS_OnOpenItemMaster(System.Collections.Generic.List<InventoryItem> oInventoryItemList)
        {
            this.Cursor = Cursors.WaitCursor;
            m_alItemMasterGroups = new List<InventoryItemGroup>();
            SetItemMasterControlData();

            for (int i = 0; i < oInventoryItemList.Count; i++)
            {
                InventoryItem item = m_oDA.GetInventoryItem(oInventoryItemList[i].ItemID);
                if (item != null)
                {
                    EditItemMaster(item);
                }
            }
            this.Cursor = Cursors.Default;
        }
        
        /// <summary>
        /// Uses the same ID-0 check as the summary overload. If IsPanelItemExist reports a panel
        /// for ID 0, nothing is added. Enum values other than the two handled cases add no tab.
        /// </summary>
        public void Initialize(SetupItemMasterControlType iType)
        {
            InitializeItemMasterControl();
            m_alItemMasterGroups = null;

            this.itemMasterControl1.Initialize();
            int iPanelIndex = 0;
            if (this.itemMasterControl1.IsPanelItemExist(0, ref iPanelIndex) == false)
            {
                TagObject oTag = new TagObject(0, null);
                switch (iType)
                {
                    case SetupItemMasterControlType.ReorderDashboard:
                        {
                            Dashboard oDashboard = null;
                            oDashboard = new Dashboard();
                            oDashboard.Initialize(m_clsAppObject, m_oSchedulerConfig.DashboardVirtualPath, "Inventory", "HidePages=1");
                            this.itemMasterControl1.AddTabPage("Inventory Dashboard", -1, oTag, oDashboard);
                        }
                        break;
                    // The weekly usage view gets the same data access object as this control, so
                    // it must be set before this call.
                    case SetupItemMasterControlType.WeeklyUsage:
                        CtrlWeeklyUsage oCtrlWeeklyUsage = null;
                        oCtrlWeeklyUsage = new CtrlWeeklyUsage(m_oSchedulerConfig);
                        oCtrlWeeklyUsage.DataAccess = this.m_oDA;
                        this.itemMasterControl1.AddTabPage("Weekly Usage", -1, oTag, oCtrlWeeklyUsage);
                        break;
                    default:
                        break;
                }
            }

        }

        /// <summary>
        /// Returns null when the host has not subscribed, so the summary gets no form in that case.
        /// </summary>
        private FormEditPurchaseOrder OnDisplayPurchaseOrder(CommonLibrary.Purchasing.DisplayPurchaseOrderEventInfo purchaseOrderInfo)
        {
            if (DisplayPurchaseOrder != null)
                return DisplayPurchaseOrder(purchaseOrderInfo);
            else
                return null;
        }

        /// <summary>
        /// Opens an editor tab for an existing item, or selects its tab if one tagged with
        /// item.ItemID is already open. The groups are fetched before that check, so they are read
        /// even when an existing tab is only selected.
        /// </summary>
        public void EditItemMaster(InventoryItem item)
        {
            List<InventoryItemGroup> alGroups = m_oDA.GetAllInventoryItemGroupsComboBox();

            bool bIsTabOpen = false;
            int iPanelIndex = 0;
            // iPanelIndex is filled by the lookup and used in the else branch to select the tab
            // that is already open.
            if (this.itemMasterControl1.IsPanelItemExist(item.ItemID, ref iPanelIndex) == false)
            {
                if (itemMasterControl1.isAddTabEnabled)
                {
                    AddEditItemMaster oAddEditItemMaster = new AddEditItemMaster(m_clsAppObject, m_oSchedulerConfig);

                    // The first argument is true for existing items here and false for new and
                    // copied items.
                    oAddEditItemMaster.Initialize(true, item, alGroups, m_oDA);
                    oAddEditItemMaster.SaveControl += new SaveItemMasterHandler(OnSaveAddEditItemMaster);
                    oAddEditItemMaster.CloseControl += new EventHandler(OnCloseAddEditItemMaster);
                    oAddEditItemMaster.DirtyInput += new EventHandler(OnDirtyAddEditItemMaster);
                    oAddEditItemMaster.ShowJournal += new ShowJournalHandler(OnShowJournal);
                    oAddEditItemMaster.ShowChart += new ShowChartHandler(OnShowChart);
                    oAddEditItemMaster.SelectedDefaultLocation += new SelectedDefaultLocationHandler(OnGetDefaultLocation);
                    
                    // Tagging the tab with the item ID is what lets the lookup above find it next
                    // time, so the same item gets focus instead of a second tab.
                    TagObject oTag = new TagObject(item.ItemID, (object)null);

                    bIsTabOpen = this.itemMasterControl1.AddTabPage(item.Code, -1, oTag, oAddEditItemMaster);
                }

                // bIsTabOpen stays false both when adding is disabled and when AddTabPage refuses,
                // so either case leads to the message.
                if ((bIsTabOpen == false) && (itemMasterControl1.isMessageShowed == false) && (this.isMessageShowed == false))
                {
                    ZALDETIABox.Show("No more item can be opened. Please close unused item's tab before opening other items", "Search", MessageBoxButtons.OK);
                    itemMasterControl1.isMessageShowed = this.isMessageShowed = true;
                }
            }
            else
            {
                itemMasterControl1.SelectedTabPageIndex = iPanelIndex;
            }
        }

        /// <summary>
        /// Groups are read only when a tab can be added; otherwise null is passed, and the overload
        /// then creates no editor.
        /// </summary>
        public void NewItemMaster(InventoryItem item)
        {
            List<InventoryItemGroup> alGroups = null;
            if (itemMasterControl1.isAddTabEnabled)
            {
                alGroups = m_oDA.GetAllInventoryItemGroupsComboBox();
            }

            NewItemMaster(item, alGroups);
        }

        /// <summary>
        /// Opens a blank editor captioned "[new item]". Exceptions are shown in an ErrorHandler
        /// dialog instead of reaching the caller.
        /// </summary>
        public void NewItemMaster(InventoryItem item, List<InventoryItemGroup> alGroups)
        {
            // Starts true, so when adding is disabled the "cannot be added" message is not shown,
            // unlike EditItemMaster.
            bool bIsTabOpen = true;
            try
            {
                if (itemMasterControl1.isAddTabEnabled)
                {
                    AddEditItemMaster oAddEditItemMaster = new AddEditItemMaster(m_clsAppObject, m_oSchedulerConfig);
                    oAddEditItemMaster.Initialize(false, item, alGroups, m_oDA);
                    oAddEditItemMaster.SaveControl += new SaveItemMasterHandler(OnSaveAddEditItemMaster);
                    oAddEditItemMaster.CloseControl += new EventHandler(OnCloseAddEditItemMaster);
                    oAddEditItemMaster.DirtyInput += new EventHandler(OnDirtyAddEditItemMaster);
                    oAddEditItemMaster.ShowJournal += new ShowJournalHandler(OnShowJournal);
                    oAddEditItemMaster.SelectedDefaultLocation += new SelectedDefaultLocationHandler(OnGetDefaultLocation);

                    TagObject oTag = new TagObject(item.ItemID, (object)null);

                    // This caption is replaced by the item code on the first successful save in
                    // SaveSelectedControl.
                    bIsTabOpen = this.itemMasterControl1.AddTabPage("[new item]", -1, oTag, oAddEditItemMaster);
                }

                if (bIsTabOpen == false)
                {
                    ZALDETIABox.Show("New item cannot be added now. Please close unused item's tab before opening other items", "Search", MessageBoxButtons.OK);
                }
            }
            catch (Exception newItemEx)
            {
                ErrorHandler oError = new ErrorHandler(newItemEx);
                oError.ShowDialog();
                oError.Dispose();
            }
        }

        /// <summary>
        /// Decides whether an editor tab may close. If it is dirty and the user cannot save, a
        /// warning is shown and the tab closes. If it is dirty and saving is allowed, Yes saves and
        /// closes only when Save succeeds, No closes without saving, and Cancel keeps the tab. If
        /// it is clean, the tab closes only for a new item or one that has a location. The editor
        /// is disposed only when the tab actually closed.
        /// </summary>
        private void CloseSelectedControl(AddEditItemMaster oAEIM)
        {
            bool isClose = false;

            if (oAEIM.IsDirty)
            {
                if (!oAEIM.UserCanSave)
                {
                    ZALDETIABox.Show("Changes will not be saved.", "Warning", MessageBoxButtons.OK);
                    // CloseTabPage is called without naming oAEIM, so it acts on whichever tab the
                    // strip considers current.
                    itemMasterControl1.CloseTabPage();
                    isClose = true;
                }
                else
                {
                    DialogResult result = ZALDETIABox.Show("Do you want to save the changes you have made?", "Confirm Close", MessageBoxButtons.YesNoCancel);
                    if (result == DialogResult.Yes)
                    {
                        // When Save returns false the tab stays open and isClose stays false, so
                        // the editor is not disposed.
                        if (oAEIM.Save(true))
                        {
                            itemMasterControl1.CloseTabPage();
                            isClose = true;
                        }

                    } else if (result == DialogResult.No) {

                        itemMasterControl1.CloseTabPage();
                        isClose = true;

                    } else if (result == DialogResult.Cancel) {
                        // Do nothing
                    }
                }

            }
            else
            {
                // A clean existing item without a location keeps its tab open and shows the
                // location message instead.
                if (oAEIM.IsNewItem || oAEIM.isHaveLocation)
                {
                    itemMasterControl1.CloseTabPage();
                    isClose = true;
                }
                else
                {
                    ZALDETIABox.Show("Please select a valid location!", "Item Master", MessageBoxButtons.OK);
                }
            }

            if (isClose)
            {
                DisposeAddEditItemMaster(oAEIM);
            }
        }

        /// <summary>
        /// Detaches this control's handlers before disposing, so the disposed editor holds no
        /// delegates back to this control for these events.
        /// </summary>
        private void DisposeAddEditItemMaster(AddEditItemMaster control)
        {
            control.SaveControl -= new SaveItemMasterHandler(OnSaveAddEditItemMaster);
            control.CloseControl -= new EventHandler(OnCloseAddEditItemMaster);
            control.DirtyInput -= new EventHandler(OnDirtyAddEditItemMaster);
            control.ShowJournal -= new ShowJournalHandler(OnShowJournal);
            control.ShowChart -= new ShowChartHandler(OnShowChart);
            control.Dispose();
        }

        /// <summary>
        /// Persists the edit, clears the dirty flag, and then updates the tab. After the first save
        /// of a new item, the tab is renamed, the editor is re-initialized in edit mode with its
        /// ModifiedItem and fresh groups, and the tab is re-tagged with the item's ID so
        /// EditItemMaster can find it later. Both the rename and the re-tag target the selected
        /// tab, so the saved editor must be the selected one.
        /// </summary>
        private void SaveSelectedControl(AddEditItemMaster oAEIM, InventoryItem original, InventoryItem modified)
        {
            // The database write happens before any UI state changes, so an exception here leaves
            // the editor dirty and its caption unchanged.
            m_oDA.SaveInventoryItem(original, modified);


            if (oAEIM.IsDirty)
            {
                oAEIM.IsDirty = false;
            }

            if (oAEIM.IsNewItem)
            {
                oAEIM.IsNewItem = false;

                this.itemMasterControl1.SelectedTabPageText = modified.Code;
                InventoryItemLimitedInfo oIteminfo = new InventoryItemLimitedInfo();

                oIteminfo.ItemID = modified.ItemID;
                oIteminfo.Code = modified.Code;
                oIteminfo.Category = modified.Category;
                oIteminfo.Description = modified.Description;
                oIteminfo.ItemType = modified.ItemType;

                // Re-initializing with true switches the editor from new-item mode to edit mode
                // for later saves.
                oAEIM.Initialize(true, oAEIM.ModifiedItem, m_oDA.GetAllInventoryItemGroupsComboBox(), m_oDA);

                int iIndex = this.itemMasterControl1.SelectedTabPageIndex;
                // Only oIteminfo.ItemID, read after SaveInventoryItem has run, is used for the new
                // tag.
                this.itemMasterControl1.ChangePanelItemTag(new TagObject(oIteminfo.ItemID, (object)null), iIndex);
                

            }
            else
            {
                // Existing items also refresh their restrictive quantity units; the tab is renamed
                // only when the code changed, for example from "A-100" to "A-101".
                m_oDA.UpdateRestrictiveQuantityUnitsForItemMaster(original.ItemID);

                if (original.Code != modified.Code)
                {
                    this.itemMasterControl1.SelectedTabPageText = modified.Code;
                }
            }

        }

        /// <summary>
        /// Builds a copy of an item under a new code and opens it in a new editor tab. Quantities
        /// are dropped. Units are reset, then filled again from the source item's unit rows. The
        /// copy is detached from the source ID, and its locations are copied without quantities
        /// only when requested. The new editor is marked dirty and saved right away.
        /// </summary>
        private void CopySelectedControl(bool isCopyLocation, InventoryItem original, string newCode)
        {
            InventoryItem modified = (InventoryItem)original.CloneWithOutQuantities();

            #region Make sure the rUOM, sUOM and pUOM is available in the current system

            // to make sure, the rUOM, sUOM and pUOM is still available in the current system

            DataTable dtUnits = m_oDA.GetUnitsOfMeasureForItemMaster(original.ItemID, false, null);
            // Defaults apply when no unit row matches. For example, with no row flagged
            // DefaultPurchaseUoM = 1, UnitOfPurchase stays empty and PUOMConversionFactor stays 1.
            modified.UnitOfPurchase = string.Empty;
            modified.UnitOfStock = string.Empty;
            modified.UnitOfResell = string.Empty;
            modified.RUOMConversionFactor = 1;
            modified.PUOMConversionFactor = 1;
            if (dtUnits != null)
            {

                // DataTable.Select filters with an expression; only the first matching row is used
                // if several are flagged.
                DataRow[] row = dtUnits.Select("IsStockUoM = 1");
                if (row.Length > 0)
                {
                    if (row[0]["UnitName"] != DBNull.Value)
                    {
                        modified.UnitOfStock = row[0]["UnitName"].ToString();


                    }
                }

                row = dtUnits.Select("DefaultPurchaseUoM = 1");                
                if (row.Length > 0)
                {
                    if (row[0]["UnitName"] != DBNull.Value)                    
                    {
                        modified.UnitOfPurchase = row[0]["UnitName"].ToString();
                        
                    }
                    // The conversion factor is read whenever a row matches, even when its UnitName
                    // was DBNull and the unit stayed empty.
                    modified.PUOMConversionFactor = Convert.ToDouble(row[0]["ConversionFactor"]);
                }

                row = dtUnits.Select("IsResellUoM = 1");
                if (row.Length > 0)
                {
                    if (row[0]["UnitName"] != DBNull.Value)
                    {
                        modified.UnitOfResell = row[0]["UnitName"].ToString();

                    }
                    modified.RUOMConversionFactor = Convert.ToDouble(row[0]["ConversionFactor"]);


                }
            }
            #endregion Make sure the rUOM, sUOM and pUOM is available in the current system

            
            // The source ID is kept in SourceItemMasterID, while ItemID is cleared to 0 and the
            // new code is set.
            modified.SourceItemMasterID = original.ItemID;
            modified.ItemID = 0;
            modified.Code = newCode;
            
            // Starts with no locations; this list is replaced below only when isCopyLocation is
            // true.
            modified.ItemLocations = new ItemLocationList();
            InventoryItemLimitedInfo oIteminfo = new InventoryItemLimitedInfo();

            oIteminfo.ItemID = modified.ItemID;
            oIteminfo.Code = modified.Code;
            oIteminfo.Category = modified.Category;
            oIteminfo.Description = modified.Description;
            oIteminfo.ItemType = modified.ItemType;
            // The cast uses as, so a clone that is not an ItemLocationList would leave
            // ItemLocations null.
            if (isCopyLocation)
                modified.ItemLocations = original.ItemLocations.CloneMeWithoutQuantities() as ItemLocationList;

            List<InventoryItemGroup> alGroups = m_oDA.GetAllInventoryItemGroupsComboBox();

            AddEditItemMaster oAddEditItemMaster = new AddEditItemMaster(m_clsAppObject, m_oSchedulerConfig);

            oAddEditItemMaster.Initialize(false, modified, alGroups, m_oDA, isCopyLocation);

            oAddEditItemMaster.SaveControl += new SaveItemMasterHandler(OnSaveAddEditItemMaster);

            oAddEditItemMaster.CloseControl += new EventHandler(OnCloseAddEditItemMaster);
            oAddEditItemMaster.DirtyInput += new EventHandler(OnDirtyAddEditItemMaster);
            oAddEditItemMaster.ShowJournal += new ShowJournalHandler(OnShowJournal);
            // Marked dirty so CloseSelectedControl treats the copy as unsaved until
            // SaveSelectedControl clears the flag.
            oAddEditItemMaster.IsDirty = true;
            oAddEditItemMaster.SelectedDefaultLocation += new SelectedDefaultLocationHandler(OnGetDefaultLocation);

            // Unlike the other tabs, this tag gets the code, ID 0 and the info object through the
            // three-argument TagObject constructor.
            TagObject oTag = new TagObject(oIteminfo.Code, oIteminfo.ItemID, oIteminfo);

            this.itemMasterControl1.AddTabPage(oIteminfo.Code, -1, oTag, oAddEditItemMaster);
            // The save runs only after the tab has been added, so the copy is already visible when
            // saving starts.
            oAddEditItemMaster.Save(true);
        }

        private void InitializeComponent()
        {
            // 
            // SetupItemMaster
            // 
            this.Name = "SetupItemMaster";
            this.Size = new System.Drawing.Size(472, 344);

        }
        #region tabpage events

        /// <summary>
        /// The sender is cast directly, so a sender that is not an AddEditItemMaster throws
        /// InvalidCastException.
        /// </summary>
        private void OnCloseAddEditItemMaster(object sender, EventArgs e)
        {
                AddEditItemMaster addEditItemMaster = (AddEditItemMaster)sender;
                CloseSelectedControl(addEditItemMaster);
           
        }

        private void OnSaveAddEditItemMaster(AddEditItemMaster sender, InventoryItem original, InventoryItem modified)
        {
            SaveSelectedControl(sender, original, modified);
           

        }

        private void OnDirtyAddEditItemMaster(object sender, EventArgs e)
        {
        }

        private void OnShowJournal(object sender, ItemLocation itemLoc)
        {
            if (ShowJournalBasedOnLocation != null)
                ShowJournalBasedOnLocation(sender, itemLoc);
        }

        private void OnShowChart(object sender, ItemLocation itemLoc)
        {
            if (ShowChartBasedOnLocation != null)
                ShowChartBasedOnLocation(sender, itemLoc);
        }


        /// <summary>
        /// Dispatches on the runtime type name as a string, so renaming the editor class would send
        /// it silently to the default case. Only an editor tab can be saved; summary tabs do
        /// nothing.
        /// </summary>
        private void OnTabStripPanelItemSave(object sender, EventArgs e)
        {
            Control oSelectedControl = this.itemMasterControl1.SelectedTabPageControl();
            if (oSelectedControl == null)
                return;

            switch (oSelectedControl.GetType().Name)
            {
                case "AddEditItemMaster":
                    AddEditItemMaster oAEIM = (AddEditItemMaster)this.itemMasterControl1.SelectedTabPageControl();
                    
                            // Persists only when the editor's own Save returns true, using its
                            // OriginalItem and ModifiedItem.
                            if (oAEIM.Save())
                            {
                                SaveSelectedControl(oAEIM, oAEIM.OriginalItem, oAEIM.ModifiedItem);
                            }
                    break;
                case "ItemMasterSummary":
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Deletes the item shown in the selected editor after confirmation. If it has associated
        /// "BasedOn" item masters, the prompt warns that links will be deleted. Only Yes deletes;
        /// No and Cancel leave everything as it was.
        /// </summary>
        private void OnTabStripPanelItemDelete(object sender, EventArgs e)
        {
            Control oSelectedControl = this.itemMasterControl1.SelectedTabPageControl();
            if (oSelectedControl == null)
                return;

            switch (oSelectedControl.GetType().Name)
            {
                case "AddEditItemMaster":
                    AddEditItemMaster oAEIM = (AddEditItemMaster)this.itemMasterControl1.SelectedTabPageControl();
                    {
                        //Check if any associated item has been created for the part. If yes, show a warning message 
                        string strMessage = string.Empty;
                        DataTable dtAssocItemMastersForItem;

                        dtAssocItemMastersForItem = m_oDA.GetAssociatedItemMastersForItemMaster(oAEIM.OriginalItem.ItemID, AssociatedItemMasterType.BasedOn, false, null);

                        // The second query with the flag set to true runs only when the first
                        // returns no rows; either one returning rows triggers the warning.
                        if (dtAssocItemMastersForItem.Rows.Count == 0)
                            dtAssocItemMastersForItem = m_oDA.GetAssociatedItemMastersForItemMaster(oAEIM.OriginalItem.ItemID, AssociatedItemMasterType.BasedOn, true, null);

                        if (dtAssocItemMastersForItem.Rows.Count > 0)
                            strMessage = "Links for this part will be deleted. ";

                        if (ZALDETIABox.Show(strMessage + "Are sure you want to delete " + oAEIM.OriginalItem.Code + " ?", "Confirm Delete", MessageBoxButtons.YesNoCancel) == DialogResult.Yes)
                        {
                            m_oDA.DeleteInventoryItem(oAEIM.OriginalItem.ItemID);
                            // The ID is read before the editor is disposed and then used to close
                            // its tab by ID rather than by selection.
                            int iTagID = oAEIM.OriginalItem.ItemID;

                            DisposeAddEditItemMaster(oAEIM);
                            this.itemMasterControl1.CloseTabPageFromID(iTagID);
                        }
                    }
                    break;
                case "ItemMasterSummary":
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Opens the copy dialog prefilled with the selected item's code and copies only if the
        /// dialog ends with isOK set and a non-empty new part number. The dialog is disposed either
        /// way.
        /// </summary>
        private void OnTabStripPanelItemCopy(object sender, EventArgs e)
        {
            Control oSelectedControl = this.itemMasterControl1.SelectedTabPageControl();
            if (oSelectedControl == null)
                return;

            switch (oSelectedControl.GetType().Name)
            {
                case "AddEditItemMaster":
                    AddEditItemMaster oAEIM = (AddEditItemMaster)this.itemMasterControl1.SelectedTabPageControl();
                    FormCopyItemMaster oFormCopyItemMaster = new FormCopyItemMaster(m_oDA, oAEIM.OriginalItem.Code);
                    // An unsaved item, whose code is empty, gets an error message instead of the
                    // dialog.
                    if (oAEIM.OriginalItem.Code != string.Empty)
                        oFormCopyItemMaster.ShowDialog(oAEIM);
                    else
                        ZALDETIABox.Show("Item must be saved first", "Error", MessageBoxButtons.OK);

                    if (oFormCopyItemMaster.newPartNumber != string.Empty && oFormCopyItemMaster.isOK)
                    CopySelectedControl(oFormCopyItemMaster.CopyLocation, oAEIM.OriginalItem, oFormCopyItemMaster.newPartNumber);
                    oFormCopyItemMaster.Dispose();
                    break;
                case "ItemMasterSummary":
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Editor tabs go through CloseSelectedControl for the dirty and location checks;
        /// "ItemMasterSummary" tabs close directly; other tab types are ignored.
        /// </summary>
        private void OnTabStripPanelItemClose(object sender, EventArgs e)
        {
            Control oSelectedControl = this.itemMasterControl1.SelectedTabPageControl();
            if (oSelectedControl == null)
                return;

            switch (oSelectedControl.GetType().Name)
            {
                case "AddEditItemMaster":
                    AddEditItemMaster oAEIM = (AddEditItemMaster)oSelectedControl;
                    CloseSelectedControl(oAEIM);
                    break;
                case "ItemMasterSummary":
                    this.itemMasterControl1.CloseTabPage();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Names the current default only when more than one location is flagged and a name is
        /// given. For example, (2, "Main") includes "Main", while (2, "") or (1, "Main") shows the
        /// generic message.
        /// </summary>
        private void OnGetDefaultLocation(int sumOfLocationWithDefaultLocation,string currenlyDefaultLocationName)
        {
            if (sumOfLocationWithDefaultLocation>1 && !currenlyDefaultLocationName.Equals(String.Empty) )
                TormeVex.ZALDETIABox.Show("Please set only one location as the default. Current default location : " + currenlyDefaultLocationName, "Error");
            else
                TormeVex.ZALDETIABox.Show("Please set only one location as the default", "Error");

        }
        #endregion


     

    }
}
