/*
 * Shows the inventory journal for one item as a paged, sortable virtual list with two column
 * layouts, one for quantity rows and one for item master changes. The constructor loads the filter
 * preferences, or fixes the filter to ItemMaster, then builds the columns and loads the first
 * page. GetJournalEntries fetches a page from the data access layer, and Initialize turns each
 * ITransaction into a TCData row and sorts it. The QueryItem handler then renders rows on demand
 * by index. The preferences, the current column set, the column list and the row list are shared
 * by all of these, and the column list must stay index-aligned with the grid's columns. Printing
 * writes the shown or selected rows to a temporary XML file for the report chooser.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.TransactionControl
{
    /// <summary>
    /// The host supplies the data access object, configuration, application object, item and
    /// location. Filter, paging, refresh, print and find requests all end in GetJournalEntries or
    /// work on the rows it loaded. The ItemMaster and All Locations buttons instead raise events
    /// for the host to act on.
    /// </summary>
    public class TransactionControl : UserControl
    {
        #region Declarations

        /// <summary>
        /// Number of rows requested from the data access layer for each page. It is passed
        /// unchanged to GetAllJournalEntries.
        /// </summary>
        internal const int PAGE_SIZE = 100;
        /// <summary>
        /// These markers split an item master reason such as "Name: Field changed from A to B".
        /// Initialize uses their lengths (14, 4 and 2) as substring offsets.
        /// </summary>
        internal const string ITEM_MASTER_REASON_CHANGED_FROM = " changed from ";
        internal const string ITEM_MASTER_REASON_CHANGED_TO = " to ";
        internal const string COLON = ": ";
        /// <summary>
        /// Index into m_oCurrentColumnList of the last clicked column. It starts at 0, the date
        /// column. Initialize sets the order to Descending, so a first click on the date column
        /// after a load flips it to Ascending.
        /// </summary>
        private int m_iColumn;
        private SortOrder m_eSortOrder;
        /// <summary>
        /// Initialize creates this comparer on each load, sorting by ChangedDate descending. Column
        /// clicks retarget the same instance.
        /// </summary>
        private TCViewComparer _comparer;
        /// <summary>
        /// Item whose journal is shown. Every reload, the lot check and both toggle events use it.
        /// </summary>
        private int m_iItemID;
        /// <summary>
        /// Location passed to every reload. A value of 0 is shown as "All" in the status bar.
        /// </summary>
        private int m_iBranchID;

        /// <summary>
        /// Passed by reference to GetAllJournalEntries, which may update it. It is reset to 0 only
        /// on refresh or a confirmed filter change.
        /// </summary>
        private int m_iPageNumLoaded;
        /// <summary>
        /// One-based page number shown in lblPageNum. Paging actions move it by one, and FirstPage,
        /// refresh and filter changes set it back to 1.
        /// </summary>
        private int m_iCurPage;
        /// <summary>
        /// Rows of the current page in display order. The virtual list reads them by index, and
        /// sorting reorders this list in place.
        /// </summary>
        private List<TCData> m_oInventoryTransactions = new List<TCData>();
        /// <summary>
        /// DataSet handed to the data access layer on each page request. A new, empty one replaces
        /// it on refresh or filter change.
        /// </summary>
        private DataSet m_oDataSet;

        private SchedulerConfiguration m_oConfig;
        private BaseDataAccess m_oDataAccess;
        private clsApplicationObject oClsAppObj;
        /// <summary>
        /// Active filter. DocTypes holds document type ints, where -1 means all. Range selects the
        /// date window, and the text fields are passed to the query as patterns.
        /// </summary>
        private JournalPreferences m_oCurrentJournalPreferences;
        /// <summary>
        /// Mirrors listTransactions.Columns one to one. A column click index is looked up here to
        /// find the TCData property and the type to sort by.
        /// </summary>
        private TransactionControlColumnList m_oCurrentColumnList = new TransactionControlColumnList();
        /// <summary>
        /// Regular or ItemMasterOnly. It chooses both the headers built in
        /// DetermineCurrentColumnSet and the subitems added in QueryItem.
        /// </summary>
        private TransactionControlColumnSet m_eCurrentColumnSet;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Virtual list: rows are not stored as items but supplied through QueryItem, and the item
        /// count is set in Initialize.
        /// </summary>
        private ZALDETIA.Controls.VirtualListView.VirtualListView listTransactions;
        private ColumnHeader chDate;
        private ColumnHeader chSource;
        private ColumnHeader chOnHandQty;
        private ColumnHeader chCommQty;
        private ColumnHeader chUser;
        private ColumnHeader chOrderedQty;
        private ColumnHeader chBranch;
        private ColumnHeader chBinLocation;
        private ColumnHeader chAvailQty;
        private ColumnHeader chWIPQty;
        private ColumnHeader chReceivedQty;
        private ColumnHeader chDocType;
        private ColumnHeader chDocNum;
        private ColumnHeader chReason;
        private ColumnHeader chScrapQty;
        private ContextMenu cmJournal;
        private MenuItem miFilter;
        private MenuItem miPrint;
        private MenuItem menuItem1;
        private MenuItem miRefresh;
        private MenuItem mnuFind;
        private Button btnNext;
        private Button btnPrev;
        private Panel pnlBottomRow;
        private Button btnFirstPage;
        private Label lblPageNum;
        private ColumnHeader chLotNumber;
        private ColumnHeader chPrevOnHand;
        private ColumnHeader chPrevAvailable;
        private ColumnHeader chPrevCommQty;
        private ColumnHeader chPrevWIPQty;
        private ColumnHeader chPrevReceivedQty;
        private ColumnHeader chPrevOrderedQty;
        private ColumnHeader chPrevScrapQty;
        private Panel pnlStatusStrip;
        private StatusStrip statStrip;
        private ToolStripStatusLabel statFilter;
        private ColumnHeader chChecksum;
        /// <summary>
        /// Starts true so that the first column build includes the lot column. The constructor
        /// removes it once the item turns out not to be lot controlled.
        /// </summary>
        private bool m_ShowLotNumber = true;
        private ColumnHeader chFieldName;
        private ColumnHeader chBeforeValue;
        private ColumnHeader chAfterValue;
        private Button btnFilter;
        private Button btnItemMasterOnly;
        private Button btnAll;
        private Button btnQuantitiesOnly;
        private ColumnHeader chLocation;
        private Button btnAllLocations;

        #endregion

        #region Public events

        /// <summary>
        /// Occurs when [toggle item master event].
        /// </summary>
        public event ToggleItemMasterEventHandler ToggleItemMasterEvent;
        /// <summary>
        /// Occurs when [toggle all locations event].
        /// </summary>
        public event ToggleAllLocationsEventHandler ToggleAllLocationsEvent;
        #endregion

        /// <summary>
        /// DataAccess serves every query, lookup and preference save. A locationID of 0 is shown as
        /// all locations, and IsItemMaster locks the view to item master rows with the quick filter
        /// buttons disabled.
        /// </summary>
        public TransactionControl(BaseDataAccess DataAccess, SchedulerConfiguration SchConfig, clsApplicationObject appObject, int itemID, int locationID, bool IsItemMaster)
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            oClsAppObj = appObject;
            // The item is set to 0 first so that the check below assigns the constructor argument.
            m_iItemID = 0;
            m_oConfig = SchConfig;

            m_oDataAccess = DataAccess;

            m_iColumn = 0;
            m_eSortOrder = SortOrder.Ascending;

            InventoryItem item;

            // In item master mode the filter is fixed to ItemMaster and not read from or saved to
            // preferences. The quick filter buttons are disabled so that it cannot change.
            if (IsItemMaster)
            {
                m_oCurrentJournalPreferences = new JournalPreferences();
                m_oCurrentJournalPreferences.DocTypes.Add(Convert.ToInt32(InventoryTransactionDocType.ItemMaster));
                btnAll.Enabled = btnItemMasterOnly.Enabled = btnQuantitiesOnly.Enabled = btnAllLocations.Enabled = false;
            }
            else
            {
                // LoadPreference reads through m_oDataAccess and m_oConfig, so it must stay after
                // both are assigned above.
                m_oCurrentJournalPreferences = LoadPreference();
            }

            // The paging buttons start disabled. GetJournalEntries enables them from the flags the
            // data access layer returns.
            btnPrev.Enabled = false;
            btnNext.Enabled = false;

            // give the list keyboard focus so it shows up as selected
            this.Focus();

            // This runs once the preferences are known, because the column set depends on the
            // selected doc types. It runs before the first load so that rows render against the
            // right columns.
            DetermineCurrentColumnSet(true);
           
            // The item is set before the first load because GetJournalEntries receives itemID
            // directly, while the lot check uses m_iItemID.
            if (m_iItemID == 0) m_iItemID = itemID;
            m_iBranchID = locationID;

            // InitializeOrRefresh creates the DataSet and sets page 1 before the first request.
            GetJournalEntries(ReloadAction.InitializeOrRefresh, itemID, locationID);

            item = m_oDataAccess.GetInventoryItem(m_iItemID);
            // A missing item is treated as not lot controlled.
            m_ShowLotNumber = item != null && item.IsLotControlled;
            // The lot column is removed after the first load because lot control is known only
            // once the item is read. The current column list and its LotNumberIndex are updated
            // along with it so that sorting stays aligned.
            if (!m_ShowLotNumber && m_oCurrentColumnList.LotNumberIndex.HasValue)
            {
                listTransactions.Columns.Remove(chLotNumber);
                m_oCurrentColumnList.RemoveAt(m_oCurrentColumnList.LotNumberIndex.Value);
                m_oCurrentColumnList.LotNumberIndex = null;
            }
        }

        #region Utility functions

        /// <summary>
        /// Maps a transaction source to the label shown in the Source column and used as the sort
        /// key for that column.
        /// </summary>
        private string GetTransactionSource(TransactionSources ts)
        {
            // Both MRP sources display as one label. Other sources show their enum name.
            if (ts == TransactionSources.MRP || ts == TransactionSources.MRPitemless)
                return "MRP Processing";
            else
                return ts.ToString();
        }

        /// <summary>
        /// Replaces the current page's rows with the given transactions. Each one is copied into a
        /// TCData, item master reasons are parsed or the rows dropped depending on the filter, and
        /// the result is sorted by date, newest first. Finally the virtual list is told the new row
        /// count.
        /// </summary>
        private void Initialize(List<ITransaction> InventoryTransactions)
        {
            // With the constants above, from_len is 14, to_len is 4 and colon_len is 2.
            int from_len = ITEM_MASTER_REASON_CHANGED_FROM.Length;
            int to_len = ITEM_MASTER_REASON_CHANGED_TO.Length;
            int colon_len = COLON.Length;

            // clear out any information previously stored in the array
            m_oInventoryTransactions.Clear();

            // select the entire list
            listTransactions.Select();

            // turn off scrolling 
            listTransactions.Scrollable = false;

            // turn on scrolling 
            listTransactions.Scrollable = true;

            // add all the new items to the array

            foreach (ITransaction it in InventoryTransactions)
            {
                // Each row keeps its source transaction in DetailTransaction. QueryItem renders
                // from it, and the comparer breaks date ties with its TransactionID.
                TCData itd = new TCData();
                itd.DetailTransaction = it;
                itd.ChangedDate = it.ChangedDate;
                // Only the two MRP sources are relabelled; see GetTransactionSource.
                itd.TransactionSource = GetTransactionSource(it.TransactionSource);

                InventoryTransactionDocType docType;
                string docTypeStr = null;
                docType=it.DocumentType;
                // The transfer directions get readable labels and Unknown shows blank. All other
                // types use their enum name below.
                if (it.DocumentType == InventoryTransactionDocType.Unknown)
                {
                    docTypeStr = string.Empty;
                }
                else if (it.DocumentType == InventoryTransactionDocType.TransferIn)
                {
                    docTypeStr = "InventoryTransfer (IN)";
                }
                else if (it.DocumentType == InventoryTransactionDocType.TransferOut)
                {
                    docTypeStr = "InventoryTransfer (OUT)";
                }

                // Null document numbers and reasons become empty strings so that the parsing and
                // the Find comparison never meet null.
                string docNo = it.DocumentNumber ?? string.Empty;
                string reas = it.Reason ?? string.Empty;

                // A null here means none of the three special cases matched, so the enum name is
                // used, for example "Adjustment".
                if (docTypeStr == null)
                    docTypeStr = docType.ToString();

                itd.DocType = docTypeStr;
                itd.DocNumber = docNo;

                // PurchaseLotIDs is copied as is and may be null. The comparer treats a null as an
                // empty string when sorting the lot column.
                itd.PurchaseLotIDs = it.PurchaseLotIDs;
                itd.PrevAvailableQty = it.PrevAvailableQuantity;
                itd.AvailableQty = it.AvailableQuantity;
                itd.PrevOnHandQty = it.PrevOnHandQuantity;
                itd.OnHandQty = it.OnHandQuantity;
                itd.PrevCommittedQty = it.PrevCommittedQuantity;
                itd.CommittedQty = it.CommittedQuantity;
                itd.PrevWIPQty = it.PrevWIPQuantity;
                itd.WIPQty = it.WIPQuantity;
                itd.PrevOrderedQty = it.PrevOrderedQuantity;
                itd.OrderedQty = it.OrderedQuantity;
                itd.PrevReceivedQty = it.PrevReceivedQuantity;
                itd.ReceivedQty = it.ReceivedQuantity;
                itd.PrevScrapQty = it.PrevScrapQuantity;
                itd.ScrapQty = it.ScrapQuantity;

                itd.User = it.UserName;

                itd.Branch = it.Branch;
                itd.BinLocation = it.BinLocation;
                itd.Reason = reas;
                // The checksum is stored on the row so the Checksum column can be sorted.
                // QueryItem recomputes it for display.
                itd.Checksum = GetChecksumString(it);           
                // Item master rows are parsed only when the filter is exactly the single
                // ItemMaster type. In every other filter they are skipped entirely, so the regular
                // grid never shows them.
                if (m_oCurrentJournalPreferences.DocTypes.Count == 1
                    && m_oCurrentJournalPreferences.DocTypes[0] == Convert.ToInt32(InventoryTransactionDocType.ItemMaster)
                    && docType == InventoryTransactionDocType.ItemMaster)
                {
                    // IndexOf finds the first " changed from " but LastIndexOf finds the last " to
                    // ". This keeps a before value that itself contains " to " in one piece, while
                    // an after value containing " to " is split.
                    int from_pos = reas.IndexOf(ITEM_MASTER_REASON_CHANGED_FROM);
                    // Example: for "Size changed from 1 to 2 to 3", from_pos finds the only "
                    // changed from ", while to_pos finds the second " to ". BeforeValue becomes "1
                    // to 2" and AfterValue "3".
                    int to_pos = reas.LastIndexOf(ITEM_MASTER_REASON_CHANGED_TO);
                    int last_colon = reas.IndexOf(COLON);
                    // Worked example of the item master reason parsing. For the reason "Item 42:
                    // Reorder point changed from 5 to 10", last_colon is 7, so the field name
                    // starts at 9 and from_pos is 23, giving size 14 and the field name "Reorder
                    // point". BeforeValue runs from 37 up to the last " to " and gives "5", and
                    // AfterValue gives "10". With no ": " the field name starts at 0. A
                    // non-positive size, such as a colon appearing after " changed from ", falls
                    // back to the text before from_pos.
                    int size_of_field_name = (from_pos - (last_colon >= 0 ? last_colon + colon_len : 0));
                    // Example with the colon after the marker: for "A changed from x: y to z",
                    // last_colon is past from_pos, so the size is negative and the field name
                    // becomes "A" from the fallback below.
                    if (size_of_field_name > 0)
                        itd.FieldName = from_pos >= 0 ? reas.Substring(last_colon >= 0 ? last_colon + colon_len : 0, size_of_field_name) : string.Empty;
                    else
                        itd.FieldName = from_pos >= 0 ? reas.Substring(0, from_pos) : string.Empty;
                    // BeforeValue is filled only when " to " sits at or after the end of " changed
                    // from ". Otherwise it stays empty, as does AfterValue when no " to " exists.
                    itd.BeforeValue = from_pos >= 0 && to_pos >= from_pos + from_len ? reas.Substring(from_pos + from_len, to_pos - from_pos - from_len) : string.Empty;
                    itd.AfterValue = to_pos >= 0 ? reas.Substring(to_pos + to_len) : string.Empty;
                    // Reasons without the "changed from" pattern get a field name from keyword
                    // matching. The first keyword found wins, so the order of these checks
                    // matters.
                    if ((string.IsNullOrEmpty(itd.FieldName)))
                    {
                        // Keyword matching uses lowercase, so "UOM" and "uom" both give "Unit of
                        // measure".
                        if (itd.Reason.ToLower().Contains("linked part"))
                            itd.FieldName = "Linked part";
                        else if (itd.Reason.ToLower().Contains("uom"))
                            itd.FieldName = "Unit of measure";
                        else if (itd.Reason.ToLower().Contains("vendor part"))
                            itd.FieldName = "Vendor part";
                        else if (itd.Reason.ToLower().Contains("standard cost"))
                            itd.FieldName = "Standard cost";
                        else if (itd.Reason.ToLower().Contains("the location of") || itd.Reason.ToLower().Contains("reorder point unit"))
                            itd.FieldName = "Item location";
                        
                    }
                }
                else if (docType == InventoryTransactionDocType.ItemMaster)
                    continue;
                 
                // Rows reach this point when they are not item master rows, or when the filter is
                // exactly ItemMaster.
                m_oInventoryTransactions.Add(itd);

            }

            //Sort descending by default
            m_eSortOrder = SortOrder.Descending;
            // Each load resets the comparer and the order to date descending. m_iColumn keeps the
            // last clicked column.
            _comparer = new TCViewComparer("ChangedDate", typeof(DateTime), SortOrder.Descending);
            m_oInventoryTransactions.Sort(_comparer);
            // The count may be 0. The virtual list then shows the placeholder row built in
            // QueryItem.
            listTransactions.SetItemCount(m_oInventoryTransactions.Count);
        }

        /// <summary>
        /// Returns an empty string when the quantities agree and "Invalid" otherwise. Both
        /// Initialize and QueryItem call it, so the stored value and the shown value are the same.
        /// </summary>
        private string GetChecksumString(ITransaction transactionItem)
        {            
            double ChecksumSum = transactionItem.AvailableQuantity + transactionItem.CommittedQuantity + transactionItem.WIPQuantity;
           
            string checksum = "";
            // The checksum holds when available + committed + WIP equals on hand; for example 5 +
            // 3 + 2 = 10 against 10 gives an empty cell. Any mismatch shows "Invalid". The values
            // are doubles compared exactly.
            if (ChecksumSum != transactionItem.OnHandQuantity)
            {
                checksum = "Invalid";
            }
            return checksum;
        }

        /// <summary>
        /// Central load routine. It applies the reload action to the page and cache state, builds
        /// the date filter and requests one page for the item and location. It then feeds the
        /// result to Initialize and updates the paging buttons, page label and status bar text.
        /// Errors are shown in an error dialog, and the finally block always restores focus and the
        /// default cursor.
        /// </summary>
        private void GetJournalEntries(ReloadAction ReloadActionValue, int itemID, int locationID)
        {
            // Carries FilterType, StartDate and EndDate to GetAllJournalEntries.
            Hashtable values = new Hashtable();

            // Both flags stay false when no request is made, and they are set only through the ref
            // arguments below.
            bool m_bLoadingFirstTransactionsSet = false;
            bool m_bLoadingLastTransactionsSet = false;

            // These are locals despite the m_ prefix. They hold the arguments passed in by the
            // caller.
            int m_iItemId = itemID;
            int iBranchId = locationID;

            string docTypeStr = string.Empty;
            string rangeStr = string.Empty;
            string locationStr = string.Empty;
             
            // set the cursor to an hour glass (wait cursor)
            this.Cursor = Cursors.WaitCursor;

            // Paging actions only move m_iCurPage. Refresh and a confirmed filter change also
            // discard the cached DataSet and the loaded page count.
            switch (ReloadActionValue)
            {
                // Starting over needs a new DataSet, page 1 and a zero loaded-page count. Refresh,
                // the All and Quantities buttons and the constructor come through here.
                case ReloadAction.InitializeOrRefresh:
                    m_oDataSet = new DataSet();
                    m_iCurPage = 1;
                    m_iPageNumLoaded = 0;
                    break;
                case ReloadAction.ChangeFilter:
                    {
                        // The dialog is seeded with the current preferences. NewJournalPreferences
                        // replaces them only when the user confirms.
                        FormFilterJournal ffj = new FormFilterJournal(m_oCurrentJournalPreferences);
                        if (this.ParentForm != null && this.ParentForm.Icon != null)
                            ffj.Icon = this.ParentForm.Icon;
                        // If the filter dialog is cancelled, the method returns before anything
                        // reloads, so the current rows and filter stay as they were.
                        if (ffj.ShowDialog(this) == DialogResult.OK)
                        {
                            m_oCurrentJournalPreferences = ffj.NewJournalPreferences;
                            ffj.Dispose();
                            // The new filter is saved before the reload, so it persists even if
                            // the request below fails.
                            SavePreferences();
                            m_oDataSet = new DataSet();
                            m_iCurPage = 1;
                            m_iPageNumLoaded = 0;
                            // The column set is rebuilt only when the new filter switches between
                            // the item master view and the regular view.
                            DetermineCurrentColumnSet(false);
                        }
                        else
                        {
                            ffj.Dispose();
                            this.Cursor = Cursors.Default;
                            return;
                        }
                    }
                    break;
                case ReloadAction.PreviousPage:
                    // No bound is checked here. The Prev and Next buttons, enabled from the
                    // returned flags, decide when these actions can be chosen.
                    m_iCurPage--;
                    break;
                case ReloadAction.NextPage:
                    m_iCurPage++;
                    break;
                case ReloadAction.FirstPage:
                    m_iCurPage = 1;
                    break;
                default:
                    // Reached only if a ReloadAction value is added without a case here. Because
                    // it sits before the try block, this exception is not caught by the error
                    // dialog below.
                    throw new Exception("Wrong case in GetJournalEntries method");
            }

            // Range 1 and 2 are the last one or two months, 3 is a custom range, and any other
            // value means all dates.
            values["FilterType"] = m_oCurrentJournalPreferences.Range;
            // Explicit start and end dates are sent only for the custom range (3). Other ranges
            // pass DateTime.MinValue and rely on FilterType.
            values["StartDate"] = m_oCurrentJournalPreferences.Range == 3 ? (DateTime?) m_oCurrentJournalPreferences.FromDate : DateTime.MinValue;
            values["EndDate"] = m_oCurrentJournalPreferences.Range == 3 ? (DateTime?)m_oCurrentJournalPreferences.ToDate : DateTime.MinValue;

            try
            {
                // With no data access object nothing is loaded, but the finally block still resets
                // the cursor.
                if (m_oDataAccess != null)
                {

                    // The page number is shown before the request and blanked below when there is
                    // only one page.
                    lblPageNum.Text = m_iCurPage.ToString();
                    // m_iPageNumLoaded and the DataSet persist across paging calls and are reset
                    // only on refresh or filter change. The two flags come back set when a
                    // previous page or a next page exists.
                    Initialize(m_oDataAccess.GetAllJournalEntries(m_iItemId,
                        iBranchId,
                        m_oCurrentJournalPreferences.DocTypes,
                        values,
                        PAGE_SIZE,
                        ref m_iPageNumLoaded,
                        m_iCurPage,
                        m_oDataSet,
                        ref m_bLoadingFirstTransactionsSet,
                        ref m_bLoadingLastTransactionsSet,
                        m_oCurrentJournalPreferences.DocumentNumber.Replace("*", "%"),
                        m_oCurrentJournalPreferences.Reason.Replace("*", "%"),
                        m_oCurrentJournalPreferences.SubLocation.Replace("*", "%"),
                        m_oCurrentJournalPreferences.UserName,
                        m_oCurrentJournalPreferences.LotNumber,
                        Convert.ToInt32(m_oCurrentJournalPreferences.LocationFilter)));

                    // Refresh makes the virtual list query the visible rows again from the new
                    // list.
                    listTransactions.Refresh();
                    // The first page button shares the previous page flag, so both are enabled or
                    // disabled together.
                    btnPrev.Enabled = m_bLoadingFirstTransactionsSet;
                    btnFirstPage.Enabled = m_bLoadingFirstTransactionsSet;
                    btnNext.Enabled = m_bLoadingLastTransactionsSet;

                    // When the first page is also the last, the page number is hidden.
                    if (!m_bLoadingLastTransactionsSet && m_iCurPage == 1)
                    {
                        lblPageNum.Text = "";
                    }
                    // Only the first selected doc type names the filter. -1 falls to the default
                    // branch unless the enum maps it to a listed case. Any value without a case
                    // throws, and the catch below reports it.
                    switch ((InventoryTransactionDocType)m_oCurrentJournalPreferences.DocTypes[0])
                    {
                        // DocTypes[0] is read without a count check. LoadPreference and the quick
                        // filter buttons always leave at least one entry.
                        case InventoryTransactionDocType.Unknown:
                            docTypeStr = "All";
                            break;
                        case InventoryTransactionDocType.WO:
                            docTypeStr = "Work order";
                            break;
                        case InventoryTransactionDocType.PO:
                            docTypeStr = "Purchase order";
                            break;
                        case InventoryTransactionDocType.IT:
                            docTypeStr = "Inventory transfer";
                            break;
                        case InventoryTransactionDocType.TransferIn:
                            docTypeStr = "Inventory transfer in";
                            break;
                        case InventoryTransactionDocType.TransferOut:
                            docTypeStr = "Inventory transfer out";
                            break;
                        case InventoryTransactionDocType.Adjustment:
                            docTypeStr = "Inventory adjustment";
                            break;
                        case InventoryTransactionDocType.Reconciliation:
                            docTypeStr = "Inventory reconciliation";
                            break;
                        case InventoryTransactionDocType.Sales:
                            docTypeStr = "Sales order";
                            break;
                        case InventoryTransactionDocType.ExpressRequest:
                            docTypeStr = "Express requisition";
                            break;
                        case InventoryTransactionDocType.ADJWOQTY:
                            docTypeStr = "Adjust WO quantity";
                            break;
                        case InventoryTransactionDocType.ItemMaster:
                            docTypeStr = "Item master";
                            break;
                        case InventoryTransactionDocType.Assembly :
                            docTypeStr = "Assembly";
                            break;
                        case InventoryTransactionDocType.AssemblySequence:
                            docTypeStr = "Assembly sequence";
                            break;
                        case InventoryTransactionDocType.IRQ:
                            docTypeStr = "Internal requisition";
                            break;
                        case InventoryTransactionDocType.InventoryCount:
                            docTypeStr = "Inventory count";
                            break;
                        default:
                            throw new System.Exception("Wrong type for document type filter");
                    }
                    // This matches the list built by btnQuantitiesOnly_Click, which holds every
                    // enum value except ItemMaster and -1. When the counts agree and neither is
                    // present, the status bar says "Quantities" instead of the name of the first
                    // type.
                    if (m_oCurrentJournalPreferences.DocTypes.Count == Enum.GetValues(typeof(InventoryTransactionDocType)).Length - 2)
                    {
                        if (!m_oCurrentJournalPreferences.DocTypes.Contains(-1) && !m_oCurrentJournalPreferences.DocTypes.Contains(Convert.ToInt32(InventoryTransactionDocType.ItemMaster)))
                            docTypeStr = "Quantities";
                    }
                    // Example for range 3: 1 March to 31 March shows as "03/01/yyyy - 03/31/yyyy"
                    // in the MM/dd/yyyy pattern.
                    switch (m_oCurrentJournalPreferences.Range)
                    {
                        case 1:
                            rangeStr = "Last 1 month";
                            break;
                        case 2:
                            rangeStr = "Last 2 months";
                            break;
                        case 3:
                            rangeStr = m_oCurrentJournalPreferences.FromDate.Value.ToString("MM/dd/yyyy") + " - " + m_oCurrentJournalPreferences.ToDate.Value.ToString("MM/dd/yyyy");
                            break;
                        default:
                            rangeStr = "All";
                            break;
                    }

                    // A branch id of 0 means all locations, so no name lookup is made.
                    locationStr = m_iBranchID == 0? "All" :  m_oDataAccess.GetBranchName(m_iBranchID);

                    // Example: "Doc type shown: All | Date Range: Last 1 month | Location: All".
                    statFilter.Text = "Doc type shown: " + docTypeStr + " | Date Range: " + rangeStr + " | Location: " + locationStr;
                }
                   
                
            }
            catch (Exception exc)
            {
                // Rows already passed to Initialize stay in the list when a later step, such as
                // the doc type switch, throws.
                ErrorHandler err = new ErrorHandler(exc);
                err.ShowDialog();
                err.Dispose();
            }
            finally
            {
                // Runs on success and on error, so the wait cursor set at the top never remains.
                this.Focus();
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// This picks the item master column set only when the filter is exactly ItemMaster. The
        /// headers are rebuilt on initialization or when the set changes, and the list and the grid
        /// columns are both cleared so that they stay index-aligned.
        /// </summary>
        private void DetermineCurrentColumnSet(bool ForInitialization)
        {
            // The previous set is kept so that a rebuild happens only when the new filter changes
            // it.
            TransactionControlColumnSet currentColumnSet = m_eCurrentColumnSet;
            if (m_oCurrentJournalPreferences.DocTypes.Count == 1
                && m_oCurrentJournalPreferences.DocTypes[0] == Convert.ToInt32(InventoryTransactionDocType.ItemMaster))
                m_eCurrentColumnSet = TransactionControlColumnSet.ItemMasterOnly;
            else
                m_eCurrentColumnSet = TransactionControlColumnSet.Regular;
            // The designer adds all 28 headers to the grid. m_eCurrentColumnSet also defaults to
            // Regular, so without ForInitialization the first regular build would be skipped and
            // the grid would keep every header.
            if (ForInitialization || currentColumnSet != m_eCurrentColumnSet)
            {
                // The list and the grid are cleared together. A stale entry in either would shift
                // the column-click lookup by one.
                m_oCurrentColumnList.Clear();
                listTransactions.Columns.Clear();
                Type dateColumnType = typeof(DateTime);
                Type stringColumnType = typeof(String);
                Type numericColumnType = typeof(Double);
                if (m_eCurrentColumnSet == TransactionControlColumnSet.ItemMasterOnly)
                {
                    // The item master set has eight columns, matching the Text plus seven subitems
                    // added in QueryItem for this set.
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chDate, dateColumnType, "ChangedDate"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chDocType, stringColumnType, "DocType"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chReason, stringColumnType, "Reason"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chFieldName, stringColumnType, "FieldName"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chLocation, stringColumnType, "Branch"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chBeforeValue, stringColumnType, "BeforeValue"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chAfterValue, stringColumnType, "AfterValue"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chUser, stringColumnType, "User"));
                    m_oCurrentColumnList.LotNumberIndex = null;  
                }
                else
                {
                    // The regular set has 23 columns, or 24 with the lot column. The quantity
                    // columns sort as Double and the text columns as String.
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chDate, dateColumnType, "ChangedDate"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chDocType, stringColumnType, "DocType"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chDocNum, stringColumnType, "DocNumber"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chReason, stringColumnType, "Reason"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevOnHand, numericColumnType, "PrevOnHandQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chOnHandQty, numericColumnType, "OnHandQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevAvailable, numericColumnType, "PrevAvailableQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chAvailQty, numericColumnType, "AvailableQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevCommQty, numericColumnType, "PrevCommittedQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chCommQty, numericColumnType, "CommittedQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevWIPQty, numericColumnType, "PrevWIPQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chWIPQty, numericColumnType, "WIPQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevReceivedQty, numericColumnType, "PrevReceivedQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chReceivedQty, numericColumnType, "ReceivedQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevOrderedQty, numericColumnType, "PrevOrderedQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chOrderedQty, numericColumnType, "OrderedQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chPrevScrapQty, numericColumnType, "PrevScrapQty"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chScrapQty, numericColumnType, "ScrapQty"));
                    if (m_ShowLotNumber)
                    {
                        // LotNumberIndex records the list position of the lot column, so it can be
                        // removed later without searching.
                        m_oCurrentColumnList.LotNumberIndex = m_oCurrentColumnList.Count;
                        m_oCurrentColumnList.Add(new TransactionControlColumn(chLotNumber, stringColumnType, "PurchaseLotIDs"));
                    }
                    else
                    {
                        m_oCurrentColumnList.LotNumberIndex = null;
                    }         
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chUser, stringColumnType, "User"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chBranch, stringColumnType, "Branch"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chBinLocation, stringColumnType, "BinLocation"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chSource, stringColumnType, "TransactionSource"));
                    m_oCurrentColumnList.Add(new TransactionControlColumn(chChecksum, stringColumnType, "Checksum"));
                }
                // Headers are added in list order, so grid column i and list entry i always
                // describe the same field.
                foreach (TransactionControlColumn column in m_oCurrentColumnList)
                {
                    listTransactions.Columns.Add(column.Header);
                }
            }
        }
        #endregion

        #region TCData and comparer classes
        /// <summary>
        /// One displayed row. Its property names are the sort keys named in
        /// TransactionControlColumn.DataColumnName, and the comparer reads them by reflection.
        /// </summary>
        private class TCData
        {
            #region Public Accessors
            public DateTime ChangedDate
            {
                get { return _changedDate; }
                set { _changedDate = value; }
            }
            public string TransactionSource
            {
                get { return _transactionSource; }
                set { _transactionSource = value; }
            }
            public string DocType
            {
                get { return _docType; }
                set { _docType = value; }
            }
            public string DocNumber
            {
                get { return _docNumber; }
                set { _docNumber = value; }
            }
            /// <summary>
            /// The previous quantity values before the transaction are auto-properties. The current
            /// values use the explicit backing fields declared below.
            /// </summary>
            public double PrevAvailableQty { get; set; }
            public double AvailableQty
            {
                get { return _availableQty; }
                set { _availableQty = value; }
            }
            public double PrevOnHandQty { get; set; }
            public double OnHandQty
            {
                get { return _onHandQty; }
                set { _onHandQty = value; }
            }
            public double PrevCommittedQty { get; set; }
            public double CommittedQty
            {
                get { return _committedQty; }
                set { _committedQty = value; }
            }
            public double PrevWIPQty { get; set; }
            public double WIPQty
            {
                get { return _wipQty; }
                set { _wipQty = value; }
            }
            public double PrevOrderedQty { get; set; }
            public double OrderedQty
            {
                get { return _orderedQty; }
                set { _orderedQty = value; }
            }
            public double PrevReceivedQty { get; set; }
            public double ReceivedQty
            {
                get { return _receivedQty; }
                set { _receivedQty = value; }
            }
            public double PrevScrapQty { get; set; }
            public double ScrapQty
            {
                get { return _scrapQty; }
                set { _scrapQty = value; }
            }
            public string User
            {
                get { return _user; }
                set { _user = value; }
            }
            public string Branch
            {
                get { return _branch; }
                set { _branch = value; }
            }
            public string BinLocation
            {
                get { return _binLocation; }
                set { _binLocation = value; }
            }
            public string Reason
            {
                get { return _reason; }
                set { _reason = value; }
            }
            /// <summary>
            /// The original transaction. QueryItem renders most cells from it, and the comparer
            /// reads its TransactionID.
            /// </summary>
            public ITransaction DetailTransaction
            {
                get { return _transactionDetail; }
                set { _transactionDetail = value; }
            }
            public string PurchaseLotIDs
            {
                get { return m_sPurchaseLotIDs; }
                set { m_sPurchaseLotIDs = value; }
            }
            public string Checksum { get; set; }
            public string FieldName { get; set; }
            public string BeforeValue { get; set; }
            public string AfterValue { get; set; }
            #endregion

            #region Private Member Variables
            private DateTime _changedDate;
            private string _transactionSource;
            private string _docType;
            private string _docNumber;
            private double _availableQty;
            private double _onHandQty;
            private double _committedQty;
            private double _wipQty;
            private double _orderedQty;
            private double _receivedQty;
            private double _scrapQty;
            private string _user;
            private string _branch;
            private string _binLocation;
            private string _reason;
            private ITransaction _transactionDetail;
            /// <summary>
            /// Starts empty, but Initialize assigns the transaction's value, which may be null.
            /// </summary>
            private string m_sPurchaseLotIDs = string.Empty;
            #endregion

            #region Constructor
            public TCData()
            {
                // base constructor
            }
            #endregion
        }

        /// <summary>
        /// Sorts TCData rows by one property chosen by name, using the column's data type to pick
        /// the comparison. Equal dates fall back to TransactionID.
        /// </summary>
        private class TCViewComparer : IComparer<TCData>
        {
            private string _CompareBy;
            private Type _CompareAs;
            /// <summary>
            /// Holds 1 or -1 and multiplies every comparison result to flip the direction.
            /// </summary>
            private int _Order;

            public string CompareBy
            {
                set { _CompareBy = value; }
            }
            public Type CompareAs
            {
                set { _CompareAs = value; }
            }
            public SortOrder Order
            {
                // The sort order is stored as a sign that multiplies the comparison result: 1 for
                // ascending and -1 for anything else.
                set { _Order = (value == SortOrder.Ascending ? 1 : -1); }
            }

            /// <summary>
            /// The order goes through the Order setter so that it is stored as a sign.
            /// </summary>
            public TCViewComparer(string compareBy, Type compareAs, SortOrder sortOrder)
            {
                _CompareBy = compareBy;
                _CompareAs = compareAs;
                Order = sortOrder;
            }

            /// <summary>
            /// Reads the chosen property from both rows and compares them as the configured type,
            /// then applies the direction sign.
            /// </summary>
            public int Compare(TCData x, TCData y)
            {
                int result = 0;
                // The sort key is read by property name through reflection. DataColumnName must
                // therefore match a TCData property exactly, or GetProperty returns null.
                PropertyInfo PropInfoObj = x.GetType().GetProperty(_CompareBy);
                object valX = PropInfoObj.GetValue(x, null);
                object valY = PropInfoObj.GetValue(y, null);

                // Null values compare as empty strings, so rows with null text sort together.
                if (valX == null)
                    valX = string.Empty;
                if (valY == null)
                    valY = string.Empty;

                // The column's type (DateTime, String or Double) tells the shared comparer how to
                // compare. In descending order a result of 1 becomes -1.
                result = ZALDETIAComparer.Compare(valX, valY, _CompareAs) * _Order;

                // Rows with equal timestamps are ordered by TransactionID in the same direction.
                // This keeps the order stable for same-second entries.
                if (_CompareBy == "ChangedDate" && result == 0)
                    result = ZALDETIAComparer.Compare(x.DetailTransaction.TransactionID, y.DetailTransaction.TransactionID, typeof(int)) * _Order;

                return result;
            }
        }
        #endregion
        #region TransactionControlColumn class
        /// <summary>
        /// Binds a grid header to the TCData property and the value type used when that column is
        /// sorted.
        /// </summary>
        private class TransactionControlColumn
        {
            public ColumnHeader Header;
            public Type DataType;
            public string DataColumnName;
            public TransactionControlColumn(ColumnHeader Header, Type DataType, string DataColumnName)
            {
                this.Header = Header;
                this.DataType = DataType;
                this.DataColumnName = DataColumnName;
            }
        }
        #endregion
        #region TransactionControlColumnList class
        /// <summary>
        /// Ordered column list for the current set, plus the position of the lot column when it is
        /// present.
        /// </summary>
        private class TransactionControlColumnList : List<TransactionControlColumn>
        {
            /// <summary>
            /// Null when the lot column is absent. QueryItem checks it to decide whether to add the
            /// lot subitem.
            /// </summary>
            public int? LotNumberIndex;
            public TransactionControlColumnList()
                : base()
            {

            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Builds a JournalPreferences from the stored Journal scan preferences: doc types, range,
        /// dates and location filter. It then normalises the doc types so that "all" is always the
        /// single value -1.
        /// </summary>
        private JournalPreferences LoadPreference()
        {
            JournalPreferences oJournalPreferences = new JournalPreferences();
            // Preferences are stored under the Journal category and looked up with the application
            // path from the configuration.
            ScanPreferencesList oScanPreferences = m_oDataAccess.LoadPreferencesScanning(ScanPreferencesEnum.Journal, m_oConfig.ApplicationPath);
            ScanPreferences oPref;
            string[] intList;
            // A malformed stored value (a bad int, date or enum) ends reading at that point.
            // Whatever was parsed so far is kept, and the rest stays at its default.
            try
            {
                if (oScanPreferences != null && oScanPreferences.Count > 0)
                {
                    oPref = oScanPreferences["SelectedDocumentType"];
                    if (oPref != null && (string)oPref.Value != string.Empty)
                    {
                        oJournalPreferences.DocTypes.Clear();
                        // Example: the stored value "1,2,5" becomes the list 1, 2, 5.
                        intList = oPref.Value.ToString().Split(new char[] { ',' });
                        foreach (string item in intList)
                        {
                            oJournalPreferences.DocTypes.Add(int.Parse(item));
                        }
                        // Preferences saved by SavePreferences always carry this flag. When it is
                        // absent, IRQ is appended once to the stored types. If IRQ is already in
                        // the list it is added a second time.
                        oPref = oScanPreferences["FirstLoadWithInternalRequisitionOccurred"];
                        if (oPref == null)
                        {//to handle issue update is not being done, we add it always on first load.
                            oJournalPreferences.DocTypes.Add(Convert.ToInt32(InventoryTransactionDocType.IRQ));
                        }
                    }

                    oPref = oScanPreferences["GetRange"];
                    if (oPref != null && (string)oPref.Value != string.Empty)
                    {
                        // A range of 3 means a custom from/to date range. 1 and 2 mean the last
                        // one or two months, and any other value means all dates.
                        oJournalPreferences.Range = Convert.ToInt32(oPref.Value);
                        if (oJournalPreferences.Range == 3)
                        {
                            // The dates are read only for range 3. A missing date entry leaves
                            // that date at its default.
                            oPref = oScanPreferences["FromDate"];
                            if (oPref != null)
                                oJournalPreferences.FromDate = Convert.ToDateTime(oPref.Value);
                            oPref = oScanPreferences["ToDate"];
                            if (oPref != null)
                                oJournalPreferences.ToDate = Convert.ToDateTime(oPref.Value);
                        }
                    }

                    oPref = oScanPreferences["LocationFilter"];
                    if (oPref != null && !string.IsNullOrEmpty(oPref.Value))
                    {
                        // The stored int is cast straight to the location filter enum.
                        oJournalPreferences.LocationFilter = (JournalLocationFilter)Convert.ToInt32(oPref.Value);
                    }
                }
            }
            catch
            {
            }
            // -1 stands for all document types. An empty list, or any list holding -1, is reduced
            // to just -1 so that "all" has one form.
            if (oJournalPreferences.DocTypes.Count == 0
                || oJournalPreferences.DocTypes.Contains(-1))
            {
                oJournalPreferences.DocTypes.Clear();
                oJournalPreferences.DocTypes.Add(-1);
            }
            // A new JournalPreferences is returned each time. The caller replaces its reference
            // with it.
            return oJournalPreferences;
        }

        /// <summary>
        /// Writes four entries, or six for a custom range: the doc types, range, load flag and
        /// location filter, plus the two dates. The document number, reason, sublocation, user and
        /// lot filters are not among them, so they last only for the life of this control.
        /// </summary>
        private void SavePreferences()
        {
            ScanPreferencesList oScanPreferences = new ScanPreferencesList();
            oScanPreferences.ScanPreferencesEnum = ScanPreferencesEnum.Journal;
            string value = string.Empty;
            // Skips the comma before the first value. With a single -1 the saved text is just
            // "-1".
            bool bFirstValue = false;
            // The doc types are written as a comma-separated list of ints, for example "-1" or
            // "1,2,5". LoadPreference splits on the same comma.
            foreach (int docType in m_oCurrentJournalPreferences.DocTypes)
            {
                if (bFirstValue)
                    value += ",";
                else
                    bFirstValue = true;
                value += docType.ToString();
            }
            ScanPreferences oPref = new ScanPreferences();
            oPref.Name = "SelectedDocumentType";
            oPref.Value = value;
            oScanPreferences.Add(oPref);

            oPref = new ScanPreferences();
            oPref.Name = "GetRange";
            oPref.Value = m_oCurrentJournalPreferences.Range.ToString();
            oScanPreferences.Add(oPref);

            oPref = new ScanPreferences();
            // This is always written as "true", so LoadPreference adds IRQ only for preferences
            // that predate this flag.
            oPref.Name = "FirstLoadWithInternalRequisitionOccurred";
            oPref.Value = "true";
            oScanPreferences.Add(oPref);

            if (m_oCurrentJournalPreferences.Range == 3)
            {
                oPref = new ScanPreferences();
                oPref.Name = "FromDate";
                // Dates are written in long date form and read back with Convert.ToDateTime. Both
                // use the current culture, so a culture change between save and load can make the
                // read fail.
                oPref.Value = m_oCurrentJournalPreferences.FromDate.Value.ToLongDateString();
                oScanPreferences.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = "ToDate";
                oPref.Value = m_oCurrentJournalPreferences.ToDate.Value.ToLongDateString();
                oScanPreferences.Add(oPref);
            }

            oPref = new ScanPreferences();
            oPref.Name = "LocationFilter";
            oPref.Value = Convert.ToInt32(m_oCurrentJournalPreferences.LocationFilter).ToString();
            oScanPreferences.Add(oPref);

            // The list replaces the Journal preferences through the data access layer under the
            // same application path used by LoadPreference.
            m_oDataAccess.SavePreferencesScanning(oScanPreferences, m_oConfig.ApplicationPath);
        }

        /// <summary>
        /// Writes one row's fields as child elements of the caller's InventoryTransaction element.
        /// The previous quantities, lot and checksum are not written.
        /// </summary>
        private void GetSerializationForListViewItem(ref XmlWriter writer, ListViewItem lvi)
        {
            // Tag holds the TCData that QueryItem attached when it built the item.
            TCData itemd = (TCData)lvi.Tag;

            writer.WriteStartElement("ChangedDate");
            // lvi.Text is the ChangedDate string formatted in QueryItem.
            writer.WriteString(lvi.Text);
            writer.WriteEndElement();
            writer.WriteStartElement("TransactionSource");
            writer.WriteString(itemd.TransactionSource);
            writer.WriteEndElement();
            writer.WriteStartElement("DocumentType");
            // SubItems[1] is the doc type text as shown in the grid. Its wording can differ from
            // TCData.DocType only for the transfer types.
            writer.WriteString(lvi.SubItems[1].Text);
            writer.WriteEndElement();
            writer.WriteStartElement("DocumentNumber");
            writer.WriteString(itemd.DocNumber);
            writer.WriteEndElement();
            writer.WriteStartElement("AvailableQuantity");
            // "0.####" keeps up to four decimals and drops trailing zeros: 2.5 gives "2.5", 3
            // gives "3" and 1.23456 gives "1.2346".
            writer.WriteString(itemd.AvailableQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("OnHandQuantity");
            writer.WriteString(itemd.OnHandQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("CommittedQuantity");
            writer.WriteString(itemd.CommittedQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("WIPQuantity");
            writer.WriteString(itemd.WIPQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("OrderedQuantity");
            writer.WriteString(itemd.OrderedQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("ReceivedQuantity");
            writer.WriteString(itemd.ReceivedQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("ScrapQuantity");
            writer.WriteString(itemd.ScrapQty.ToString("0.####"));
            writer.WriteEndElement();
            writer.WriteStartElement("User");
            writer.WriteString(itemd.User);
            writer.WriteEndElement();
            writer.WriteStartElement("Branch");
            writer.WriteString(itemd.Branch);
            writer.WriteEndElement();
            writer.WriteStartElement("BinLocation");
            writer.WriteString(itemd.BinLocation);
            writer.WriteEndElement();
            writer.WriteStartElement("Reason");
            writer.WriteString(itemd.Reason);
            writer.WriteEndElement();
        }

        /// <summary>
        /// Builds an XML string with an InventoryTransactions root and one InventoryTransaction
        /// element per row. miPrint_Click writes it to the report file.
        /// </summary>
        private string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("InventoryTransactions");
            // Only the selected rows are printed when any are selected. Otherwise every row in the
            // list is printed.
            if (listTransactions.SelectedItems.Count > 0)
            {
                for (int i = 0; i < listTransactions.SelectedItems.Count; i++)
                {
                    writer.WriteStartElement("InventoryTransaction");
                    GetSerializationForListViewItem(ref writer, listTransactions.SelectedItems[i]);
                    writer.WriteEndElement();
                }
            }
            else
            {
                for (int i = 0; i < listTransactions.Items.Count; i++)
                {
                    writer.WriteStartElement("InventoryTransaction");
                    GetSerializationForListViewItem(ref writer, listTransactions.Items[i]);
                    writer.WriteEndElement();
                }
            }
            writer.WriteEndElement();
            // The writer is flushed and closed before the builder is read, so the closing root tag
            // is included.
            writer.Flush();
            writer.Close();

            return sb.ToString();
        }
        #endregion
        #region Event Handlers

        /// <summary>
        /// Sorts the current page by the clicked column, toggling direction on repeated clicks, and
        /// redraws. Only the loaded page is sorted; other pages are not fetched.
        /// </summary>
        private void listTransactions_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // e.Column indexes m_oCurrentColumnList. That list must stay in the same order and
            // count as listTransactions.Columns, including the removal of the lot column.
            TransactionControlColumn tcColumn = m_oCurrentColumnList[e.Column];
            string compareByValue = tcColumn.DataColumnName;
            Type compareAsValue = tcColumn.DataType;

            // A newly clicked column starts ascending, and a repeated click flips the direction.
            if (e.Column != m_iColumn)
            {//This is a different column
                m_iColumn = e.Column;
                m_eSortOrder = SortOrder.Ascending;
            }
            else
            {
                if (m_eSortOrder == SortOrder.Ascending)
                    m_eSortOrder = SortOrder.Descending;
                else
                    m_eSortOrder = SortOrder.Ascending;
            }

            // The comparer is reused and only retargeted at the clicked column and the new order.
            if (_comparer == null)
                _comparer = new TCViewComparer(compareByValue, compareAsValue, m_eSortOrder);
            else
            {
                _comparer.CompareAs = compareAsValue;
                _comparer.CompareBy = compareByValue;
                _comparer.Order = m_eSortOrder;
            }
            // The sort is in place, and Refresh makes the list query the reordered rows.
            m_oInventoryTransactions.Sort(_comparer);
            listTransactions.Refresh();
        }

        // in the getter code, return the value that goes in this cell

        private void listTransactions_QueryItem(int idx, out ListViewItem lvi)
        {
            // With no rows, the virtual list still asks for an item, so a placeholder row is
            // returned.
            if (m_oInventoryTransactions.Count > 0)
            {
                // idx is a position in the sorted list, so the same idx shows a different row
                // after a sort.
                TCData itd = (TCData)m_oInventoryTransactions[idx];
                ITransaction it = itd.DetailTransaction;
                string docTypeStr;

                // These are the same doc type labels that Initialize stores, worked out again from
                // the transaction.
                if (it.DocumentType == InventoryTransactionDocType.Unknown)
                {
                    docTypeStr = string.Empty;
                }
                else if (it.DocumentType == InventoryTransactionDocType.TransferIn)
                {
                    docTypeStr = "InventoryTransfer (IN)";
                }
                else if (it.DocumentType == InventoryTransactionDocType.TransferOut)
                {
                    docTypeStr = "InventoryTransfer (OUT)";
                }
                else
                {
                    docTypeStr = it.DocumentType.ToString();
                }

                String user = it.UserName;

                String reas = it.Reason ?? string.Empty;

                lvi = new ListViewItem();
                // The date is the first column in both sets and uses the current culture's default
                // format.
                lvi.Text = it.ChangedDate.ToString();

                // The doc type is the second column in both sets, so it is added before the
                // set-specific cells.
                lvi.SubItems.Add(docTypeStr);

                // The order of subitems added here must match the column order built in
                // DetermineCurrentColumnSet. If a column is added or moved, both places must
                // change together.
                if (m_eCurrentColumnSet == TransactionControlColumnSet.Regular)
                {
                    lvi.SubItems.Add(itd.DocNumber);
                    lvi.SubItems.Add(reas);
                    lvi.SubItems.Add(it.PrevOnHandQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.OnHandQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.PrevAvailableQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.AvailableQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.PrevCommittedQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.CommittedQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.PrevWIPQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.WIPQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.PrevReceivedQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.ReceivedQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.PrevOrderedQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.OrderedQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.PrevScrapQuantity.ToString("0.####"));
                    lvi.SubItems.Add(it.ScrapQuantity.ToString("0.####"));
                    // The lot subitem is added only when the lot column exists, so that later
                    // cells keep their column positions.
                    if (m_oCurrentColumnList.LotNumberIndex != null)
                        lvi.SubItems.Add(it.PurchaseLotIDs);
                    lvi.SubItems.Add(user);
                    lvi.SubItems.Add(it.Branch);
                    lvi.SubItems.Add(it.BinLocation);
                    lvi.SubItems.Add(itd.TransactionSource);
                    // The checksum cell is computed from the transaction again rather than read
                    // from the row.
                    lvi.SubItems.Add(GetChecksumString(it));
                }
                else if (m_eCurrentColumnSet == TransactionControlColumnSet.ItemMasterOnly)
                {
                    // Here Branch comes from the row rather than the transaction and fills the
                    // item master Location column.
                    lvi.SubItems.Add(reas);
                    lvi.SubItems.Add(itd.FieldName);
                    lvi.SubItems.Add(itd.Branch);
                    lvi.SubItems.Add(itd.BeforeValue);
                    lvi.SubItems.Add(itd.AfterValue);
                    lvi.SubItems.Add(user);
                }
                // m_iItemID is taken from a rendered row only when no item was set at construction.
                if (m_iItemID == 0) m_iItemID = it.ItemID;
                // The branch used by later reloads stays as set at construction, so filter,
                // paging and refresh keep the same location scope.
                lvi.Tag = itd;
            }
            else
            {
                // The placeholder has no Tag, and its text fills only the first column.
                lvi = new ListViewItem();
                lvi.Text = "No items found.";
            }
        }

        #endregion
        
        #region Menu and button handlers
        /// <summary>
        /// The Filter button on the bottom panel is also wired to this handler.
        /// </summary>
        private void miFilter_Click(object sender, EventArgs e)
        {
            GetJournalEntries(ReloadAction.ChangeFilter, m_iItemID, m_iBranchID);
        }

        /// <summary>
        /// All paging handlers reuse the item and location fixed at construction.
        /// </summary>
        private void btnPrev_Click(object sender, EventArgs e)
        {
            GetJournalEntries(ReloadAction.PreviousPage, m_iItemID, m_iBranchID);
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            GetJournalEntries(ReloadAction.NextPage, m_iItemID, m_iBranchID);
        }

        private void btnFirstPage_Click(object sender, EventArgs e)
        {
            GetJournalEntries(ReloadAction.FirstPage, m_iItemID, m_iBranchID);
        }

        /// <summary>
        /// Writes the rows to an XML file, lets the user choose a report for them, then deletes the
        /// file.
        /// </summary>
        private void miPrint_Click(object sender, System.EventArgs e)
        {
            // Printing is skipped when the list has no rows.
            if (listTransactions.Items.Count > 0)
            {
                string path = string.Empty;
                // The file goes in the folder of the assembly that contains this control.
                path = typeof(TransactionControl).Assembly.Location;
                path = Path.GetDirectoryName(path);
                // The report data goes to a uniquely named XML file next to this assembly. It is
                // deleted after the report dialog closes.
                path = Path.Combine(path, System.Guid.NewGuid().ToString() + ".xml");

                // Place the search blob into an xml file
                System.IO.StreamWriter sw = new System.IO.StreamWriter(path, false);
                // The serialization covers only the selected rows when any are selected.
                sw.Write(this.GetSerialization());
                sw.Flush();
                sw.Close();

                SchedulerActiveReportTypes enumTemp = SchedulerActiveReportTypes.InventoryTransactionsReport;
                // Lists the inventory transaction reports available to the current user.
                ArrayList oAvailableReports = m_oDataAccess.GetReports(enumTemp, oClsAppObj.User);
                // Reporting receives the file path. The chooser's print and view events are routed
                // to it while the dialog is open.
                Reporting Reports = new Reporting(m_oDataAccess, path, oClsAppObj.User);
                ReportChooser ReportForm = new ReportChooser(oAvailableReports);
                ReportForm.PrintReports += new ReportChooser.OnPrintReportsHandler(Reports.PrintReports);
                ReportForm.ViewReport += new ReportChooser.OnViewReportHandler(Reports.ViewReport);
                ReportForm.ShowDialog(this);
                ReportForm.Dispose();

                // Deletion waits until the modal chooser has closed, so the reports can read the
                // file while it is shown.
                System.IO.File.Delete(path);
            }
        }

        /// <summary>
        /// Starts a full reload: a new DataSet and page 1, with the current filter.
        /// </summary>
        private void miRefresh_Click(object sender, System.EventArgs e)
        {
            GetJournalEntries(ReloadAction.InitializeOrRefresh, m_iItemID, m_iBranchID);
        }
        /// <summary>
        /// Tells GetJournalEntries how to change the page and cache state before loading.
        /// </summary>
        private enum ReloadAction
        {
            InitializeOrRefresh, 
            ChangeFilter,
            PreviousPage,
            NextPage,
            FirstPage
        }
        /// <summary>
        /// Regular is the first value, so it is the default of m_eCurrentColumnSet before the first
        /// build.
        /// </summary>
        private enum TransactionControlColumnSet
        {
            Regular,
            ItemMasterOnly
        }

        /// <summary>
        /// Makes the first row of the loaded page whose document number equals the search text,
        /// ignoring case, the active row. Example: "po-100" matches "PO-100". DocNumber is never
        /// null because Initialize replaces null with an empty string.
        /// </summary>
        private void TransactionControl_FindJournal(string searchText)
        {
            int foundItemIndex = 0;
            bool found = false;
         
            for (int i = 0; i < m_oInventoryTransactions.Count; i++)
            {
                // The document number must match exactly, ignoring case. Only the rows of the
                // currently loaded page are searched, and the first match wins.
                if (m_oInventoryTransactions[i].DocNumber.ToLower() == searchText.ToLower())
                {
                    foundItemIndex = i;
                    found = true;
                    break;
                }   
            }
            if (!found)
            {
                MessageBox.Show("Item not found.");
                return;
            }
            // The index refers to the current sorted order of m_oInventoryTransactions.
            listTransactions.SetItemActiveState(foundItemIndex, true);
        }
        private void mnuFind_Click(object sender, EventArgs e)
        {
            // The find dialog raises FindJournal with the search text while it is open, so several
            // searches can run before it closes.
            ZALDETIA.InventoryManager.FormFindJournal f = new ZALDETIA.InventoryManager.FormFindJournal();
            f.FindJournal += new ZALDETIA.InventoryManager.FindJournalHandler(TransactionControl_FindJournal);
            f.ShowDialog(this);
            f.Dispose();
        }
        private void listTransactions_KeyDown(object sender, KeyEventArgs e)
        {
            // Ctrl+F opens the same find dialog as the Find menu item.
            if(e.Control &&  e.KeyCode == Keys.F)
            {
                mnuFind_Click(sender, null);
            }
        }
        /// <summary>
        /// Choosing All saves the preference and reloads here. The ItemMaster and All Locations
        /// buttons hand the reload to the host through their events instead.
        /// </summary>
        private void btnAll_Click(object sender, EventArgs e)
        {
            // The "all" filter is the single value -1, the same form that LoadPreference produces.
            m_oCurrentJournalPreferences.DocTypes.Clear();
            m_oCurrentJournalPreferences.DocTypes.Add(-1);
            SavePreferences();
            DetermineCurrentColumnSet(false);
            miRefresh_Click(null,null);
        }

        /// <summary>
        /// Sets the filter to ItemMaster only and switches the columns at once, but saves nothing
        /// and does not reload. The host is left to act on the event with the item id.
        /// </summary>
        private void btnItemMasterOnly_Click(object sender, EventArgs e)
        {
            m_oCurrentJournalPreferences.DocTypes.Clear();
            m_oCurrentJournalPreferences.DocTypes.Add(Convert.ToInt32(InventoryTransactionDocType.ItemMaster));
            DetermineCurrentColumnSet(false);
            ToggleItemMasterEvent(m_iItemID);
        }

        private void cmJournal_Popup(object sender, EventArgs e)
        {
            // Print appears in the context menu only when the current page has rows.
            miPrint.Visible = m_oInventoryTransactions.Count > 0;
        }

        private void btnAllLocations_Click(object sender, EventArgs e)
        {            
            // Resets the doc types to all without saving them, then lets the host handle the
            // location change through the event.
            m_oCurrentJournalPreferences.DocTypes.Clear();
            m_oCurrentJournalPreferences.DocTypes.Add(-1);            
            DetermineCurrentColumnSet(false);
            ToggleAllLocationsEvent(m_iItemID);
        }

        /// <summary>
        /// Selects every quantity document type, saves it, switches to the regular columns and
        /// reloads.
        /// </summary>
        private void btnQuantitiesOnly_Click(object sender, EventArgs e)
        {
            m_oCurrentJournalPreferences.DocTypes.Clear();
            // Every document type except ItemMaster and the -1 "all" value is selected. The status
            // bar check in GetJournalEntries depends on this exact set.
            foreach (var item in Enum.GetValues(typeof(InventoryTransactionDocType)))
            {
                // The -1 check compares the int value, so it excludes the "all" value whether or
                // not the enum names it.
                if ((InventoryTransactionDocType)item != InventoryTransactionDocType.ItemMaster && Convert.ToInt32(item) != -1)
                    m_oCurrentJournalPreferences.DocTypes.Add(Convert.ToInt32(item));
            }
            SavePreferences();
            DetermineCurrentColumnSet(false);
            miRefresh_Click(null, null);
        }
        
        #endregion

        #region Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposal follows the usual pattern: managed components are released only when called
            // with disposing true.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // The base class releases the control itself and its child controls.
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmJournal = new System.Windows.Forms.ContextMenu();
            this.miFilter = new System.Windows.Forms.MenuItem();
            this.miPrint = new System.Windows.Forms.MenuItem();
            this.mnuFind = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();            
            this.miRefresh = new System.Windows.Forms.MenuItem();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnPrev = new System.Windows.Forms.Button();
            this.pnlBottomRow = new System.Windows.Forms.Panel();
            this.btnAllLocations = new System.Windows.Forms.Button();
            this.btnQuantitiesOnly = new System.Windows.Forms.Button();
            this.btnItemMasterOnly = new System.Windows.Forms.Button();            
            this.btnAll = new System.Windows.Forms.Button();
            this.btnFilter = new System.Windows.Forms.Button();            
            this.lblPageNum = new System.Windows.Forms.Label();
            this.btnFirstPage = new System.Windows.Forms.Button();            
            this.listTransactions = new ZALDETIA.Controls.VirtualListView.VirtualListView();
            this.chDate = new System.Windows.Forms.ColumnHeader();
            this.chDocType = new System.Windows.Forms.ColumnHeader();
            this.chDocNum = new System.Windows.Forms.ColumnHeader();
            this.chReason = new System.Windows.Forms.ColumnHeader();
            this.chPrevOnHand = new System.Windows.Forms.ColumnHeader();
            this.chOnHandQty = new System.Windows.Forms.ColumnHeader();
            this.chPrevAvailable = new System.Windows.Forms.ColumnHeader();
            this.chAvailQty = new System.Windows.Forms.ColumnHeader();
            this.chPrevCommQty = new System.Windows.Forms.ColumnHeader();
            this.chCommQty = new System.Windows.Forms.ColumnHeader();
            this.chPrevWIPQty = new System.Windows.Forms.ColumnHeader();
            this.chWIPQty = new System.Windows.Forms.ColumnHeader();
            this.chPrevReceivedQty = new System.Windows.Forms.ColumnHeader();
            this.chReceivedQty = new System.Windows.Forms.ColumnHeader();
            this.chPrevOrderedQty = new System.Windows.Forms.ColumnHeader();
            this.chOrderedQty = new System.Windows.Forms.ColumnHeader();
            this.chPrevScrapQty = new System.Windows.Forms.ColumnHeader();
            this.chScrapQty = new System.Windows.Forms.ColumnHeader();
            this.chLotNumber = new System.Windows.Forms.ColumnHeader();
            this.chUser = new System.Windows.Forms.ColumnHeader();
            this.chBranch = new System.Windows.Forms.ColumnHeader();
            this.chBinLocation = new System.Windows.Forms.ColumnHeader();
            this.chSource = new System.Windows.Forms.ColumnHeader();
            this.chChecksum = new System.Windows.Forms.ColumnHeader();
            this.chFieldName = new System.Windows.Forms.ColumnHeader();
            this.chLocation = new System.Windows.Forms.ColumnHeader();
            this.chBeforeValue = new System.Windows.Forms.ColumnHeader();
            this.chAfterValue = new System.Windows.Forms.ColumnHeader();            
            this.pnlStatusStrip = new System.Windows.Forms.Panel();
            this.statStrip = new System.Windows.Forms.StatusStrip();
            this.statFilter = new System.Windows.Forms.ToolStripStatusLabel();
            this.pnlBottomRow.SuspendLayout();
            this.pnlStatusStrip.SuspendLayout();
            this.statStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmJournal
            // 
            this.cmJournal.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {this.miFilter,this.miPrint,this.mnuFind,this.menuItem1,this.miRefresh});            
            this.cmJournal.Popup += new System.EventHandler(this.cmJournal_Popup);
            // 
            // miFilter
            // 
            this.miFilter.Index = 0;
            this.miFilter.Text = "Filter Journal...";
            this.miFilter.Click += new System.EventHandler(this.miFilter_Click);
            // 
            // miPrint
            // 
            this.miPrint.Index = 1;
            this.miPrint.Text = "Print...";
            this.miPrint.Click += new System.EventHandler(this.miPrint_Click);
            // 
            // mnuFind
            // 
            this.mnuFind.Index = 2;
            this.mnuFind.Text = "Find ...";
            this.mnuFind.Click += new System.EventHandler(this.mnuFind_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.Index = 3;
            this.menuItem1.Text = "-";            
            // 
            // miRefresh
            // 
            this.miRefresh.Index = 4;
            this.miRefresh.Text = "Refresh";
            this.miRefresh.Click += new System.EventHandler(this.miRefresh_Click);
            // 
            // btnNext
            // 
            this.btnNext.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnNext.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext.Location = new System.Drawing.Point(1047, 7);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(27, 21);
            this.btnNext.TabIndex = 6;
            this.btnNext.Text = ">";
            this.btnNext.UseVisualStyleBackColor = false;
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            // 
            // btnPrev
            // 
            this.btnPrev.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnPrev.BackColor = System.Drawing.SystemColors.Control;
            this.btnPrev.Location = new System.Drawing.Point(987, 7);
            this.btnPrev.Name = "btnPrev";
            this.btnPrev.Size = new System.Drawing.Size(27, 21);
            this.btnPrev.TabIndex = 5;
            this.btnPrev.Text = "<";
            this.btnPrev.UseVisualStyleBackColor = false;
            this.btnPrev.Click += new System.EventHandler(this.btnPrev_Click);
            // 
            // pnlBottomRow
            // 
            this.pnlBottomRow.AutoSize = true;
            this.pnlBottomRow.BackColor = System.Drawing.SystemColors.Control;
            this.pnlBottomRow.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnlBottomRow.Controls.Add(this.btnAllLocations);
            this.pnlBottomRow.Controls.Add(this.btnQuantitiesOnly);
            this.pnlBottomRow.Controls.Add(this.btnItemMasterOnly);
            this.pnlBottomRow.Controls.Add(this.btnAll);
            this.pnlBottomRow.Controls.Add(this.btnFilter);
            this.pnlBottomRow.Controls.Add(this.lblPageNum);
            this.pnlBottomRow.Controls.Add(this.btnFirstPage);
            this.pnlBottomRow.Controls.Add(this.btnPrev);
            this.pnlBottomRow.Controls.Add(this.btnNext);
            this.pnlBottomRow.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottomRow.Location = new System.Drawing.Point(0, 330);
            this.pnlBottomRow.Name = "pnlBottomRow";
            this.pnlBottomRow.Size = new System.Drawing.Size(1497, 37);
            this.pnlBottomRow.TabIndex = 0;
            // 
            // btnAllLocations
            // 
            this.btnAllLocations.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAllLocations.AutoSize = true;
            this.btnAllLocations.Location = new System.Drawing.Point(764, 3);
            this.btnAllLocations.Name = "btnAllLocations";
            this.btnAllLocations.Size = new System.Drawing.Size(98, 27);
            this.btnAllLocations.TabIndex = 8;
            this.btnAllLocations.Text = "All Locations";
            this.btnAllLocations.UseVisualStyleBackColor = true;
            this.btnAllLocations.Click += new System.EventHandler(this.btnAllLocations_Click);
            // 
            // btnQuantitiesOnly
            // 
            this.btnQuantitiesOnly.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnQuantitiesOnly.AutoSize = true;
            this.btnQuantitiesOnly.Location = new System.Drawing.Point(675, 3);
            this.btnQuantitiesOnly.Name = "btnQuantitiesOnly";
            this.btnQuantitiesOnly.Size = new System.Drawing.Size(82, 27);
            this.btnQuantitiesOnly.TabIndex = 3;
            this.btnQuantitiesOnly.Text = "Quantities";
            this.btnQuantitiesOnly.UseVisualStyleBackColor = true;
            this.btnQuantitiesOnly.Click += new System.EventHandler(this.btnQuantitiesOnly_Click);
            // 
            // btnItemMasterOnly
            // 
            this.btnItemMasterOnly.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnItemMasterOnly.AutoSize = true;
            this.btnItemMasterOnly.Location = new System.Drawing.Point(581, 3);
            this.btnItemMasterOnly.Name = "btnItemMasterOnly";
            this.btnItemMasterOnly.Size = new System.Drawing.Size(87, 27);
            this.btnItemMasterOnly.TabIndex = 2;
            this.btnItemMasterOnly.Text = "ItemMaster";
            this.btnItemMasterOnly.UseVisualStyleBackColor = true;
            this.btnItemMasterOnly.Click += new System.EventHandler(this.btnItemMasterOnly_Click);
            // 
            // btnAll
            // 
            this.btnAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAll.AutoSize = true;
            this.btnAll.Location = new System.Drawing.Point(504, 3);
            this.btnAll.Name = "btnAll";
            this.btnAll.Size = new System.Drawing.Size(70, 27);
            this.btnAll.TabIndex = 1;
            this.btnAll.Text = "All";
            this.btnAll.UseVisualStyleBackColor = true;
            this.btnAll.Click += new System.EventHandler(this.btnAll_Click);
            // 
            // btnFilter
            // 
            this.btnFilter.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnFilter.AutoSize = true;
            this.btnFilter.Location = new System.Drawing.Point(427, 3);
            this.btnFilter.Name = "btnFilter";
            this.btnFilter.Size = new System.Drawing.Size(70, 27);
            this.btnFilter.TabIndex = 0;
            this.btnFilter.Text = "Filter";
            this.btnFilter.UseVisualStyleBackColor = true;
            this.btnFilter.Click += new System.EventHandler(this.miFilter_Click);
            // 
            // lblPageNum
            // 
            this.lblPageNum.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.lblPageNum.AutoSize = true;
            this.lblPageNum.BackColor = System.Drawing.Color.Transparent;
            this.lblPageNum.Font = new System.Drawing.Font("Arial Black", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPageNum.ForeColor = System.Drawing.Color.Black;
            this.lblPageNum.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblPageNum.Location = new System.Drawing.Point(1020, 6);
            this.lblPageNum.Name = "lblPageNum";
            this.lblPageNum.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblPageNum.Size = new System.Drawing.Size(25, 28);
            this.lblPageNum.TabIndex = 7;
            this.lblPageNum.Text = "9";
            this.lblPageNum.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnFirstPage
            // 
            this.btnFirstPage.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnFirstPage.BackColor = System.Drawing.SystemColors.Control;
            this.btnFirstPage.Location = new System.Drawing.Point(954, 7);
            this.btnFirstPage.Name = "btnFirstPage";
            this.btnFirstPage.Size = new System.Drawing.Size(27, 21);
            this.btnFirstPage.TabIndex = 4;
            this.btnFirstPage.Text = "<<";
            this.btnFirstPage.UseVisualStyleBackColor = false;
            this.btnFirstPage.Click += new System.EventHandler(this.btnFirstPage_Click);
            // 
            // listTransactions
            // 
            this.listTransactions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chDate,
            this.chDocType,
            this.chDocNum,
            this.chReason,
            this.chPrevOnHand,
            this.chOnHandQty,
            this.chPrevAvailable,
            this.chAvailQty,
            this.chPrevCommQty,
            this.chCommQty,
            this.chPrevWIPQty,
            this.chWIPQty,
            this.chPrevReceivedQty,
            this.chReceivedQty,
            this.chPrevOrderedQty,
            this.chOrderedQty,
            this.chPrevScrapQty,
            this.chScrapQty,
            this.chLotNumber,
            this.chUser,
            this.chBranch,
            this.chBinLocation,
            this.chSource,
            this.chChecksum,
            this.chFieldName,
            this.chLocation,
            this.chBeforeValue,
            this.chAfterValue});
            this.listTransactions.ContextMenu = this.cmJournal;
            this.listTransactions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listTransactions.FullRowSelect = true;
            this.listTransactions.Location = new System.Drawing.Point(0, 0);
            this.listTransactions.MappingNames = null;
            this.listTransactions.MultiSelect = false;
            this.listTransactions.Name = "listTransactions";
            this.listTransactions.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.listTransactions.Size = new System.Drawing.Size(1497, 340);
            this.listTransactions.TabIndex = 0;
            this.listTransactions.UseCompatibleStateImageBehavior = false;
            this.listTransactions.View = System.Windows.Forms.View.Details;
            this.listTransactions.QueryItem += new ZALDETIA.Controls.VirtualListView.VirtualListView.QueryItemHandler(this.listTransactions_QueryItem);
            this.listTransactions.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listTransactions_ColumnClick);
            this.listTransactions.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listTransactions_KeyDown);
            // 
            // chDate
            // 
            this.chDate.Text = "Date";
            this.chDate.Width = 130;
            // 
            // chDocType
            // 
            this.chDocType.Text = "Doc Type";
            this.chDocType.Width = 78;
            // 
            // chDocNum
            // 
            this.chDocNum.Text = "Doc #";
            this.chDocNum.Width = 96;
            // 
            // chReason
            // 
            this.chReason.Text = "Reason";
            this.chReason.Width = 261;
            // 
            // chPrevOnHand
            // 
            this.chPrevOnHand.Text = "Prev On Hand Qty";
            // 
            // chOnHandQty
            // 
            this.chOnHandQty.Text = "On Hand Qty";
            this.chOnHandQty.Width = 80;
            // 
            // chPrevAvailable
            // 
            this.chPrevAvailable.Text = "Prev Available Qty";
            // 
            // chAvailQty
            // 
            this.chAvailQty.Text = "Available Qty";
            this.chAvailQty.Width = 80;
            // 
            // chPrevCommQty
            // 
            this.chPrevCommQty.Text = "Prev Committed Qty";
            // 
            // chCommQty
            // 
            this.chCommQty.Text = "Committed Qty";
            this.chCommQty.Width = 84;
            // 
            // chPrevWIPQty
            // 
            this.chPrevWIPQty.Text = "Prev WIP Qty";
            // 
            // chWIPQty
            // 
            this.chWIPQty.Text = "WIP Qty";
            // 
            // chPrevReceivedQty
            // 
            this.chPrevReceivedQty.Text = "Prev Received Qty";
            // 
            // chReceivedQty
            // 
            this.chReceivedQty.Text = "Received Qty";
            this.chReceivedQty.Width = 80;
            // 
            // chPrevOrderedQty
            // 
            this.chPrevOrderedQty.Text = "Prev Ordered Qty";
            // 
            // chOrderedQty
            // 
            this.chOrderedQty.Text = "Ordered Qty";
            this.chOrderedQty.Width = 80;
            // 
            // chPrevScrapQty
            // 
            this.chPrevScrapQty.Text = "Prev Scrap Qty";
            // 
            // chScrapQty
            // 
            this.chScrapQty.Text = "Scrap Qty";
            this.chScrapQty.Width = 80;
            // 
            // chLotNumber
            // 
            this.chLotNumber.Text = "Lot #";
            this.chLotNumber.Width = 90;
            // 
            // chUser
            // 
            this.chUser.Text = "User";
            this.chUser.Width = 80;
            // 
            // chBranch
            // 
            this.chBranch.Text = "Location";
            this.chBranch.Width = 81;
            // 
            // chBinLocation
            // 
            this.chBinLocation.Text = "Bin/Sublocation";
            this.chBinLocation.Width = 80;
            // 
            // chSource
            // 
            this.chSource.Text = "Source";
            this.chSource.Width = 69;
            // 
            // chChecksum
            // 
            this.chChecksum.Text = "Checksum";
            // 
            // chFieldName
            // 
            this.chFieldName.Text = "Field Name";
            this.chFieldName.Width = 120;
            // 
            // chLocation
            // 
            this.chLocation.DisplayIndex = 27;
            this.chLocation.Text = "Location";
            this.chLocation.Width = 120;
            // 
            // chBeforeValue
            // 
            this.chBeforeValue.DisplayIndex = 25;
            this.chBeforeValue.Text = "Before Value";
            this.chBeforeValue.Width = 120;
            // 
            // chAfterValue
            // 
            this.chAfterValue.DisplayIndex = 26;
            this.chAfterValue.Text = "After Value";
            this.chAfterValue.Width = 120;
            // 
            // pnlStatusStrip
            // 
            this.pnlStatusStrip.Controls.Add(this.statStrip);
            this.pnlStatusStrip.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlStatusStrip.Location = new System.Drawing.Point(0, 367);
            this.pnlStatusStrip.Name = "pnlStatusStrip";
            this.pnlStatusStrip.Size = new System.Drawing.Size(1497, 27);
            this.pnlStatusStrip.TabIndex = 1;
            // 
            // statStrip
            // 
            this.statStrip.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.statStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.statFilter
            });
            this.statStrip.Location = new System.Drawing.Point(0, -2);
            this.statStrip.Name = "statStrip";
            this.statStrip.Size = new System.Drawing.Size(1497, 29);
            this.statStrip.SizingGrip = false;
            this.statStrip.TabIndex = 0;
            this.statStrip.Text = "statusStrip1";
            // 
            // statFilter
            // 
            this.statFilter.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.statFilter.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner;
            this.statFilter.Name = "statFilter";
            this.statFilter.Size = new System.Drawing.Size(46, 24);
            this.statFilter.Text = "Filter";
            // 
            // TransactionControl
            // 
            this.Controls.Add(this.listTransactions);
            this.Controls.Add(this.pnlBottomRow);
            this.Controls.Add(this.pnlStatusStrip);
            this.Name = "TransactionControl";
            this.Size = new System.Drawing.Size(1497, 394);
            this.pnlBottomRow.ResumeLayout(false);
            this.pnlBottomRow.PerformLayout();
            this.pnlStatusStrip.ResumeLayout(false);
            this.pnlStatusStrip.PerformLayout();
            this.statStrip.ResumeLayout(false);
            this.statStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #endregion
    }
}
