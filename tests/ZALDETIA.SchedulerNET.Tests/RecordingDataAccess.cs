/*
 * Implements the data access calls the tests drive as overrides over public fields. Read calls
 * return whatever list, table or object a test has put in a field. Write calls append a short
 * readable line to Writes, add to a tracking collection, or, for inventory count procedures, add
 * to CountSaves. Since tests compare the Writes lines exactly, their wording and the order of
 * calls are part of each test's expectations. Several lookups index dictionaries directly, so a
 * test must fill the matching key before the code under test asks for it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using TormeVex.Security;
using System.Data;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>Stands in for the scheduler database: keeps what the code writes and returns the rows a test gives.</summary>
    public class RecordingDataAccess : BaseDataAccess
    {
        /// <summary>
        /// Readable lines in call order; tests compare these exactly.
        /// </summary>
        public List<string> Writes = new List<string>();
        /// <summary>
        /// Returned as is by GetAssemblySeqIDsForMachineAndBatch, whatever batch, machine or view
        /// is asked for.
        /// </summary>
        public List<int> SequenceIDs = new List<int>();
        public DataTable SawParts;
        public List<PartOptimization> Optimizations = new List<PartOptimization>();
        public Dictionary<int, string> CutLengths = new Dictionary<int, string>();
        public List<Part> BatchParts = new List<Part>();

        /// <summary>A data access initialized with a configuration read from an encrypted file holding the given settings.</summary>
        public static RecordingDataAccess Configured(string settings)
        {
            // A fresh folder under the temp path keeps test runs from sharing a configuration
            // file.
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The settings are placed verbatim as attributes of the config element, so they
                // must be written as name="value" pairs; an empty string gives a config element
                // with no attributes.
                new Encryption().Encrypt("<scheduler><config " + settings + " /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                RecordingDataAccess data = new RecordingDataAccess();
                data.Initialize("", "", "", Guid.Empty, new SchedulerConfiguration(folder, ""), null, "");
                return data;
            }
            finally
            {
                // The folder is removed once Initialize returns, or when encryption or
                // initialization throws, so the file cannot be read after this method ends.
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// Line items that count as split: UpdateSplitFlag adds to this set and IsWorkOrderSplit
        /// reads it.
        /// </summary>
        public HashSet<Guid> SplitLineItems = new HashSet<Guid>();
        /// <summary>
        /// Split lists by line item, used by IsWorkOrderSplitExist, GetWorkOrderIDs and
        /// GetSplitWorkOrdersForTracking; the last two index it directly.
        /// </summary>
        public Dictionary<Guid, WorkOrderInfoList> StoredSplits = new Dictionary<Guid, WorkOrderInfoList>();
        /// <summary>
        /// Released run names by line item; a line item that is missing reads as "None".
        /// </summary>
        public Dictionary<Guid, string> ReleasedRuns = new Dictionary<Guid, string>();
        /// <summary>
        /// Line items whose work orders GetWorkOrdersWithChangedShipDate reports as changed.
        /// </summary>
        public HashSet<Guid> ChangedShipDates = new HashSet<Guid>();

        public TormeVex.ShippingMethodList ShippingMethods = new TormeVex.ShippingMethodList();

        public override TormeVex.ShippingMethodList GetShippingMethods() { return ShippingMethods; }

        public override bool IsItemMTO(Guid LineItemID) { return false; }

        public override System.Collections.ArrayList GetAllActiveReportsForReportTypeAndAllSubreports(SchedulerActiveReportTypes Type) { return new System.Collections.ArrayList(); }

        public override bool IsWorkOrderSplit(Guid LineItemID) { return SplitLineItems.Contains(LineItemID); }

        public override bool IsWorkOrderSplitExist(Guid LineItemID) { return StoredSplits.ContainsKey(LineItemID); }

        /// <summary>
        /// The flag is recorded, and the line item is added to SplitLineItems whatever the flag's
        /// value, so IsWorkOrderSplit answers true for it afterwards.
        /// </summary>
        public override void UpdateSplitFlag(Guid LineItemID, bool SplitFlag)
        {
            Writes.Add("split flag " + SplitFlag);
            SplitLineItems.Add(LineItemID);
        }

        public override void AddSplitWorkOrder(WorkOrder Order, bool Tracking)
        {
            Writes.Add("split " + Order.WorkOrderID + " " + Order.WorkOrderNumber + " qty " + Order.WorkOrderQty);
        }

        /// <summary>
        /// Throws KeyNotFoundException unless the test has stored a split list for the line item.
        /// </summary>
        public override WorkOrderInfoList GetWorkOrderIDs(Guid LineItemID) { return StoredSplits[LineItemID]; }

        /// <summary>
        /// GetBOMForLineItem answers an empty string. SplitWorkOrders records its sixth parameter
        /// and returns 9. Any other procedure goes to the base class.
        /// </summary>
        protected override object Scalar(string procedure, params object[] parameters)
        {
            if (procedure == "GetBOMForLineItem")
                return "";
            if (procedure != "SplitWorkOrders")
                return base.Scalar(procedure, parameters);
            Writes.Add("split into " + parameters[5]);
            return 9;
        }

        public override WorkOrderList GetSplitWorkOrdersForTracking(Guid LineItemID) { return new WorkOrderList(StoredSplits[LineItemID]); }

        public override string GetReleasedProductionRunForLineItem(Guid LineItemID)
        {
            return ReleasedRuns.ContainsKey(LineItemID) ? ReleasedRuns[LineItemID] : "None";
        }

        public override void RemoveWorkOrderFromProductionRunByName(WorkOrder Order, string ProductionRunName)
        {
            Writes.Add(Order.WorkOrderNumber + " off " + ProductionRunName);
        }

        public override void UpdateScheduledStatus(WorkOrder Order, ScheduledStatus OldStatus, ScheduledStatus NewStatus)
        {
            Writes.Add(Order.WorkOrderNumber + " " + OldStatus + " to " + NewStatus);
        }

        /// <summary>
        /// The date and check type are ignored; only work orders whose line item is in
        /// ChangedShipDates are returned, in their original order.
        /// </summary>
        public override WorkOrderList GetWorkOrdersWithChangedShipDate(WorkOrderList WorkOrders, DateTime Date, ShipDateCheckTypes CheckType)
        {
            return new WorkOrderList(WorkOrders.FindAll(o => ChangedShipDates.Contains(o.LineItemID)));
        }

        public override void SendWorkOrdersToShipDateComQueue(WorkOrderList WorkOrders, string Notes)
        {
            WorkOrders.ForEach(o => Writes.Add("notify " + o.WorkOrderNumber));
        }

        /// <summary>
        /// The line starts "ship " for an actual date or "plan ship " otherwise, then gives the
        /// month and day and the comma-joined work order numbers. The slash in the format is the
        /// current culture's date separator.
        /// </summary>
        public override void SetShipDate(WorkOrderList WorkOrders, DateTime Date, bool ActualShipDate, string Notes)
        {
            Writes.Add((ActualShipDate ? "ship " : "plan ship ") + Date.ToString("MM/dd") + " " + string.Join(",", WorkOrders.ConvertAll(o => o.WorkOrderNumber)));
        }

        public override bool IsInClosedShipment(int WorkOrderID) { return false; }

        public override WorkOrderInfoList ScanWorkOrderAsComplete(Guid UserID, Guid MachineID, string WorkOrderNumber, string Location, string SubLocation,
            bool UpdateChildAssemblies, int Status, int SectionsComplete, Guid? QuoteID, int? UpdateQuantity, bool UpdateStatus, bool FromShipping,
            bool FromQueue, string ShipmentNumber, string AssemblyInstanceNumber, string PartSequenceNumber, bool Report, bool FromWorkOrderManager = false)
        {
            // Only the number and the status, cast to ScheduledStatus, are recorded; the empty
            // list returned means no further work orders come back.
            Writes.Add("complete " + WorkOrderNumber + " as " + (ScheduledStatus)Status);
            return new WorkOrderInfoList();
        }

        /// <summary>
        /// One line per sequence, as "ID:Cart/Bin", with the cart written before the bin.
        /// </summary>
        public override void UpdateAssemblyViewItemPMS(List<AssemblySequence> Sequences, string Bin, string Cart)
        {
            foreach (AssemblySequence sequence in Sequences)
                Writes.Add(sequence.AssemblySequenceID + ":" + Cart + "/" + Bin);
        }

        public override List<int> GetAssemblySeqIDsForMachineAndBatch(int BatchID, int MachineID, List<string> ViewData, ViewTypes ViewType)
        {
            return SequenceIDs;
        }

        /// <summary>
        /// Records the sequence ID string as passed and returns SawParts, which is null unless a
        /// test has set it.
        /// </summary>
        public override DataTable GetPartsForAssemblySequenceAndMachineForSturtzSawIntegration(string AssemblySequenceIDs, int MachineID)
        {
            Writes.Add(AssemblySequenceIDs);
            return SawParts;
        }

        public override List<Part> GetAllPartsForMachineAndBatch(int BatchID, int MachineID)
        {
            return BatchParts;
        }

        public override List<PartOptimization> GetAllPartOptimization()
        {
            return Optimizations;
        }

        /// <summary>
        /// Each part gets exactly one CutLength instruction taken from CutLengths, which must hold
        /// the part's ID.
        /// </summary>
        public override List<Instruction> GetAllPartInstructions(int PartID)
        {
            return new List<Instruction> { new Instruction { Name = "CutLength", Value = CutLengths[PartID] } };
        }

        public DataTable InventoryCounts;

        public override DataTable GetInventoryCounts(bool IncludeClosed, bool IncludeConfirmed) { return InventoryCounts; }

        public TormeVex.Invoicing.Invoice Invoice;

        /// <summary>
        /// Always a one-invoice list holding Invoice, even when Invoice is null.
        /// </summary>
        public override TormeVex.Invoicing.InvoiceList GetInvoicesForSalesOrder(Guid QuoteID) { return new TormeVex.Invoicing.InvoiceList { Invoice }; }

        public override TormeVex.Invoicing.Invoice GetFullInvoice(Guid InvoiceID) { return Invoice; }

        public override bool ServiceOrderLineInvoiceable(TormeVex.Invoicing.LIOrder Line, TormeVex.Invoicing.Invoice Invoice) { return false; }

        public override int GetNumberOfUninvoicedWorkOrders(string QuoteID) { return 0; }

        public override void ClearInvoiceSummary() { }

        public DataTable DiscountTemplates;

        public override DataTable GetVendorDiscountTemplates() { return DiscountTemplates; }

        /// <summary>
        /// Records each row that is not Unchanged as "template" plus its name, adding " deleted"
        /// when IsDeleted is true. Rows left alone since the last AcceptChanges produce nothing.
        /// </summary>
        public override void SaveVendorDiscountTemplates(DataTable Templates)
        {
            foreach (DataRow row in Templates.Rows)
                if (row.RowState != DataRowState.Unchanged)
                    Writes.Add("template " + row["Name"] + (Convert.ToBoolean(row["IsDeleted"]) ? " deleted" : ""));
        }

        public SaveInvoiceResult SaveAnswer;

        public override TormeVex.Invoicing.Invoice CreateNewCreditInvoiceForClient(Guid ClientID, string SalesOrder) { return Invoice; }

        public override bool CheckDuplicateInvoiceNumber(string InvoiceNumber) { return false; }

        public override string CheckInvoiceIntegrationStatus(TormeVex.Invoicing.Invoice Invoice) { return string.Empty; }

        /// <summary>
        /// The save outcome is whatever the test put in SaveAnswer; nothing is stored.
        /// </summary>
        public override void SaveInvoice(TormeVex.Invoicing.Invoice Invoice, out SaveInvoiceResult Result, bool CheckNewerInvoice) { Result = SaveAnswer; }

        public override void AddInvoiceToSummary(TormeVex.Invoicing.Invoice Invoice) { Writes.Add("summary " + Invoice.InvoiceNumber); }

        public DataTable CountParts, CountTags, Units;

        public override DataTable GetInventoryCountParts(int InventoryCountID, bool OnlyCounted) { return CountParts; }

        public override DataTable GetInventoryCountPartsTags(int InventoryCountID) { return CountTags; }

        public override DataTable GetUomInformationForItem(int ItemMasterID) { return Units; }

        public override DataTable GetUomInformationForItems(List<int> ItemMasterIDs) { return null; }

        /// <summary>
        /// A single branch, ID 2, named Main.
        /// </summary>
        public override DataTable GetBranches()
        {
            DataTable branches = new DataTable();
            branches.Columns.Add("BranchID", typeof(int));
            branches.Columns.Add("Name");
            branches.Rows.Add(2, "Main");
            return branches;
        }

        /// <summary>The inventory count saves (SaveInventoryCount, ...Part, ...PartTag, DeleteInventoryCountPart), each procedure with its parameters by name.</summary>
        public List<Tuple<string, Dictionary<string, object>>> CountSaves = new List<Tuple<string, Dictionary<string, object>>>();

        /// <summary>
        /// Inventory count saves and deletes are captured here; every other procedure goes to the
        /// base class.
        /// </summary>
        protected override int Execute(string procedure, params object[] parameters)
        {
            if (!procedure.StartsWith("SaveInventoryCount") && !procedure.StartsWith("DeleteInventoryCount"))
                return base.Execute(procedure, parameters);
            Dictionary<string, object> values = new Dictionary<string, object>();
            // Parameters are read as alternating names and values, so ("@A", 1, "@B", 2) gives
            // @A=1 and @B=2. A trailing name with no value is skipped, and a repeated name keeps
            // its last value.
            for (int i = 0; i + 1 < parameters.Length; i += 2)
                values[(string)parameters[i]] = parameters[i + 1];
            CountSaves.Add(Tuple.Create(procedure, values));
            return 1;
        }

        public List<ZALDETIA.InventoryManager.ITransaction> Journal = new List<ZALDETIA.InventoryManager.ITransaction>();

        /// <summary>
        /// The paging ref values are left as passed; only the item and document types are recorded
        /// before Journal is returned.
        /// </summary>
        public override List<ZALDETIA.InventoryManager.ITransaction> GetAllJournalEntries(int ItemID, int BranchID, List<int> DocTypes, System.Collections.Hashtable Filter, int PageSize,
            ref int PageNumLoaded, int CurrentPage, DataSet Cache, ref bool HasPrevious, ref bool HasNext, string DocumentNumber,
            string Reason, string SubLocation, string UserName, string LotNumber, int LocationFilter)
        {
            Writes.Add("journal of item " + ItemID + " types " + string.Join(",", DocTypes));
            return Journal;
        }

        public override ZALDETIA.InventoryManager.InventoryItem GetInventoryItem(int ItemMasterID) { return null; }

        public List<ZALDETIA.InventoryManager.VarianceType> Reasons = new List<ZALDETIA.InventoryManager.VarianceType>();
        public Dictionary<string, ZALDETIA.InventoryManager.InventoryItem> Items = new Dictionary<string, ZALDETIA.InventoryManager.InventoryItem>();

        public override List<ZALDETIA.InventoryManager.VarianceType> GetAllReason() { return Reasons; }

        /// <summary>
        /// Unknown codes return null instead of throwing.
        /// </summary>
        public override ZALDETIA.InventoryManager.InventoryItem GetInventoryItemByCode(string Code) { return Items.ContainsKey(Code) ? Items[Code] : null; }

        public override List<SubLocation> GetSubLocationsSorted(int LocationID) { return new List<SubLocation>(); }

        /// <summary>
        /// Gives one line with the item ID, branch ID, amount, adjust type, reason name and reason
        /// ID in parentheses, with " scrap" appended when AdjustScrap is set.
        /// </summary>
        public override void AdjustInventory(double AdjustBy, ZALDETIA.InventoryManager.QuantityAdjustType AdjustType, ZALDETIA.InventoryManager.ItemLocation Location,
            bool IsLotControlled, int LotID, bool AdjustScrap, DateTime StartDate, string ReasonName, int ReasonID, ZALDETIA.InventoryManager.UpdateSubLocationInfo SubLocationInfo)
        {
            Writes.Add("adjust item " + Location.ItemMasterID + " at " + Location.BranchID + " by " + AdjustBy + " " + AdjustType + " for " + ReasonName + " (" + ReasonID + ")" + (AdjustScrap ? " scrap" : ""));
        }

        public Dictionary<int, List<ZALDETIA.InventoryManager.ItemContainer>> ContainerItems = new Dictionary<int, List<ZALDETIA.InventoryManager.ItemContainer>>();

        /// <summary>
        /// Indexed directly, so the container must already be in ContainerItems.
        /// </summary>
        public override List<ZALDETIA.InventoryManager.ItemContainer> GetAllItemsForContainer(int ContainerID) { return ContainerItems[ContainerID]; }

        public override void SaveInventoryTransfer(ZALDETIA.InventoryManager.InventoryTransferData Transfer) { }

        public override void SaveItemTransfer(int InventoryTransferID, ZALDETIA.InventoryManager.ItemTransferData Item) { }

        public override void UpdateAddContainerToItems(ZALDETIA.InventoryManager.ItemContainer Item)
        {
            Writes.Add("container " + Item.ContainerID + " holds " + Item.QtyOnHand + " of item " + Item.ItemID);
        }

        public List<ZALDETIA.InventoryManager.VendorSearchView> Vendors = new List<ZALDETIA.InventoryManager.VendorSearchView>();

        /// <summary>
        /// Records the searched name and returns Vendors without filtering it.
        /// </summary>
        public override List<ZALDETIA.InventoryManager.VendorSearchView> SearchVendor(ZALDETIA.InventoryManager.VendorSearchData Search)
        {
            Writes.Add("vendors named " + Search.Name);
            return Vendors;
        }
    }
}
