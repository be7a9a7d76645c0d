/*
 * Holds one inventory transfer header and its item lines, loads them through a data-access object,
 * and writes them back while moving stock for the status change. A caller either builds a new
 * transfer with the configuration constructor and then calls Initialize to get a number, or calls
 * LoadInventoryTransfer, which fills the header through LoadDetail and rebuilds every line.
 * LoadDetail names each line by looking its ID up as an inventory item, assembly, work order or
 * container. Save converts the header and lines into data records and saves them. It then passes
 * part lines to TransferPart with the old status and adjusts container rows read by LocationFrom
 * and LocationTo for the other lines. The data-access object is shared state that Initialize or
 * LoadInventoryTransfer must set before Save or any lookup runs.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.SchedulerNET;
using System.Data;
using System.Linq;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// A transfer between branches, locations or containers. It keeps its item lines and moves
    /// container quantities when its status changes in Save.
    /// </summary>
    public class InventoryTransfer
    {
        /// <summary>
        /// Branch and location IDs for both ends of the transfer. In Save the location values are
        /// also the container IDs whose item rows are read and adjusted.
        /// </summary>
        private int m_iBranchFrom;
        private int m_iLocationFrom;
        private int m_iBranchTo;
        private int m_iLocationTo;
        /// <summary>
        /// Read from the Container column, with 0 for NULL. Save copies it into the header record
        /// but does not use it for any quantity move.
        /// </summary>
        private int m_iContainer;
        private int m_iInventoryTransferID;
        private int m_iInventoryTransferNumber;
        /// <summary>
        /// Status as last loaded or saved. Save compares it with the requested status to choose a
        /// quantity move, so it must match the stored status before Save runs.
        /// </summary>
        private InventoryManager.InventoryTransferStatus m_enuStatus;
        private DateTime m_dtDateCreated;
        private string m_sDescription;
        /// <summary>
        /// Read from the isContainerFrom and isContainerTo columns. In Save they decide whether a
        /// missing target row is created and which origin that row records.
        /// </summary>
        private bool m_bIsContainerFrom;
        private bool m_bIsContainerTo;
        /// <summary>
        /// After the configuration constructor or LoadDetail these are never null: both start them
        /// empty, and LoadDetail turns NULL into an empty string.
        /// </summary>
        private string s_ContainerCodeTo;
        private string s_ContainerCodeFrom;

        /// <summary>
        /// Item lines in load order. Save walks this list, not the list of its argument, and lines
        /// flagged IsDeleted stay in it until Save deletes them in the database.
        /// </summary>
        private List<ItemTransfer> m_alItemTransfer;
        /// <summary>
        /// Set by Initialize or LoadInventoryTransfer. Every database call in this class goes
        /// through it, so it is null until one of those runs.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private bool m_bIsTransferAll;
        private ZALDETIA.SchedulerNET.SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// Starts in Building with today's date and no ID. The number is assigned later by
        /// Initialize.
        /// </summary>
        public InventoryTransfer(ZALDETIA.SchedulerNET.SchedulerConfiguration SchedulerConfig)
        {
            // Every field is reset here except InventoryTransferNumber, which stays 0, so a later
            // Initialize call requests a new number.
            m_oSchedulerConfig = SchedulerConfig;
            m_iBranchFrom = 0;
            m_iLocationFrom = 0;
            this.SubLocationFrom = null;
            m_iBranchTo = 0;
            m_iLocationTo = 0;
            this.SubLocationTo = null;
            m_iContainer = 0;
            m_iInventoryTransferID = 0;
            m_enuStatus = ZALDETIA.InventoryManager.InventoryTransferStatus.New;
            // Local time of construction. LoadDetail replaces it with the stored DateCreated.
            m_dtDateCreated = DateTime.Now;
            m_sDescription = string.Empty;

            // An empty list, not null, so LoadDetail can clear it and Save can count it straight
            // away.
            m_alItemTransfer = new List<ItemTransfer>();
            m_bIsContainerTo = false;
            m_bIsContainerFrom = false;
            m_bIsTransferAll = false;
            s_ContainerCodeTo = string.Empty;
            s_ContainerCodeFrom = string.Empty;
        }


        //*****************Get/Set Properties***********************
        public int InventoryTransferID
        {
            get
            {
                return m_iInventoryTransferID;
            }
            // Save overwrites this on the object passed to it with the ID returned by the
            // database.
            set
            {
                m_iInventoryTransferID = value;
            }
        }

        /// <summary>
        /// Read-only here. It is set only by Initialize, LoadDetail or the number-only constructor.
        /// </summary>
        public int InventoryTransferNumber
        {
            get
            {
                return m_iInventoryTransferNumber;
            }
        }

        /// <summary>
        /// Setting this by hand changes the status that Save treats as the old one, and with it the
        /// quantity move that Save chooses.
        /// </summary>
        public InventoryManager.InventoryTransferStatus Status
        {
            get
            {
                return m_enuStatus;
            }
            set
            {
                m_enuStatus = value;
            }
        }

        public DateTime DateCreated
        {
            get
            {
                return m_dtDateCreated;
            }
            set
            {
                m_dtDateCreated = value;
            }
        }

        public int BranchFrom
        {
            get
            {
                return m_iBranchFrom;
            }
            set
            {
                m_iBranchFrom = value;
            }
        }

        public int BranchTo
        {
            get
            {
                return m_iBranchTo;
            }
            set
            {
                m_iBranchTo = value;
            }
        }

        public int LocationFrom
        {
            get
            {
                return m_iLocationFrom;
            }
            set
            {
                m_iLocationFrom = value;
            }
        }

        public int LocationTo
        {
            get
            {
                return m_iLocationTo;
            }
            set
            {
                m_iLocationTo = value;
            }
        }

        /// <summary>
        /// Copied into the saved header as given. The container quantity logic in Save works from
        /// LocationFrom and LocationTo instead.
        /// </summary>
        public int Container
        {
            get
            {
                return m_iContainer;
            }
            set
            {
                m_iContainer = value;
            }
        }

        public string Description
        {
            get
            {
                return m_sDescription;
            }
            set
            {
                m_sDescription = value;
            }
        }

        /// <summary>
        /// Replacing the list replaces the lines that Save walks and that LoadDetail clears. A null
        /// list makes both of them throw when they touch it.
        /// </summary>
        public List<ItemTransfer> ItemTransfers
        {
            get
            {
                return m_alItemTransfer;
            }
            set
            {
                m_alItemTransfer = value;
            }
        }
        /// <summary>
        /// Empty container being used as the transfer source
        /// </summary>
        public bool IsContainerFrom
        {
            get
            {
                return m_bIsContainerFrom;
            }
            set
            {
                m_bIsContainerFrom = value;
            }
        }

        /// <summary>
        /// Empty container being used as the transfer target
        /// </summary>
        public bool IsContainerTo
        {
            get
            {
                return m_bIsContainerTo;
            }
            set
            {
                m_bIsContainerTo = value;
            }
        }

        public bool IsTransferAll
        {
            get
            {
                return m_bIsTransferAll;
            }
            set
            {
                m_bIsTransferAll = value;
            }
        }

        public string ContainerCodeFrom
        {
            get
            {
                return s_ContainerCodeFrom;
            }
            set
            {
                s_ContainerCodeFrom = value;
            }
        }

        public string ContainerCodeTo
        {
            get
            {
                return s_ContainerCodeTo;
            }
            set
            {
                s_ContainerCodeTo = value;

            }
        }

        /// <summary>
        /// Nullable sub-locations. LoadDetail sets them only when the column exists, mapping NULL
        /// to null, and Save copies them into the header record as they are.
        /// </summary>
        public int? SubLocationTo
        {
            get;
            set;
        }

        public int? SubLocationFrom
        {
            get;
            set;
        }

        /// <summary>
        /// Goes through m_oDataAccess, so it can only run from Initialize after that field has been
        /// assigned.
        /// </summary>
        private int GetNextInventoryTransferNumber()
        {
            return m_oDataAccess.GetNextInventoryTransferNumber();
        }

        /// <summary>
        /// Fills this transfer from one header row and then reloads all item lines. Missing
        /// optional columns leave the current values in place; a NULL Container becomes 0.
        /// </summary>
        private void LoadDetail(DataRow oDR)
        {
            // Convert.ToInt32 throws on DBNull, so the ID, BranchFrom and BranchTo columns must
            // hold values.
            m_iInventoryTransferID = Convert.ToInt32(oDR["InventoryTransferID"]);
            // The number is read through its text form, so both a numeric column and digit text
            // parse. Text that is not an integer throws.
            m_iInventoryTransferNumber = int.Parse(Convert.ToString(oDR["InventoryTransferNumber"]));
            // A direct cast, so DateCreated must hold a DateTime. A NULL there throws.
            m_dtDateCreated = (DateTime)oDR["DateCreated"];
            string sStatus = oDR["Status"].ToString();
            // The Status column holds the enum's integer value as text, so a non-numeric value
            // throws here.
            InventoryManager.InventoryTransferStatus enuStatus = (InventoryManager.InventoryTransferStatus)(int.Parse(sStatus));
            m_enuStatus = enuStatus;

            m_iBranchFrom = Convert.ToInt32(oDR["BranchFrom"]);
            // Older rows may store the source in ContainerFrom instead of LocationFrom.
            // LocationFrom wins when both columns exist.
            if (oDR.Table.Columns.Contains("LocationFrom"))
                m_iLocationFrom = Convert.ToInt32(oDR["LocationFrom"]);
            else if (oDR.Table.Columns.Contains("ContainerFrom"))
                m_iLocationFrom = Convert.ToInt32(oDR["ContainerFrom"]);
            // SubLocationFrom
            if(oDR.Table.Columns.Contains("SubLocationFrom"))
            {
                this.SubLocationFrom = oDR["SubLocationFrom"] != DBNull.Value ? Convert.ToInt32(oDR["SubLocationFrom"]) : (int?)null;
            }
            m_iBranchTo = Convert.ToInt32(oDR["BranchTo"]);
            if (oDR.Table.Columns.Contains("LocationTo"))
                m_iLocationTo = Convert.ToInt32(oDR["LocationTo"]);
            else if (oDR.Table.Columns.Contains("ContainerTo"))
                m_iLocationTo = Convert.ToInt32(oDR["ContainerTo"]);
            
            // SubLocationTo
            if (oDR.Table.Columns.Contains("SubLocationTo"))
            {
                this.SubLocationTo = oDR["SubLocationTo"] != DBNull.Value ? Convert.ToInt32(oDR["SubLocationTo"]) : (int?)null;
            }

            // Unlike LocationFrom or LocationTo, the Container column is read without a Contains
            // check, so the row must have it or the indexer throws.
            if (oDR["Container"] != DBNull.Value)
                m_iContainer = Convert.ToInt32(oDR["Container"]);
            else
                m_iContainer = 0;
            // Cast directly, so isContainerFrom and isContainerTo must be present and hold
            // non-null booleans.
            m_bIsContainerFrom = (bool)oDR["isContainerFrom"];
            m_bIsContainerTo = (bool)oDR["isContainerTo"];
            if (oDR["Description"] != DBNull.Value)
                m_sDescription = Convert.ToString(oDR["Description"]);
            else
                m_sDescription = string.Empty;
            // ContainerCodeFrom and ContainerCodeTo can potentially be NULL
            if(oDR["ContainerCodeFrom"] != DBNull.Value)
                s_ContainerCodeFrom = Convert.ToString(oDR["ContainerCodeFrom"]);
            else
                s_ContainerCodeFrom = string.Empty;
            if(oDR["ContainerCodeTo"] != DBNull.Value)
                s_ContainerCodeTo = Convert.ToString(oDR["ContainerCodeTo"]);
            else
                s_ContainerCodeTo = string.Empty;

            // Clearing first means a reload replaces the lines instead of appending duplicates.
            m_alItemTransfer.Clear();
            // Lines are fetched by the header ID just read, so reloading a header always reloads
            // its lines.
            DataTable dt = m_oDataAccess.GetItemTransfer(m_iInventoryTransferID);
            if (dt.Rows.Count > 0)
            {
                for (int iRecord = 0; iRecord < dt.Rows.Count; iRecord++)
                {
                    DataRow ItemTransferDatarow = dt.Rows[iRecord];
                    // Each optional column that is NULL is skipped, so that property keeps the
                    // default that ItemTransfer gives it.
                    ItemTransfer oItemTransfer = new ItemTransfer();
                    oItemTransfer.ItemMasterID = Convert.ToInt32(ItemTransferDatarow["ItemMasterID"]);
                    oItemTransfer.Quantity = Convert.ToDouble(ItemTransferDatarow["Quantity"]);
                    if (ItemTransferDatarow["Notes"] != DBNull.Value)
                        oItemTransfer.Notes = ItemTransferDatarow["Notes"].ToString();
                    if (ItemTransferDatarow["PurchaseLotID"] != DBNull.Value)
                        oItemTransfer.PurchaseLotID = Convert.ToInt32(ItemTransferDatarow["PurchaseLotID"]);
                    if (ItemTransferDatarow["IsLotControlled"] != DBNull.Value)
                        oItemTransfer.ItemIsLotControlled = Convert.ToBoolean(ItemTransferDatarow["IsLotControlled"]);
                    if (ItemTransferDatarow["StockUoM"] != DBNull.Value)
                        oItemTransfer.StockUoM = ItemTransferDatarow["StockUoM"].ToString();
                    if (ItemTransferDatarow["UnitID"] != DBNull.Value)
                        oItemTransfer.UnitID = Convert.ToInt32(ItemTransferDatarow["UnitID"]);
                    // The factor is narrowed to single precision here.
                    if (ItemTransferDatarow["ConversionFactor"] != DBNull.Value)
                        oItemTransfer.ConversionFactor =Convert.ToSingle( ItemTransferDatarow["ConversionFactor"]);
                    if (ItemTransferDatarow["UnitOfMeasure"] != DBNull.Value)
                        oItemTransfer.UnitOfMeasure = ItemTransferDatarow["UnitOfMeasure"].ToString();
                    
                    // Stays empty when the item is found as an inventory item. In that case the
                    // deleted-item branch below is never reached.
                    List<TormeVex.Scheduling.AssemblySequence> alAssembly = new List<TormeVex.Scheduling.AssemblySequence>();
                    // The order of lookups decides ItemType. An inventory item makes the line a
                    // Part and skips the rest. Otherwise the assembly, work order and container
                    // lookups run in that order, and each later match overwrites an earlier one.
                    InventoryManager.InventoryItem oInventoryItem = m_oDataAccess.GetInventoryItem(oItemTransfer.ItemMasterID);
                    if (oInventoryItem != null)
                    {
                        oItemTransfer.ItemCode = oInventoryItem.Code;
                        oItemTransfer.ItemDescription = oInventoryItem.Description;
                        oItemTransfer.ItemType = ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.Part;
                    }
                    else
                    {
                        // ItemMasterID is passed quoted, as a list of IDs. Only an entry whose ID
                        // matches exactly is used.
                        alAssembly = m_oDataAccess.GetAssembly("'" + oItemTransfer.ItemMasterID.ToString() + "'", LocationTo, true, false, false);
                        if (alAssembly.Count > 0)
                        {
                            // Stops at the first entry whose AssemblySequenceID equals the line's
                            // ID; that entry's SequenceNumber becomes the code.
                            for (int u = 0; u < alAssembly.Count; u++)
                            {
                                if (alAssembly[u].AssemblySequenceID == oItemTransfer.ItemMasterID)
                                {
                                    oItemTransfer.ItemCode = alAssembly[u].SequenceNumber.ToString();
                                    oItemTransfer.ItemDescription = alAssembly[u].AssemblyName;
                                    oItemTransfer.ItemType = ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.Assembly;
                                    break;
                                }
                            }
                        }

                        List<TormeVex.Scheduling.WorkOrder> alworkorder = new List<TormeVex.Scheduling.WorkOrder>();

                        // Runs even after an assembly match, so a work order with the same ID
                        // replaces the assembly's code, description and type. A null result is
                        // tolerated here.
                        alworkorder = m_oDataAccess.GetWorkorder("'" + oItemTransfer.ItemMasterID.ToString() + "'", LocationTo, true, false, false);
                        if (alworkorder != null && alworkorder.Count > 0)
                        {
                            for (int u = 0; u < alworkorder.Count; u++)
                            {
                                if (alworkorder[u].WorkOrderID == oItemTransfer.ItemMasterID)
                                {
                                    oItemTransfer.ItemCode = alworkorder[u].WorkOrderNumber;
                                    oItemTransfer.ItemDescription = alworkorder[u].Description;
                                    oItemTransfer.ItemType = ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.WorkOrder;
                                    break;

                                }
                            }
                        }

                        // A container lookup that succeeds overrides any assembly or work order
                        // match found above, because it runs last.
                        ZALDETIA.InventoryManager.Container oContainer = m_oDataAccess.GetContainer(oItemTransfer.ItemMasterID);
                        if (oContainer != null)
                        {
                            oItemTransfer.ItemCode = oContainer.ContainerCode;
                            oItemTransfer.ItemDescription = oContainer.Description;
                            oItemTransfer.ItemType = ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.Container;
                        }
                        else if (alAssembly.Count <= 0)//------------- Cheked if alAssembly.Count <= 0 because deleted item might be assembly.
                        {
                            // Reached whenever no container matched and the assembly query
                            // returned no rows, whether or not a work order matched above. The
                            // line then takes its code from the CTICODE column and becomes a
                            // Container marked Deleted.
                            oItemTransfer.ItemCode = ItemTransferDatarow["CTICODE"].ToString();
                            oItemTransfer.ItemDescription = "Deleted";
                            oItemTransfer.ItemType = ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.Container;
                        }
                        // Check whether the item code is empty
                        if (oItemTransfer.ItemCode == "")
                        {
                            // Only an empty string triggers this. A code that was never set by any
                            // branch is left as it is.
                            oItemTransfer.ItemCode = "-----";
                            oItemTransfer.ItemDescription = "Deleted";
                        }
                    }
                    // Every row becomes a line, whichever lookup matched or none.
                    m_alItemTransfer.Add(oItemTransfer);
                }
            }
        }

        /// <summary>
        /// Converts an InventoryTransfer to InventoryTransferData.
        /// </summary>
        /// <param name="inventoryTransfer"></param>
        /// <param name="newStatus"></param>
        /// <returns></returns>
        private InventoryManager.InventoryTransferData ConvertToInventoryTransferData(InventoryTransfer inventoryTransfer, InventoryManager.InventoryTransferStatus newStatus)
        {
            // Status comes from newStatus, not m_enuStatus, so the saved header carries the
            // requested status while this object holds the old one until Save updates it.
            var data = new InventoryManager.InventoryTransferData
            {
                InventoryTransferID = inventoryTransfer.m_iInventoryTransferID,
                InventoryTransferNumber = inventoryTransfer.m_iInventoryTransferNumber,
                Status = newStatus,
                DateCreated = inventoryTransfer.m_dtDateCreated,
                Description = inventoryTransfer.m_sDescription,
                BranchFrom = inventoryTransfer.m_iBranchFrom,
                BranchTo = inventoryTransfer.m_iBranchTo,
                LocationFrom = inventoryTransfer.m_iLocationFrom,
                LocationTo = inventoryTransfer.m_iLocationTo,
                Container = inventoryTransfer.m_iContainer,
                ItemTransfer = inventoryTransfer.m_alItemTransfer.ConvertAll(x => ConvertToItemTransferData(x)).ToList(),
                IsContainerFrom = inventoryTransfer.m_bIsContainerFrom,
                IsContainerTo = inventoryTransfer.m_bIsContainerTo,
                ContainerCodeFrom = inventoryTransfer.s_ContainerCodeFrom,
                ContainerCodeTo = inventoryTransfer.s_ContainerCodeTo,
                SubLocationFrom = inventoryTransfer.SubLocationFrom,
                SubLocationTo = inventoryTransfer.SubLocationTo
            };

            // The header's item list is built from the argument's lines, while Save writes the
            // lines of this object one by one.
            return data;
        }

        private InventoryManager.ItemTransferData ConvertToItemTransferData(ItemTransfer itemTransfer)
        {
            // Unlike the view below, this record carries no LocationName, lot-control flag or
            // deleted flag. Save decides on deletion from the ItemTransfer itself.
            var record = new InventoryManager.ItemTransferData
            {
                ItemMasterID = itemTransfer.ItemMasterID,
                ItemCode = itemTransfer.ItemCode,
                ItemDescription = itemTransfer.ItemDescription,
                Quantity = itemTransfer.Quantity,
                Notes = itemTransfer.Notes,
                AvailableQty = itemTransfer.AvailableQty,
                OnHandQty = itemTransfer.OnHandQty,
                ItemType = itemTransfer.ItemType,
                PurchaseLotID = itemTransfer.PurchaseLotID,
                UnitID = itemTransfer.UnitID,
                ConversionFactor=itemTransfer.ConversionFactor
            };
            return record;
        }

        /// <summary>
        /// Converts an ItemTransfer to ItemTransferView
        /// </summary>
        /// <param name="ItemTransfer"></param>
        /// <returns></returns>
        private InventoryManager.ItemTransferView ConvertToItemTransferView(ItemTransfer ItemTransfer)
        {
            // The view adds LocationName, ItemIsLotControlled and IsDeleted, and it is what
            // TransferPart receives for part lines.
            var record = new InventoryManager.ItemTransferView
            {
                ItemMasterID = ItemTransfer.ItemMasterID,
                ItemCode = ItemTransfer.ItemCode,
                ItemDescription = ItemTransfer.ItemDescription,
                Quantity = ItemTransfer.Quantity,
                Notes = ItemTransfer.Notes,
                AvailableQty = ItemTransfer.AvailableQty,
                OnHandQty = ItemTransfer.OnHandQty,
                ItemType = ItemTransfer.ItemType,
                PurchaseLotID = ItemTransfer.PurchaseLotID,
                UnitID = ItemTransfer.UnitID,
                LocationName = ItemTransfer.LocationName,
                ItemIsLotControlled = ItemTransfer.ItemIsLotControlled,
                IsDeleted = ItemTransfer.IsDeleted,
                ConversionFactor = ItemTransfer.ConversionFactor
            };
            return record;
        }



        /// <summary>
        /// Assigns a new transfer number only when none is set yet, which needs a database call.
        /// </summary>
        public void Initialize(BaseDataAccess DataAccess)
        {

            // The data access must be stored before the number lookup, which goes through it. A
            // number already set, for example by the number-only constructor, is kept and no new
            // one is requested.
            m_oDataAccess = DataAccess;
            //Would be zero if we are creating one from scratch, as it doesn't exist in the database yet.
            if (m_iInventoryTransferNumber == 0)
            {
                m_iInventoryTransferNumber = this.GetNextInventoryTransferNumber();
            }
        }

        /// <summary>
        /// A TransferNumber of 0 requests a new number. Any other value is used as given.
        /// </summary>
        public void Initialize(BaseDataAccess DataAccess, int TransferNumber)
        {
            // Unlike the one-argument overload, a nonzero TransferNumber replaces any number this
            // object already holds.
            m_oDataAccess = DataAccess;
            //Would be zero if we are creating one from scratch, as it doesn't exist in the database yet.
            if (TransferNumber == 0)
            {
                m_iInventoryTransferNumber =
                    this.GetNextInventoryTransferNumber();
            }
            else
            {
                m_iInventoryTransferNumber = TransferNumber;
            }
        }

        /// <summary>
        /// Does nothing unless exactly one header row is returned. A missing or duplicated ID
        /// leaves the object as it was.
        /// </summary>
        public void LoadInventoryTransfer(BaseDataAccess DataAccess, int inventoryTransferID)
        {
            m_oDataAccess = DataAccess;
            DataTable dt = m_oDataAccess.GetInventoryTransfer(inventoryTransferID);         
            if (dt.Rows.Count == 1)
            {
                DataRow oDR = dt.Rows[0];
                // LoadDetail also rebuilds the lines, so this one call brings both the header and
                // the lines in line with the database.
                this.LoadDetail(oDR);
            }
        }

        /// <summary>
        /// Sets only the number. The item list stays null and data access is unset until Initialize
        /// or LoadInventoryTransfer runs.
        /// </summary>
        public InventoryTransfer(int inventoryTransferNumber)
        {
            m_iInventoryTransferNumber = inventoryTransferNumber;
        }


        /// <summary>
        /// Saves the header with the new status, then each line. Part lines go through
        /// TransferPart, and other lines adjust container quantities for the status transition. The
        /// old status must be captured before it is overwritten, because every branch below keys on
        /// it.
        /// </summary>
        public void Save(InventoryTransfer inventoryTransfer, InventoryManager.InventoryTransferStatus status)
        {
            // The header record is built from the argument, stamped with the requested status and
            // saved before any line, because each line is saved under its ID.
            InventoryManager.InventoryTransferData inventoryTransferDataRecord = ConvertToInventoryTransferData(inventoryTransfer, status);
            m_oDataAccess.SaveInventoryTransfer(inventoryTransferDataRecord);
            // Copies back the ID assigned by the database, so the line saves use the saved
            // header's ID.
            inventoryTransfer.InventoryTransferID = inventoryTransferDataRecord.InventoryTransferID;
            InventoryManager.InventoryTransferStatus oldStatus = this.m_enuStatus;
            // After this, m_enuStatus equals status whether or not it changed, so the check
            // against New further down tests the requested status.
            if (oldStatus != status)
            {
                m_enuStatus = status;
            }

            // Iterates this object's own lines, not those of the inventoryTransfer argument.
            for (int i = 0; i < m_alItemTransfer.Count; i++)
            {
                ItemTransfer itemTransfer = m_alItemTransfer[i];
                InventoryManager.ItemTransferData itemTransferDataRecord = ConvertToItemTransferData(itemTransfer);

                //If it is deleted, then we want to delete it from the database
                if (itemTransfer.IsDeleted)
                {
                    // A deleted line is not skipped: it still goes on to the TransferPart call or
                    // the container logic below.
                    m_oDataAccess.DeleteItemTransfer(inventoryTransferDataRecord.InventoryTransferID, itemTransferDataRecord);
                }
                else
                {
                    m_oDataAccess.SaveItemTransfer(inventoryTransferDataRecord.InventoryTransferID, itemTransferDataRecord);
                }

                // Parts are passed the old status so the data layer can decide how stock moves.
                // Other item types are left alone while still Building.
                if (itemTransfer.ItemType == ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.Part)
                {
                    // The part view is built from the line as it stands, so TransferPart also sees
                    // IsDeleted and LocationName.
                    var ItemTransferView = ConvertToItemTransferView(itemTransfer);
                    m_oDataAccess.TransferPart(
                         ItemTransferView,
                         inventoryTransferDataRecord,
                        oldStatus);
                }
                else if (m_enuStatus != InventoryManager.InventoryTransferStatus.New)
                {

                    List<InventoryManager.ItemContainer> oInventoryItemsold = new List<InventoryManager.ItemContainer>();
                    List<InventoryManager.ItemContainer> oInventoryItemsnew = new List<InventoryManager.ItemContainer>();



                    // Non-part lines move stock only when the requested status is not New. Both
                    // lists are fetched from the source separately; the first only serves the
                    // emptiness check, and the second holds the rows that are edited.
                    oInventoryItemsold = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationFrom);

                    oInventoryItemsnew = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationFrom);


                    // If the source has no rows at all, no transition changes any container, not
                    // even Transfered to Received, which only touches the target. Any other pair,
                    // such as New to Cancelled, falls through every branch and moves nothing.
                    if (oInventoryItemsold.Count > 0)
                    {
                        // Building to Sent takes the quantity out of the source container only.
                        // Nothing is added to the target yet.
                        if (oldStatus == ZALDETIA.InventoryManager.InventoryTransferStatus.New && inventoryTransferDataRecord.Status == ZALDETIA.InventoryManager.InventoryTransferStatus.Transfered)
                        {
                            // Every matching row is reduced, with no break, so duplicate rows for
                            // one item each lose the full Quantity. For example, QtyOnHand 10 and
                            // Quantity 3 leave 7.
                            foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                            {
                                if (icItem.ItemID == itemTransfer.ItemMasterID)
                                {
                                    icItem.QtyOnHand -= itemTransfer.Quantity;
                                    m_oDataAccess.UpdateAddContainerToItems(icItem);
                                }
                            }

                        }

                        else if (oldStatus == ZALDETIA.InventoryManager.InventoryTransferStatus.New
                        && status == ZALDETIA.InventoryManager.InventoryTransferStatus.Received)
                        {
                            // Going from New straight to Received does both halves in one save:
                            // the source rows are reduced as for Transfered, then the target is
                            // credited.
                            foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                            {
                                if (icItem.ItemID == itemTransfer.ItemMasterID)
                                {
                                    icItem.QtyOnHand -= itemTransfer.Quantity;
                                    m_oDataAccess.UpdateAddContainerToItems(icItem);

                                }
                            }
                            //This code is specifically for container being used a transfer target but wasn't a transfer source.
                            oInventoryItemsold.Clear();
                            oInventoryItemsnew.Clear();
                            // Reloads the target container so the received quantity can be added
                            // to it.
                            oInventoryItemsold = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationTo);
                            oInventoryItemsnew = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationTo);
                            {
                                bool isFound = false;
                                foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                                {
                                    if (icItem.ItemID == itemTransfer.ItemMasterID)
                                    {
                                        // The first matching target row gets the full Quantity,
                                        // and the search stops, unlike the source loops, which
                                        // touch every match.
                                        icItem.QtyOnHand += itemTransfer.Quantity;
                                        m_oDataAccess.UpdateAddContainerToItems(icItem);
                                        isFound = true;
                                        break;
                                    }
                                }

                                // A target with no row for this item gets one only when
                                // IsContainerTo is set. Otherwise the reload finds nothing and no
                                // quantity is added to the target.
                                if (!isFound)
                                {
                                    if (!isFound && inventoryTransferDataRecord.IsContainerTo)
                                    {
                                        if (!inventoryTransferDataRecord.IsContainerFrom)
                                        {
                                            // Creates the missing target row with quantity 1 and
                                            // the source as its origin. The follow-up adds
                                            // Quantity - 1, so the total equals Quantity: for
                                            // example, 5 becomes 1 + 4.
                                            m_oDataAccess.SaveContainerToItem(itemTransfer.ItemMasterID, inventoryTransferDataRecord.LocationTo, itemTransfer.ItemType, 1, inventoryTransferDataRecord.LocationFrom);
                                        }
                                        else
                                        {
                                            // With IsContainerFrom set, the recorded origin is the
                                            // container found by the line's LocationName instead
                                            // of LocationFrom.
                                            m_oDataAccess.SaveContainerToItem(itemTransfer.ItemMasterID, inventoryTransferDataRecord.LocationTo, itemTransfer.ItemType, 1, m_oDataAccess.GetLocationOrContainer(itemTransfer.LocationName, true, false));
                                        }
                                    }
                                    oInventoryItemsnew.Clear();
                                    // Reloaded so that the row just created, holding 1, can be
                                    // found and topped up.
                                    oInventoryItemsnew = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationTo);

                                    foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                                    {
                                        if (icItem.ItemID == itemTransfer.ItemMasterID)
                                        {
                                            if (!isFound)
                                            {
                                                // isFound is always false in this loop, so only the
                                                // Quantity - 1 branch runs.
                                                icItem.QtyOnHand += itemTransfer.Quantity - 1;
                                            }
                                            else
                                            {
                                                icItem.QtyOnHand += itemTransfer.Quantity;
                                            }
                                            m_oDataAccess.UpdateAddContainerToItems(icItem);
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        // Transfer from Sent to Closed
                        else if (oldStatus == ZALDETIA.InventoryManager.InventoryTransferStatus.Transfered
                        && status == ZALDETIA.InventoryManager.InventoryTransferStatus.Received)
                        {
                            // Sent to Closed: the source was already reduced when sent, so only
                            // the target is credited.
                            oInventoryItemsnew = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationTo);
                            // Only the first matching target row is credited. The source loops, by
                            // contrast, change every match.
                            bool isFound = false;
                            foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                            {
                                if (icItem.ItemID == itemTransfer.ItemMasterID)
                                {
                                    icItem.QtyOnHand += itemTransfer.Quantity;
                                    m_oDataAccess.UpdateAddContainerToItems(icItem);
                                    isFound = true;
                                    break;
                                }
                            }

                            // Same creation rule as in the New to Received branch: a row is
                            // created only with IsContainerTo, and its origin comes from
                            // LocationFrom or from LocationName.
                            if (!isFound)
                            {
                                if (!isFound && inventoryTransferDataRecord.IsContainerTo)
                                {
                                    if (!inventoryTransferDataRecord.IsContainerFrom)
                                    {
                                        m_oDataAccess.SaveContainerToItem(itemTransfer.ItemMasterID, inventoryTransferDataRecord.LocationTo, itemTransfer.ItemType, 1, inventoryTransferDataRecord.LocationFrom);
                                    }
                                    else
                                    {
                                        m_oDataAccess.SaveContainerToItem(itemTransfer.ItemMasterID, inventoryTransferDataRecord.LocationTo, itemTransfer.ItemType, 1, m_oDataAccess.GetLocationOrContainer(itemTransfer.LocationName, true, false));
                                    }
                                }
                                oInventoryItemsnew.Clear();
                                oInventoryItemsnew = m_oDataAccess.GetAllItemsForContainer(inventoryTransferDataRecord.LocationTo);

                                foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                                {
                                    if (icItem.ItemID == itemTransfer.ItemMasterID)
                                    {
                                        if (!isFound)
                                        {
                                            // The total still equals Quantity for any value. For
                                            // example, 2.5 gives 1 + 1.5, and 0.5 gives 1 plus
                                            // -0.5.
                                            icItem.QtyOnHand += itemTransfer.Quantity - 1;
                                        }
                                        else
                                        {
                                            icItem.QtyOnHand += itemTransfer.Quantity;
                                        }
                                        m_oDataAccess.UpdateAddContainerToItems(icItem);
                                        break;
                                    }
                                }
                            }
                        }
                        else if (oldStatus == ZALDETIA.InventoryManager.InventoryTransferStatus.Transfered
                        && status == ZALDETIA.InventoryManager.InventoryTransferStatus.Cancelled)
                        {
                            // Sent to Canceled returns the sent quantity to the source container.
                            foreach (InventoryManager.ItemContainer icItem in oInventoryItemsnew)
                            {
                                // oInventoryItemsnew still holds the source rows read at the top,
                                // so the credit goes back to LocationFrom, and every matching row
                                // gets the full Quantity.
                                if (icItem.ItemID == itemTransfer.ItemMasterID)
                                {
                                    icItem.QtyOnHand += itemTransfer.Quantity;
                                    m_oDataAccess.UpdateAddContainerToItems(icItem);
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
