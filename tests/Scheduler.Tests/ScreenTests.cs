/*
 * Drives the main scheduler window's screens end to end against a fake data layer. ScreenData
 * overrides BaseDataAccess reads to return the rows a test seeds into its public fields, and turns
 * each write into one readable line in Writes, so assertions can compare exact strings in call
 * order. Each ScreenTests instance gets its own temporary folder, encrypted config, data object
 * and shown FormScheduler, and Dispose removes them. A test opens a screen by its path string
 * through OpenScreen, drives it with simulated key presses, clicks and dialog answers, then checks
 * both the controls and the recorded writes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using MindFusion.Scheduling.WinForms;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>Stands in for the scheduler database: answers the screens' calls with the rows a test gives and keeps what they write.</summary>
    public partial class ScreenData : BaseDataAccess
    {
        /// <summary>
        /// Excluded days keyed by date; each list holds the schedule IDs that day is excluded for,
        /// and an empty list is a separate case that the calendar test expects drawn in its own
        /// colour.
        /// </summary>
        public Dictionary<DateTime, List<int>> ScheduleExclusions = new Dictionary<DateTime, List<int>>();
        /// <summary>
        /// Counts calls to GetExclusionDatesForMasterSchedules, so a test can check how often the
        /// calendar rereads its month.
        /// </summary>
        public int ScheduleExclusionReads;
        /// <summary>
        /// Every logging override appends one line here in call order; tests compare the whole
        /// list, so an extra, missing or reordered write fails them.
        /// </summary>
        public List<string> Writes = new List<string>();
        /// <summary>
        /// Built with Table, so every column is untyped and holds text; the complete-queue test
        /// stores flags such as "true" and "0" as strings.
        /// </summary>
        public DataTable CompleteQueue = Table("WorkOrderNumber", "ShipmentNumber", "QuoteNumber", "AssemblyInstanceNumber", "PartSequenceNumber",
            "UpdateChildAssemblies", "Report", "DateScanned", "HasErrors", "IndexKey", "LockID", "NumAttempts");

        /// <summary>
        /// Makes one string column per name, in the order given; rows added later with Rows.Add
        /// take their values by position in that order.
        /// </summary>
        public static DataTable Table(params string[] columns)
        {
            DataTable table = new DataTable();
            foreach (string column in columns)
                table.Columns.Add(column);
            return table;
        }

        /// <summary>
        /// Two fixed schedules, IDs 3 and 7, in this order; the calendar test picks schedule 7 by
        /// its position in the screen's list.
        /// </summary>
        public override List<MasterSchedule> GetMasterSchedules()
        {
            return new List<MasterSchedule> { new MasterSchedule { ScheduleID = 3, Name = "Doors" }, new MasterSchedule { ScheduleID = 7, Name = "Windows" } };
        }

        public override Dictionary<DateTime, List<int>> GetExclusionDatesForMasterSchedules(DateTime StartDate, DateTime EndDate)
        {
            // Counts the read first, then keeps only dates from StartDate to EndDate with both
            // ends included; the lists themselves are the seeded instances, not copies.
            ScheduleExclusionReads++;
            return ScheduleExclusions.Where(d => d.Key >= StartDate && d.Key <= EndDate).ToDictionary(d => d.Key, d => d.Value);
        }

        public override List<DateTime> GetExclusionDates(DateTime StartDate, DateTime EndDate)
        {
            return new List<DateTime>();
        }

        public override DataTable GetExclusionDateHistory()
        {
            return Table("Date", "Entry", "UserName");
        }

        public override void UpdateExclusionDates(bool Include, DateTime Date, DateTime StartDate, DateTime EndDate, string Days, Guid UserID, List<int> ScheduleIDs)
        {
            // One line per call: include or exclude, the month/day of both range ends, the Days
            // string exactly as the screen passed it, and the schedule IDs joined by commas;
            // excluding Mondays and Fridays for schedule 7 is recorded as "days 2,6 schedules 7".
            Writes.Add((Include ? "include " : "exclude ") + StartDate.ToString("MM/dd") + "-" + EndDate.ToString("MM/dd") + " days " + Days + " schedules " + string.Join(",", ScheduleIDs));
        }

        public Dictionary<string, PurchaseOrderInfo> PurchaseOrders = new Dictionary<string, PurchaseOrderInfo>();

        public override PurchaseOrderInfo GetPurchaseOrder(string PurchaseOrderNumber, bool IncludePurchasedParts)
        {
            PurchaseOrderInfo order;
            // Returns the seeded order for that number, or null when none was seeded;
            // IncludePurchasedParts is ignored.
            return PurchaseOrders.TryGetValue(PurchaseOrderNumber, out order) ? order : null;
        }

        public List<SubLocation> SubLocations = new List<SubLocation>();

        public override List<SubLocation> GetSubLocationsSorted(int LocationID)
        {
            // Only the sub-locations seeded for that location, in seeding order; none gives an
            // empty list.
            return SubLocations.Where(s => s.LocationID == LocationID).ToList();
        }

        public override DataTable GetScanWorkOrderCompleteQueueInfo()
        {
            return CompleteQueue;
        }

        /// <summary>
        /// DiscountTemplates holds the seeded templates; SavedTemplates collects every row a save
        /// passes on that is not Unchanged, kept by reference.
        /// </summary>
        public DataTable DiscountTemplates = VendorDiscountTable();
        public List<DataRow> SavedTemplates = new List<DataRow>();

        /// <summary>
        /// Unlike Table, the columns are typed, so byte, decimal, DateTime and bool values keep
        /// their types; rows must be added in this column order, with null for an empty value.
        /// </summary>
        public static DataTable VendorDiscountTable()
        {
            DataTable table = new DataTable();
            table.Columns.Add("VendorDiscountTemplateID", typeof(int));
            table.Columns.Add("Name");
            table.Columns.Add("Description");
            table.Columns.Add("DiscountType", typeof(byte));
            table.Columns.Add("Amount", typeof(decimal));
            table.Columns.Add("RateType", typeof(byte));
            table.Columns.Add("PartInstructionForRateType");
            table.Columns.Add("DiscountOrder", typeof(int));
            table.Columns.Add("EffectiveDate", typeof(DateTime));
            table.Columns.Add("ExpirationDate", typeof(DateTime));
            table.Columns.Add("AlwaysApply", typeof(bool));
            table.Columns.Add("CalculateAcrossShipment", typeof(bool));
            table.Columns.Add("IsDeleted", typeof(bool));
            return table;
        }

        public override DataTable GetVendorDiscountTemplates()
        {
            // A copy with its changes accepted, so every seeded row reaches the screen as
            // Unchanged and only rows the screen adds or edits count as changes when it saves; the
            // seeded table itself is never altered.
            DataTable copy = DiscountTemplates.Copy();
            copy.AcceptChanges();
            return copy;
        }

        public override void SaveVendorDiscountTemplates(DataTable Templates)
        {
            // Keeps added, modified and deleted rows alike; the vendor discount test picks the
            // Added one out of this list.
            SavedTemplates.AddRange(Templates.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Unchanged));
        }

        public override DataTable GetScanAssemblyQueueInfo()
        {
            // An empty queue table of text columns; no test seeds it.
            return Table("WorkOrderNumber", "QuoteNumber", "DateScanned", "HasErrors", "IndexKey", "LockID", "NumberOfAttempts");
        }

        public List<InventoryManager.InventoryItem> Items = new List<InventoryManager.InventoryItem>();

        public override InventoryManager.InventoryItem GetInventoryItemByCode(string Code)
        {
            // SingleOrDefault gives null for an unknown code, which the adjustment test expects to
            // end in the "could not be found" message; two items sharing a code would throw.
            return Items.SingleOrDefault(i => i.Code == Code);
        }

        public override InventoryManager.ItemLocationList GetItemLocation(int ItemMasterID)
        {
            // Single throws when no seeded item has that ID, so a screen may only ask for items it
            // has already found by code.
            return Items.Single(i => i.ItemID == ItemMasterID).ItemLocations;
        }

        public override DataTable GetUnitsOfMeasureForItemMaster(int ItemMasterID)
        {
            // Goes through GetUomInformationForItem, so both reads hand the screens the same two
            // units.
            return GetUomInformationForItem(ItemMasterID);
        }

        public override BarCoding.InventoryRequestStackInfo ScanInventoryRequest(string PartCode, double Quantity, int UnitOfMeasureID, int DestinationLocationID,
            int? SubLocationID, bool IsUrgent, ref string Message)
        {
            // The request is logged before the stock check, so refused requests appear in Writes
            // too.
            Writes.Add("request " + Quantity + " of " + PartCode + " in unit " + UnitOfMeasureID + " to " + DestinationLocationID);
            // Any quantity above 100 is refused: Message carries the reason and null is returned;
            // the request test's 500 lands here and its text shows in the status label.
            if (Quantity > 100)
            {
                Message = "Not enough stock to request " + Quantity;
                return null;
            }
            // An accepted request gets requisition ID 55, which the request screen shows as INT55.
            return new BarCoding.InventoryRequestStackInfo { InternalRequisitionID = 55, PartCode = PartCode, Quantity = Quantity };
        }

        public override List<InventoryManager.VarianceType> GetAllReason()
        {
            // A single reason, Damaged with ID 5; the adjustment test's write names it.
            return new List<InventoryManager.VarianceType> { new InventoryManager.VarianceType { VarianceTypeID = 5, VarianceName = "Damaged" } };
        }

        public override InventoryManager.BranchList GetAllLocation(bool ParentBranch, LocationType Type)
        {
            // A single branch, Main with ID 2, whatever parent flag or location type is asked for.
            return new InventoryManager.BranchList { new InventoryManager.Branch { BranchID = 2, BranchName = "Main" } };
        }

        public override void AdjustInventory(double AdjustBy, InventoryManager.QuantityAdjustType AdjustType, InventoryManager.ItemLocation Location, bool IsLotControlled, int LotID,
            bool AdjustScrap, DateTime StartDate, string ReasonName, int ReasonID, InventoryManager.UpdateSubLocationInfo SubLocationInfo)
        {
            // Writes item@branch, the adjust type, the signed amount and the reason name;
            // subtracting 4 arrives as AdjustBy -4.
            Writes.Add("adjust " + Location.ItemMasterID + "@" + Location.BranchID + " " + AdjustType + " by " + AdjustBy + " (" + ReasonName + ")");
        }

        /// <summary>
        /// Untyped columns, so PartCount and DisplayUnitOfMeasureID are stored and returned as
        /// text.
        /// </summary>
        public DataTable CountParts = Table("InventoryCountPartID", "ItemMasterID", "PartCode", "Description", "UnitDrawing", "UsesTags", "PartCount", "DisplayUnitOfMeasureID");

        public override DataTable GetBranchesWithLocationType(LocationType Type)
        {
            DataTable locations = new DataTable();
            locations.Columns.Add("BranchID", typeof(int));
            locations.Columns.Add("Name");
            locations.Columns.Add("IsActive", typeof(bool));
            // One active branch, ID 2, matching the branch GetAllLocation returns.
            locations.Rows.Add(2, "Main", true);
            return locations;
        }

        public override DataTable GetInventoryCounts(bool IncludeClosed, bool IncludeConfirmed)
        {
            DataTable counts = new DataTable();
            counts.Columns.Add("InventoryCountID", typeof(int));
            counts.Columns.Add("Name");
            // One count, ID 9, which the count test's saved line carries.
            counts.Rows.Add(9, "Year end");
            return counts;
        }

        public override DataTable GetInventoryCountPartsByPartCodeAndLocation(int InventoryCountID, string PartCode, int LocationID)
        {
            // Clones the schema only, then imports the rows whose PartCode matches exactly; the
            // count ID and location are ignored.
            DataTable parts = CountParts.Clone();
            foreach (DataRow part in CountParts.Select("PartCode = '" + PartCode + "'"))
                parts.ImportRow(part);
            // No match gives null rather than an empty table; the count test expects the "not
            // found for this count" message then.
            return parts.Rows.Count == 0 ? null : parts;
        }

        public override bool HasAnyInventoryInSubLocation(int ItemMasterID, int BranchID)
        {
            // Always false, so no scan finds stock in a sub-location.
            return false;
        }

        public override bool InventoryCountPartUsesTags(int InventoryCountPartID, bool MasterTag)
        {
            return false;
        }

        /// <summary>
        /// Every item gets the same two units: Each with ID 1 and factor 1, Dozen with ID 12 and
        /// factor 12. A count of 24 in display unit 12 therefore shows as 24 / 12 = 2.
        /// </summary>
        public override DataTable GetUomInformationForItem(int ItemMasterID)
        {
            DataTable units = new DataTable();
            units.Columns.Add("UnitID", typeof(int));
            units.Columns.Add("UnitName");
            units.Columns.Add("ConversionFactor", typeof(decimal));
            units.Columns.Add("ItemMasterID", typeof(int));
            units.Rows.Add(1, "Each", 1m, ItemMasterID);
            units.Rows.Add(12, "Dozen", 12m, ItemMasterID);
            return units;
        }

        /// <summary>
        /// Containers holds each container's record; ContainerOwnQuantity holds only what sits
        /// directly in it, leaving out its child containers.
        /// </summary>
        public Dictionary<int, InventoryManager.ContainerWithQuantity> Containers = new Dictionary<int, InventoryManager.ContainerWithQuantity>();
        public Dictionary<int, double> ContainerOwnQuantity = new Dictionary<int, double>();

        /// <summary>
        /// Fills both dictionaries under the same ID, so a duplicate ID throws from Dictionary.Add.
        /// Tests pass 0 as the parent of a top-level container, and no container is given ID 0.
        /// </summary>
        public void AddContainer(int ID, string Code, int Location, int Parent, double Quantity)
        {
            Containers.Add(ID, new InventoryManager.ContainerWithQuantity { ContainerID = ID, ContainerCode = Code, LocationID = Location, ParentContainerID = Parent, IsActive = true });
            ContainerOwnQuantity.Add(ID, Quantity);
        }

        public override InventoryManager.Container GetContainerByCode(string ContainerCode)
        {
            // Returns a clone typed as Container, so the screen's edits stay off the stored record
            // until SaveContainer copies them back; an unknown code gives null and a duplicate
            // code throws.
            return Containers.Values.Where(c => c.ContainerCode == ContainerCode).Select(c => (InventoryManager.Container)c.Clone()).SingleOrDefault();
        }

        public override int GetLocationOrContainer(string Name, bool IsLocation, bool IncludeInactive)
        {
            // Searches container codes only, whatever IsLocation or IncludeInactive say, and gives
            // 0 when nothing matches.
            return Containers.Values.Where(c => c.ContainerCode == Name).Select(c => c.ContainerID).SingleOrDefault();
        }

        public override InventoryManager.ContainerWithQuantity GetContainer(int ContainerID, bool CalculateTotalQuantityOnHand)
        {
            // An unknown ID gives null rather than throwing.
            if (!Containers.ContainsKey(ContainerID))
                return null;
            // A clone again, so the total set below never touches the stored record.
            InventoryManager.ContainerWithQuantity container = (InventoryManager.ContainerWithQuantity)Containers[ContainerID].Clone();
            // The total is the recursive sum only when asked for; otherwise it is 0.
            container.TotalQtyOnHandOfContainer = CalculateTotalQuantityOnHand ? GetTotalQuantityOnHandOfContainer(ContainerID) : 0;
            return container;
        }

        public override double GetTotalQuantityOnHandOfContainer(int ContainerID)
        {
            // Own quantity plus, recursively, the totals of every container whose parent is this
            // one. PAL1 (own 5) holding BOX1 (own 7) totals 12; once BOX1 moves under CART, PAL1
            // drops to 5 and CART rises from 0 to 7. Parent links must not form a cycle, or this
            // recursion never ends.
            return ContainerOwnQuantity[ContainerID] + Containers.Values.Where(c => c.ParentContainerID == ContainerID).Sum(c => GetTotalQuantityOnHandOfContainer(c.ContainerID));
        }

        public override void SaveContainer(InventoryManager.Container Container)
        {
            // Copies only the parent and the location back; any other change on the passed
            // container is dropped. An unknown ID throws from the indexer.
            Containers[Container.ContainerID].ParentContainerID = Container.ParentContainerID;
            Containers[Container.ContainerID].LocationID = Container.LocationID;
        }

        public override void UpdateContainerItemID(int PreviousParentContainerID, int ContainerID, string ContainerCode, int ParentContainerID)
        {
        }

        public override InventoryManager.Branch GetParentBranchByName(string BranchName, bool IsLocation)
        {
            // Only "East" resolves, to branch 3; any other name gives null, which the branch test
            // expects refused as not existing.
            return BranchName == "East" ? new InventoryManager.Branch { BranchID = 3, BranchName = "East" } : null;
        }

        /// <summary>
        /// Items packed in each container, keyed by container ID; containers without an entry count
        /// as empty.
        /// </summary>
        public Dictionary<int, List<InventoryManager.ItemContainer>> ContainerItems = new Dictionary<int, List<InventoryManager.ItemContainer>>();

        public override List<InventoryManager.ItemContainer> GetAllItemsForContainer(int ContainerID)
        {
            // Returns a new list, so the RemoveAll calls in TransferPart and RemoveItemContainers
            // don't change a list the screen already holds.
            return ContainerItems.ContainsKey(ContainerID) ? new List<InventoryManager.ItemContainer>(ContainerItems[ContainerID]) : new List<InventoryManager.ItemContainer>();
        }

        public override List<int> GetChildContainerIDs(int ContainerID)
        {
            // Every descendant, depth first, each child listed after its own descendants; with
            // PAL1 holding BOX1, asking for PAL1 gives [BOX1's ID] and asking for BOX1 gives an
            // empty list.
            return Containers.Values.Where(c => c.ParentContainerID == ContainerID).SelectMany(c => GetChildContainerIDs(c.ContainerID).Concat(new[] { c.ContainerID })).ToList();
        }

        public override InventoryManager.BranchList GetAllLocation(int ParentBranchID)
        {
            // One child location, Dock with ID 30, under whatever parent is asked for; the unload
            // test sees it picked and used as the transfer target.
            return new InventoryManager.BranchList { new InventoryManager.Branch { BranchID = 30, BranchName = "Dock", ParentBranchID = ParentBranchID } };
        }

        public override int GetNextInventoryTransferNumber()
        {
            // Every transfer gets number 500, which the unload test finds in its transfer and
            // transaction lines.
            return 500;
        }

        public override void SaveInventoryTransfer(InventoryManager.InventoryTransferData Transfer)
        {
            // Sets the ID on the caller's object, as a database insert would hand it back.
            Transfer.InventoryTransferID = 41;
        }

        public override void SaveItemTransfer(int InventoryTransferID, InventoryManager.ItemTransferData Item)
        {
        }

        public override void TransferPart(InventoryManager.ItemTransferView Item, InventoryManager.InventoryTransferData Transfer, InventoryManager.InventoryTransferStatus OldStatus)
        {
            // Logs the transfer number, part, quantity, source container, target location and the
            // status change from OldStatus to the transfer's current status.
            Writes.Add("transfer " + Transfer.InventoryTransferNumber + ": part " + Item.ItemMasterID + " x " + Item.Quantity + " from container " + Transfer.LocationFrom
                + " to location " + Transfer.LocationTo + " (" + OldStatus + "->" + Transfer.Status + ")");
            // Then takes that part out of the source container's items; LocationFrom must be a key
            // of ContainerItems, else the indexer throws.
            ContainerItems[Transfer.LocationFrom].RemoveAll(i => i.ItemID == Item.ItemMasterID && i.ItemType == InventoryManager.ItemTypeInventoryTransfer.Part);
        }

        public override void RemoveItemContainers(List<InventoryManager.ItemContainer> Items, string LocationName)
        {
            // Logs each item, then removes every entry of the same ID and type from its own
            // container's list; each item's ContainerID must have an entry in ContainerItems.
            foreach (InventoryManager.ItemContainer item in Items)
            {
                Writes.Add("unload " + item.ItemType + " " + item.ItemID + " from container " + item.ContainerID + " at " + LocationName);
                ContainerItems[item.ContainerID].RemoveAll(i => i.ItemID == item.ItemID && i.ItemType == item.ItemType);
            }
        }

        public override DateTime GetDateAndTime()
        {
            // The real clock, unlike the fixed GetServerTime below.
            return DateTime.Now;
        }

        public override void SaveContainerTransaction(InventoryManager.ContainerTransaction Transaction)
        {
            // One line per transaction: title, container ID and on-hand quantity before and after;
            // moving BOX1 off PAL1 logs "(BOX1 - Out): 10 12->5".
            Writes.Add(Transaction.Title + ": " + Transaction.ContainerID + " " + Transaction.PrevOnHandQuantity + "->" + Transaction.OnHandQuantity);
        }

        public override void SaveInventoryCountPartsEntriesFromScan(DataTable Parts, int InventoryCountID)
        {
            // One line per part row handed back: the count's ID, the part's row ID, the count and
            // its display unit, all as the screen stored them.
            foreach (DataRow part in Parts.Rows)
                Writes.Add("count " + InventoryCountID + " part " + part["InventoryCountPartID"] + ": " + part["PartCount"] + " in unit " + part["DisplayUnitOfMeasureID"]);
        }

        /// <summary>
        /// FreeOnBoard is handed to the screen as the live list; FreeOnBoardOnOrders lists the IDs
        /// that purchase orders still use.
        /// </summary>
        public List<InventoryManager.FreeOnBoard> FreeOnBoard = new List<InventoryManager.FreeOnBoard>();
        public List<int> FreeOnBoardOnOrders = new List<int>();

        public override List<InventoryManager.FreeOnBoard> GetAllFreeOnBoard()
        {
            return FreeOnBoard;
        }

        public override bool SaveFreeOnBoard(InventoryManager.FreeOnBoard FOB)
        {
            // Logs the ID as passed in, 0 for a new entry, and then sets it to 9, so a newly added
            // entry reaches the list tagged with ID 9.
            Writes.Add("save free on board " + FOB.FOBID + " " + FOB.Name);
            FOB.FOBID = 9;
            return true;
        }

        public override bool IsExistFreeOnBoard(int FOBID)
        {
            // True for an ID in use on orders; the free on board test expects the screen to refuse
            // the delete then and keep the entry.
            return FreeOnBoardOnOrders.Contains(FOBID);
        }

        public override bool DeleteFreeOnBoard(InventoryManager.FreeOnBoard FOB)
        {
            Writes.Add("delete free on board " + FOB.FOBID);
            return true;
        }

        public List<InventoryManager.POShipMethod> ShipMethods = new List<InventoryManager.POShipMethod>();

        public override List<InventoryManager.POShipMethod> GetAllPOShipMethod()
        {
            // The live list, as with free on board.
            return ShipMethods;
        }

        public override bool SavePOShipMethod(InventoryManager.POShipMethod ShipMethod)
        {
            // Logs the ID and the name as saved; an edit keeps the original ID, so renaming Truck
            // logs ID 2.
            Writes.Add("save ship method " + ShipMethod.ShipMethodID + " " + ShipMethod.Name);
            return true;
        }

        public override bool DeletePOShipMethod(InventoryManager.POShipMethod ShipMethod)
        {
            Writes.Add("delete ship method " + ShipMethod.ShipMethodID);
            return true;
        }

        /// <summary>
        /// SalesOrders feeds the search; Invoices is keyed by InvoiceID and feeds both invoice
        /// reads below.
        /// </summary>
        public List<SalesOrder> SalesOrders = new List<SalesOrder>();
        public Dictionary<Guid, TormeVex.Invoicing.Invoice> Invoices = new Dictionary<Guid, TormeVex.Invoicing.Invoice>();

        public override List<SalesOrder> SearchForSalesOrders(SearchSalesOrderFilterType SearchType, string SONumber, string PONumber, string ClientID,
            string ClientName, string BillName, string ShipmentNumber, RetrieveSalesOrderType RetrieveType, DateTime StartShipDate, DateTime EndShipDate,
            SalesOrderBillableType BillableType, bool Tracked)
        {
            // Logs the search type, the number in quotes and the retrieve type as an int, so a
            // test can see how the screen searched.
            Writes.Add("search sales orders " + SearchType + " '" + SONumber + "' retrieve " + (int)RetrieveType);
            // Filters by exact number only, and an empty number returns every order; all other
            // filters are ignored.
            return SalesOrders.FindAll(so => SONumber == "" || so.SalesOrderNumber == SONumber);
        }

        public override void ClearInvoiceSummary()
        {
        }

        public override TormeVex.Invoicing.InvoiceList GetInvoicesForSalesOrder(Guid QuoteID)
        {
            TormeVex.Invoicing.InvoiceList invoices = new TormeVex.Invoicing.InvoiceList();
            // Every seeded invoice for that quote, in dictionary order.
            invoices.AddRange(Invoices.Values.Where(i => i.QuoteID == QuoteID));
            return invoices;
        }

        public override TormeVex.Invoicing.Invoice GetFullInvoice(Guid InvoiceID)
        {
            // The indexer throws KeyNotFoundException for an unknown ID.
            return Invoices[InvoiceID];
        }

        public override bool ServiceOrderLineInvoiceable(TormeVex.Invoicing.LIOrder Line, TormeVex.Invoicing.Invoice Invoice)
        {
            // Always false, so no service order line is billed.
            return false;
        }

        /// <summary>
        /// Clients feeds every client search; SavedInvoices collects every saved invoice by
        /// reference.
        /// </summary>
        public List<TormeVex.ClientInfo> Clients = new List<TormeVex.ClientInfo>();
        public List<TormeVex.Invoicing.Invoice> SavedInvoices = new List<TormeVex.Invoicing.Invoice>();

        public override DataTable GetAllCreditMemoType()
        {
            // One credit memo type, ID "1" named Damage, both as text.
            DataTable types = Table("ID", "Name");
            types.Rows.Add("1", "Damage");
            return types;
        }

        public override List<TormeVex.ClientInfo> SearchForClients(string ClientNumber, string ClientName, string SalesOrder, Guid ClientID, SearchClientFilterType SearchType)
        {
            // Every seeded client, whatever the number, name, order, ID or search type.
            return Clients;
        }

        public override TormeVex.Invoicing.Invoice CreateNewCreditInvoiceForClient(Guid ClientID, string SalesOrder)
        {
            // A new credit invoice for the client with a fresh InvoiceID on each call and two
            // credits: ID 4 for 25.5 and ID 5 for 10.
            TormeVex.Invoicing.Invoice invoice = new TormeVex.Invoicing.Invoice { InvoiceID = Guid.NewGuid(), ClientID = ClientID, InvoiceDate = new DateTime(2026, 3, 2) };
            invoice.CreditMemos.Add(new TormeVex.Invoicing.CreditMemoItem { CreditMemoID = 4, Description = "Damaged sash", OrderNumber = "SO-7", Amount = 25.5 });
            invoice.CreditMemos.Add(new TormeVex.Invoicing.CreditMemoItem { CreditMemoID = 5, Description = "Late delivery", OrderNumber = "SO-9", Amount = 10 });
            return invoice;
        }

        public override bool CheckDuplicateInvoiceNumber(string InvoiceNumber)
        {
            return false;
        }

        public override string CheckInvoiceIntegrationStatus(TormeVex.Invoicing.Invoice Invoice)
        {
            return string.Empty;
        }

        public override void SaveInvoice(TormeVex.Invoicing.Invoice Invoice, out SaveInvoiceResult Result, bool CheckNewerInvoice)
        {
            // Keeps the invoice and always reports Success; CheckNewerInvoice is ignored.
            SavedInvoices.Add(Invoice);
            Result = SaveInvoiceResult.Success;
        }

        public override void AddInvoiceToSummary(TormeVex.Invoicing.Invoice Invoice)
        {
        }

        public override int GetNumberOfUninvoicedWorkOrders(string QuoteID)
        {
            return 0;
        }

        /// <summary>
        /// Untyped columns, so IsLoaded holds the text "0" or "1", and the Select filters below
        /// compare it as a string.
        /// </summary>
        public DataTable ShipmentWorkOrders = Table("WorkOrderID", "WONumber", "ContainerCode", "LineItemID", "ConfiguratorType", "IsLoaded", "CreditHold");

        public override System.Data.SqlClient.SqlConnection GetFENMEROConn()
        {
            // A new, unopened connection; every override here that takes a connection ignores it.
            return new System.Data.SqlClient.SqlConnection();
        }

        public override ScanPreferencesList LoadPreferencesScanning(ScanPreferencesEnum Form)
        {
            ScanPreferencesList saved;
            // The form's saved preferences, or a new list tagged with that form when none were
            // saved.
            return SavedPreferences.TryGetValue(Form, out saved) ? saved : new ScanPreferencesList { ScanPreferencesEnum = Form };
        }

        public override ShipmentList GetShipments(ShipmentStatus[] Statuses)
        {
            // One shipment: ID 8 is what the load writes log, while number 12 is what the status
            // messages show.
            return new ShipmentList { new Shipment { ID = 8, ShipmentNumber = 12, Name = "North route" } };
        }

        public override DataTable GetShipmentWorkOrders(Shipment Shipment)
        {
            // A copy, so the screen's own edits don't alter the stored rows; loads change them
            // only through UpdateWOLoadStatus.
            return ShipmentWorkOrders.Copy();
        }

        public override DateTime GetServerTime(System.Data.SqlClient.SqlConnection Connection)
        {
            // A fixed server time, so the load path sees the same date on every run.
            return new DateTime(2026, 3, 2);
        }

        public override void UpdateWOLoadStatus(int WorkOrderID, bool IsLoaded, TormeVex.ConfiguratorTypes ConfiguratorType, DateTime ActualCompletedDate, int ShipmentID, System.Data.SqlClient.SqlConnection Connection)
        {
            // Logs the load first, then marks the row; the stored value is 1 or 0, kept as text.
            Writes.Add("load work order " + WorkOrderID + " on shipment " + ShipmentID);
            // Matches WorkOrderID as text; an ID with no row makes the [0] index throw.
            ShipmentWorkOrders.Select("WorkOrderID = '" + WorkOrderID + "'")[0]["IsLoaded"] = IsLoaded ? 1 : 0;
        }

        public override void AddScanningHistoryUpdateLoadStatus(string Action, string ActionDetail, string TableName, int RecordID, bool OldStatus, bool NewStatus, System.Data.SqlClient.SqlConnection Connection)
        {
        }

        public override int UpdateShipmentStatus(System.Data.SqlClient.SqlConnection Connection, int ShipmentID)
        {
            // Loaded when no row still reads "0", otherwise PartiallyLoaded, counting every work
            // order in the table. In the container load test 601 and 602 load but 603 stays "0",
            // so the shipment shows PartiallyLoaded.
            return (int)(ShipmentWorkOrders.Select("IsLoaded = '0'").Length == 0 ? ShipmentStatus.Loaded : ShipmentStatus.PartiallyLoaded);
        }

        public override bool IsAllOrdersLoadedToShipment(int ShipmentID)
        {
            // The same test as UpdateShipmentStatus, so both agree on when a shipment is full.
            return ShipmentWorkOrders.Select("IsLoaded = '0'").Length == 0;
        }

        public override void MarkShipmentCompleted(Guid UserID, Guid MachineID, int ShipmentID, bool AssembliesStatus, CompleteShipmentSelection Selection, int MoveToShipmentID)
        {
            // Only logs; the shipment list itself is unchanged.
            Writes.Add("complete shipment " + ShipmentID);
        }
    }

    /// <summary>The main window's screens, each made and set up through its own Initialize, on data handed in.</summary>
    public partial class ScreenTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID per instance; xUnit builds a new test class instance for each test, so
        /// every test gets its own folder, data and window.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "scheduler-screens-" + Guid.NewGuid().ToString("N"));
        private readonly ScreenData m_oData = new ScreenData();
        private readonly FormScheduler m_oWindow;

        public ScreenTests()
        {
            Directory.CreateDirectory(m_sFolder);
            // Writes a minimal encrypted config into the folder, which SchedulerConfiguration is
            // then built from.
            new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
            SchedulerConfiguration config = new SchedulerConfiguration(m_sFolder, "");
            clsUser user = new clsUser { UserName = "planner", UserID = Guid.NewGuid() };
            // The data object takes the config and the user here; tests later reach them through
            // m_oData.SchedulerConfiguration and m_oData.User.
            m_oData.Initialize("", "", "", Guid.Empty, config, user, "");
            // The window gets the same user, data and config, and is shown before any test opens a
            // screen.
            m_oWindow = new FormScheduler(new clsApplicationObject { User = user, AppConfig = new clsApplicationConfiguration() }, m_oData, config);
            m_oWindow.Show();
        }

        public void Dispose()
        {
            // The window goes first, then the recursive delete removes the folder along with its
            // config file.
            m_oWindow.Dispose();
            Directory.Delete(m_sFolder, true);
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // Searches all descendants; Single throws unless exactly one control has the name, and
            // the cast throws when it is not a T.
            return (T)parent.Controls.Find(name, true).Single();
        }

        [Fact]
        public void TheWorkCalendarDrawsItsMonthWithTheCurrentCulturesNames()
        {
            // Its designer sets the calendar's date format from resources that hold none.
            using (Form calendarForm = (Form)m_oWindow.OpenScreen("Schedules/Work Calendar"))
            using (Bitmap bitmap = new Bitmap(calendarForm.Width, calendarForm.Height))
            {
                Calendar month = Find<Calendar>(calendarForm, "mfMonth");
                // Renders the month view; the test passes as long as drawing doesn't throw.
                month.DrawToBitmap(bitmap, new Rectangle(Point.Empty, month.Size));
            }
        }

        [Fact]
        public void TheWorkCalendarMarksTheMonthsExcludedDaysAndExcludesTheChosenWeekDaysForASchedule()
        {
            DateTime first = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1);
            // The first of this month is excluded with an empty schedule list, and the second only
            // for schedule 7.
            m_oData.ScheduleExclusions.Add(first, new List<int>());
            m_oData.ScheduleExclusions.Add(first.AddDays(1), new List<int> { 7 });

            using (Form calendarForm = (Form)m_oWindow.OpenScreen("Schedules/Work Calendar"))
            {
                Calendar month = Find<Calendar>(calendarForm, "mfMonth");
                // Opening reads the month once (the calendar's move to today, made while it initializes, reads nothing).
                Assert.Equal(1, m_oData.ScheduleExclusionReads);
                // Each excluded day gets its own style, and the two kinds are drawn in different
                // brush colours.
                Assert.Equal(Color.FromArgb(unchecked((int)0xFFF08080)), month.DayStyles.Single(s => s.From == first).Style.Brush.Color);
                Assert.Equal(Color.FromArgb(unchecked((int)0xFFF08000)), month.DayStyles.Single(s => s.From == first.AddDays(1)).Style.Brush.Color);

                // The test expects date type 1 with Monday and Friday checked to send the day list
                // 2,6, and the third schedule entry to send schedule 7.
                Find<RadioButton>(calendarForm, "optExclude").Checked = true;
                Find<ComboBox>(calendarForm, "cboDateType").SelectedIndex = 1;
                Find<DateTimePicker>(calendarForm, "dtpFrom").Value = new DateTime(2026, 3, 2);
                Find<DateTimePicker>(calendarForm, "dtpTo").Value = new DateTime(2026, 3, 27);
                Find<CheckBox>(calendarForm, "chkMonday").Checked = true;
                Find<CheckBox>(calendarForm, "chkFriday").Checked = true;
                Find<CheckedListBox>(calendarForm, "checkedListBoxSchedules").SetItemChecked(2, true);
                Find<Button>(calendarForm, "btnAdd").PerformClick();
            }

            // The using block has closed the calendar by now, and the add is the only write the
            // whole test expects.
            Assert.Equal(new[] { "exclude 03/02-03/27 days 2,6 schedules 7" }, m_oData.Writes);
        }

        [Fact]
        public void TheVendorDiscountTemplatesHideExpiredOnesAndSaveANewAutoTemplate()
        {
            // Values follow VendorDiscountTable's column order: Volume never expires, while Spring
            // expired yesterday and must not show.
            m_oData.DiscountTemplates.Rows.Add(1, "Volume", "Volume discount", (byte)VendorDiscountType.Auto, 2m, (byte)VendorDiscountRateType.Auto, null, 1, null, null, false, false, false);
            m_oData.DiscountTemplates.Rows.Add(2, "Spring", "Spring promotion", (byte)VendorDiscountType.Manual, null, null, null, 2, null, DateTime.Today.AddDays(-1), false, false, false);

            using (Form templates = (Form)m_oWindow.OpenScreen("Purchasing/Vendor Discount Templates"))
            {
                DataGridView grid = Find<DataGridView>(templates, "dgvTemplates");
                // The grid's trailing new row is skipped, so only real templates are compared.
                Assert.Equal(new object[] { "Volume" }, grid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).Select(r => r.Cells["Name"].Value));

                Find<ToolStrip>(templates, "toolStrip1").Items["tsbAdd"].PerformClick();
                // The toolbar add puts one row with state Added into the grid's DataTable; setting
                // its fields and pressing save passes it to SaveVendorDiscountTemplates.
                DataRow added = ((DataTable)grid.DataSource).Rows.Cast<DataRow>().Single(r => r.RowState == DataRowState.Added);
                added["Name"] = "Freight";
                added["Description"] = "Freight allowance";
                added["DiscountType"] = (byte)VendorDiscountType.Auto;
                added["Amount"] = 1.5m;
                added["RateType"] = (byte)VendorDiscountRateType.PartNumber;
                Find<Button>(templates, "btnSave").PerformClick();
            }

            DataRow saved = m_oData.SavedTemplates.Single(r => r.RowState == DataRowState.Added);
            Assert.Equal("Freight", saved["Name"]);
            // The test never set DiscountOrder or IsDeleted, so -1 and false come from the screen
            // itself.
            Assert.Equal(-1, saved["DiscountOrder"]);
            Assert.Equal(false, saved["IsDeleted"]);
        }

        [Fact]
        public void TheDataArchiveRefusesToOpenWithoutTheArchiveDatabaseSettings()
        {
            // Without archive settings in the config, opening throws a plain Exception whose
            // message names ArchiveConnectionString.
            Exception refused = Assert.Throws<Exception>(() => m_oWindow.OpenScreen("Schedules/Data Archive"));

            Assert.Contains("ArchiveConnectionString", refused.Message);
        }

        [Fact]
        public void TheCompleteQueueListsAQueuedWorkOrderWithItsChildAssembliesFlag()
        {
            DataRow row = m_oData.CompleteQueue.NewRow();
            row["WorkOrderNumber"] = "WO-1001";
            // UpdateChildAssemblies stored as the text "true" shows as Yes in the child assembly
            // column.
            row["UpdateChildAssemblies"] = "true";
            row["NumAttempts"] = "0";
            row["HasErrors"] = "false";
            m_oData.CompleteQueue.Rows.Add(row);

            using (Form queue = (Form)m_oWindow.OpenScreen("Schedules/Monitor Complete Queue"))
            {
                DataGridViewRow workOrder = Find<DataGridView>(queue, "dgvWorkOrders").Rows[0];
                Assert.Equal("WO-1001", workOrder.Cells["colWorkOrder"].Value);
                Assert.Equal("Yes", workOrder.Cells["colChildAssm"].Value);
            }
        }

        [Fact]
        public void AScreensCloseButtonClosesIt()
        {
            using (Form queue = (Form)m_oWindow.OpenScreen("Schedules/Monitor Complete Queue"))
            {
                // The close button disposes the form; the using block's later Dispose has nothing
                // left to do.
                Find<Button>(queue, "btnClose").PerformClick();

                Assert.True(queue.IsDisposed);
            }
        }

        [Fact]
        public void ClosingTheMainWindowClosesTheScreensBesideItThroughTheirOwnClose()
        {
            // Left outside any using block, so only the window's Close can close it.
            Form request = (Form)m_oWindow.OpenScreen("Bar Coding/Inventory Request");

            m_oWindow.Close();

            // The inventory request keeps its location for the next opening as it closes.
            Assert.True(request.IsDisposed);
            Assert.True(m_oData.SavedPreferences.ContainsKey(ScanPreferencesEnum.InventoryRequest));
        }

        /// <summary>
        /// Feeds each character to the input box through its protected OnKeyPress, found by
        /// reflection; the trailing carriage return plays the Enter key that ends a scan.
        /// </summary>
        private static void Scan(Control form, string code)
        {
            TextBox scanner = Find<TextBox>(form, "txtInput");
            foreach (char c in code + "\r")
                typeof(Control).GetMethod("OnKeyPress", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(scanner, new object[] { new KeyPressEventArgs(c) });
        }

        [Fact]
        public void AnInventoryAdjustmentScanTakesTheScannedQuantityOffThePartAtTheLocationAndRefusesAnUnknownPart()
        {
            InventoryManager.InventoryItem glass = new InventoryManager.InventoryItem { ItemID = 31, Code = "GL-100", Description = "Clear glass",
                ItemLocations = new InventoryManager.ItemLocationList { new InventoryManager.ItemLocation { ItemMasterID = 31, BranchID = 2, Branch = "Main", QuantityOnHand = 10 } } };
            m_oData.Items.Add(glass);

            using (Form adjustment = (Form)m_oWindow.OpenScreen("Bar Coding/Inventory Adjustment"))
            {
                // The test expects location index 1 to pick branch 2, and Subtract to turn the
                // scanned 4 into -4.
                Find<ComboBox>(adjustment, "cboLocation").SelectedIndex = 1;
                Find<ComboBox>(adjustment, "cboDirection").SelectedItem = InventoryManager.QuantityAdjustmentDirection.Subtract;
                // "code|quantity" carries the quantity in the scan itself; GetAllReason supplies
                // Damaged as the reason.
                Scan(adjustment, "GL-100|4");
                Assert.Equal(new[] { "adjust 31@2 OnHandQuantity by -4 (Damaged)" }, m_oData.Writes);

                // An unknown code writes nothing, so Writes still holds one line.
                Scan(adjustment, "GL-999");
                Assert.Equal("Part GL-999 could not be found.", Find<Label>(adjustment, "lblScanStatus").Text);
                Assert.Single(m_oData.Writes);
            }
        }

        [Fact]
        public void AnInventoryCountScanShowsThePartsCountInItsDisplayUnitAndSavesItToTheCount()
        {
            // Positional: count part 40, item 31, code GL-100, description, no drawing, no tags,
            // count 24 and display unit 12, which is Dozen.
            m_oData.CountParts.Rows.Add(40, 31, "GL-100", "Clear glass", null, false, 24, 12);

            using (Form count = (Form)m_oWindow.OpenScreen("Bar Coding/Inventory Count"))
            {
                Scan(count, "GL-100");
                // 24 in a unit of factor 12 shows as 2.
                Assert.Equal("2", Find<DataGridView>(count, "dgvParts").Rows[0].Cells["colCount"].Value.ToString());

                // No count part matches GL-555, so the read returns null and the screen refuses
                // it.
                Scan(count, "GL-555");
                Assert.Equal("The part and location were not found for this count.", Find<Label>(count, "lblScanStatus").Text);

                Scan(count, "GL-100");
                // Confirming saves the count part once, as one write for count 9.
                Find<ToolStrip>(count, "tsParts").Items["tsbtnConfirmCount"].PerformClick();
            }

            Assert.Equal(new[] { "count 9 part 40: 2 in unit 12" }, m_oData.Writes);
        }

        [Fact]
        public void AnInventoryRequestScanAsksForTheQuantityInTheScannedUnitAndShowsTheRequisitionOrTheRefusal()
        {
            m_oData.Items.Add(new InventoryManager.InventoryItem { ItemID = 31, Code = "GL-100", Description = "Clear glass", UnitOfStock = "Each",
                ItemLocations = new InventoryManager.ItemLocationList { new InventoryManager.ItemLocation { ItemMasterID = 31, BranchID = 2, Branch = "Main", QuantityOnHand = 10 } } });

            using (Form request = (Form)m_oWindow.OpenScreen("Bar Coding/Inventory Request"))
            {
                // The third field names the unit: Dozen resolves to unit 12, while the next scan
                // has no unit and goes out in unit 1, Each.
                Scan(request, "GL-100|3|Dozen");
                Assert.Equal("Internal requisition INT55 created successfully", Find<Label>(request, "lblScanStatus").Text);

                // 500 is over the fake's limit of 100, so the request is logged and then refused
                // with its message.
                Scan(request, "GL-100|500");
                Assert.Equal("Not enough stock to request 500", Find<Label>(request, "lblScanStatus").Text);
                Assert.Equal(new[] { "request 3 of GL-100 in unit 12 to 2", "request 500 of GL-100 in unit 1 to 2" }, m_oData.Writes);
            }
        }

        [Fact]
        public void AContainerScannedOntoANewParentMovesThereAndRecordsTheQuantitiesOfBothParentsAndOneOfItsOwnChildrenIsRefused()
        {
            // PAL1 (ID 10, own 5) at branch 2 holds BOX1 (ID 1, own 7); CART (ID 20, own 0) stands
            // alone at branch 3.
            m_oData.AddContainer(10, "PAL1", 2, 0, 5);
            m_oData.AddContainer(1, "BOX1", 2, 10, 7);
            m_oData.AddContainer(20, "CART", 3, 0, 0);

            using (Form parent = (Form)m_oWindow.OpenScreen("Bar Coding/Parent Container"))
            {
                // The first scan picks the container to move and the second its new parent; BOX1
                // then takes CART as parent and CART's branch 3.
                Scan(parent, "BOX1");
                Scan(parent, "CART");
                Assert.Equal(20, m_oData.Containers[1].ParentContainerID);
                Assert.Equal(3, m_oData.Containers[1].LocationID);
                // The first line is BOX1's own record, then PAL1 loses BOX1's 7 (12->5) and CART
                // gains it (0->7).
                Assert.Equal(new[] { "Parent Container and Branch Transfer (Scan): 1 0->0", "Parent Container and Branch Transfer (Scan) (BOX1 - Out): 10 12->5",
                    "Parent Container and Branch Transfer (Scan) (BOX1 - In): 20 0->7" }, m_oData.Writes);

                // Putting CART under BOX1, now its child, is refused, and CART keeps parent 0.
                Scan(parent, "CART");
                Scan(parent, "BOX1");
                Assert.Equal("New parent container is a child of CART. Please input another parent container.", Find<Label>(parent, "lblScanStatus").Text);
                Assert.Equal(0, m_oData.Containers[20].ParentContainerID);
            }
        }

        [Fact]
        public void AContainerScannedToAnotherBranchLeavesItsParentThereAndAnUnknownBranchIsRefused()
        {
            // PAL1 (ID 10, own 5) holds BOX1 (ID 1, own 7), both at branch 2.
            m_oData.AddContainer(10, "PAL1", 2, 0, 5);
            m_oData.AddContainer(1, "BOX1", 2, 10, 7);

            using (Form branch = (Form)m_oWindow.OpenScreen("Bar Coding/Container Branch"))
            {
                Scan(branch, "BOX1");
                // North isn't known to GetParentBranchByName, so it is refused while BOX1 stays
                // picked.
                Scan(branch, "North");
                Assert.Equal("Branch name North does not exist", Find<Label>(branch, "lblScanStatus").Text);

                // East is branch 3; BOX1 moves there and is detached from PAL1, whose total drops
                // from 12 to 5.
                Scan(branch, "East");
                Assert.Equal(3, m_oData.Containers[1].LocationID);
                Assert.Equal(0, m_oData.Containers[1].ParentContainerID);
                Assert.Equal(new[] { "Branch Transfer (Scan): 1 0->0", "Branch Transfer (Scan) (BOX1 - Out): 10 12->5" }, m_oData.Writes);
            }
        }

        [Fact]
        public void AScannedContainerCodeLoadsEveryWorkOrderPackedInItAndAnInactiveContainerIsRefused()
        {
            // Positional: 601 and 602 are packed in container AB1-001 and unloaded, 603 has no
            // container; all three carry IsLoaded "0".
            m_oData.ShipmentWorkOrders.Rows.Add(601, "2001 1 of 1", "AB1-001", Guid.NewGuid(), 0, 0, 0);
            m_oData.ShipmentWorkOrders.Rows.Add(602, "2002 1 of 1", "AB1-001", Guid.NewGuid(), 0, 0, 0);
            m_oData.ShipmentWorkOrders.Rows.Add(603, "2003 1 of 1", "", Guid.NewGuid(), 0, 0, 0);
            // AB2-002 exists but is inactive, so scanning it must be refused.
            m_oData.AddContainer(4, "AB2-002", 2, 0, 1);
            m_oData.Containers[4].IsActive = false;

            using (Form load = (Form)m_oWindow.OpenScreen("Bar Coding/Load Work Order To Shipment"))
            {
                Find<ComboBox>(load, "cbShipments").SelectedIndex = 0;
                Scan(load, "AB2-002");
                Assert.Equal("Container #AB2-002 is not active.", Find<Label>(load, "lblScanStatus").Text);

                // Only the two work orders in AB1-001 load; 603 still reads "0", so the shipment
                // stays PartiallyLoaded.
                Scan(load, "AB1-001");
                Assert.Equal("Container # AB1-001 has been loaded to shipment 12.", Find<Label>(load, "lblScanStatus").Text);
                Assert.Equal(new[] { "load work order 601 on shipment 8", "load work order 602 on shipment 8" }, m_oData.Writes);
                Assert.Equal("PartiallyLoaded", Find<Label>(load, "lblShipmentStatus").Text);
            }
        }

        [Fact]
        public void AnUnloadedContainerMovesToTheBranchAndItsPartsAndWorkOrdersToTheChosenLocationAndAnUnknownContainerIsRefused()
        {
            // BOX1 at branch 2 holds part 31 with 4 on hand and work order 77.
            m_oData.AddContainer(1, "BOX1", 2, 0, 5);
            m_oData.ContainerItems.Add(1, new List<InventoryManager.ItemContainer> {
                new InventoryManager.ItemContainer { ItemID = 31, ContainerID = 1, ItemType = InventoryManager.ItemTypeInventoryTransfer.Part, QtyOnHand = 4 },
                new InventoryManager.ItemContainer { ItemID = 77, ContainerID = 1, ItemType = InventoryManager.ItemTypeInventoryTransfer.WorkOrder, QtyOnHand = 1 } });

            using (Form unload = (Form)m_oWindow.OpenScreen("Bar Coding/Unload Container"))
            {
                // GetContainerByCode gives null for BOX9, which the screen reports as not
                // existing.
                Scan(unload, "BOX9");
                Assert.Equal("Container Code BOX9 does not exist", Find<Label>(unload, "lblScanStatus").Text);

                Scan(unload, "BOX1");
                // East moves BOX1 to branch 3 and the location list fills with Dock, that branch's
                // one child.
                Scan(unload, "East");
                Assert.Equal(3, m_oData.Containers[1].LocationID);
                Assert.Equal("Dock", Find<ComboBox>(unload, "cboLocation").Text);
                // The OK button's protected OnClick is invoked by reflection.
                typeof(Button).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Find<Button>(unload, "btnOK"), new object[] { EventArgs.Empty });
                // The part goes through inventory transfer 500 to Dock (30), the work order is
                // unloaded separately, and the container's quantity record ends at 0.
                Assert.Equal(new[] { "Parent Container and Branch Transfer (Scan): 1 5->5", "transfer 500: part 31 x 4 from container 1 to location 30 (New->Received)",
                    "unload WorkOrder 77 from container 1 at Dock", "Unload Container with Inventory Transfer #500 (Scan): 1 5->0" }, m_oData.Writes);
            }
        }

        [Fact]
        public void ReceivingPartsShowsAScannedPurchaseOrderWithItsPartsAndRefusesOneNotApproved()
        {
            // PO-77 is approved and holds one part; PO-78 is not approved and has no parts.
            m_oData.PurchaseOrders.Add("PO-77", new PurchaseOrderInfo { PurchaseOrderNumber = "PO-77", Status = PurchasedPartStatusEnum.Approved, VendorName = "Acme Glass",
                PurchasedParts = new List<PurchasedPartInfo> { new PurchasedPartInfo { PurchasedPartsGroupsID = 4, PartCode = "IG-3040", Quantity = 6, PurchaseUoM = "EA" } } });
            m_oData.PurchaseOrders.Add("PO-78", new PurchaseOrderInfo { PurchaseOrderNumber = "PO-78", Status = PurchasedPartStatusEnum.NotApproved });

            using (Form receive = (Form)m_oWindow.OpenScreen("Bar Coding/Receive Parts"))
            {
                // Scans here go to the txtInput box, the same way Scan sends them.
                TextBox scanner = Find<TextBox>(receive, "txtInput");
                Action<string> scan = code =>
                {
                    foreach (char c in code + "\r")
                        typeof(Control).GetMethod("OnKeyPress", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(scanner, new object[] { new KeyPressEventArgs(c) });
                };

                scan("PO-77");
                Assert.Equal("PO #PO-77 found.", Find<Label>(receive, "lblScanStatus").Text);
                Assert.Equal("Acme Glass", Find<Label>(receive, "lblVendorName").Text);
                Assert.Equal("IG-3040", Find<ListView>(receive, "lvPurchasedParts").Items.Cast<ListViewItem>().Single().Text);

                scan("PO-78");
                // The refusal shows in the form status label on a red panel.
                Assert.Equal("PO is not approved and can not be received", Find<Label>(receive, "lblFormStatus").Text);
                Assert.Equal(Color.Red, Find<Panel>(receive, "panelFormStatus").BackColor);
            }
        }

        [Fact]
        public void ReceivingByLineShowsAScannedOrderReadyForItsLinesAndRefusesOneNotApproved()
        {
            // The same two orders as the receive parts test, with the part marked as stock.
            m_oData.PurchaseOrders.Add("PO-77", new PurchaseOrderInfo { PurchaseOrderNumber = "PO-77", Status = PurchasedPartStatusEnum.Approved, VendorName = "Acme Glass",
                PurchasedParts = new List<PurchasedPartInfo> { new PurchasedPartInfo { PurchasedPartsGroupsID = 4, PartCode = "IG-3040", Quantity = 6, PurchaseUoM = "EA", IsStock = true } } });
            m_oData.PurchaseOrders.Add("PO-78", new PurchaseOrderInfo { PurchaseOrderNumber = "PO-78", Status = PurchasedPartStatusEnum.NotApproved });

            using (Form receive = (Form)m_oWindow.OpenScreen("Bar Coding/Receive Parts By Line"))
            {
                Action<string> scan = code =>
                {
                    // Key presses go to the form itself rather than to an input box.
                    foreach (char c in code + "\r")
                        typeof(Control).GetMethod("OnKeyPress", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(receive, new object[] { new KeyPressEventArgs(c) });
                };

                scan("PO-77");
                // An approved order moves the form on to asking for a line, on a green panel.
                Assert.Equal("Scan Line#", Find<Label>(receive, "lblFormStatus").Text);
                Assert.Equal(Color.Green, Find<Panel>(receive, "panelFormStatus").BackColor);

                // Found by type among all descendants so that only a Button named btnNewPO counts.
                receive.Controls.Find("btnNewPO", true).OfType<Button>().Single().PerformClick();
                scan("PO-78");
                Assert.Equal("PO is not approved and can not be received", Find<Label>(receive, "lblFormStatus").Text);
                Assert.Equal(Color.Red, Find<Panel>(receive, "panelFormStatus").BackColor);
            }
        }

        [Fact]
        public void AWorkOrderScannedOntoItsShipmentIsLoadedOnceAndOneNotPlannedOrMalformedIsRefused()
        {
            // Work order 1001 has two parts: 501 is unloaded and 502 already loaded.
            m_oData.ShipmentWorkOrders.Rows.Add(501, "1001 1 of 2", "", Guid.NewGuid(), 0, 0, 0);
            m_oData.ShipmentWorkOrders.Rows.Add(502, "1001 2 of 2", "", Guid.NewGuid(), 0, 1, 0);

            using (Form load = (Form)m_oWindow.OpenScreen("Bar Coding/Load Work Order To Shipment"))
            {
                Find<ComboBox>(load, "cbShipments").SelectedIndex = 0;
                // Only 501 loads; afterwards no row reads "0", so the shipment shows Loaded.
                Scan(load, "1001");
                Assert.Equal("Work Order # 1001 has been loaded to shipment 12.", Find<Label>(load, "lblScanStatus").Text);
                Assert.Equal(new[] { "load work order 501 on shipment 8" }, m_oData.Writes);
                Assert.Equal("Loaded", Find<Label>(load, "lblShipmentStatus").Text);

                // A repeat, a work order absent from the table and a malformed code each get their
                // own message and write nothing.
                Scan(load, "1001");
                Assert.Equal("Work Order # 1001 already loaded.", Find<Label>(load, "lblScanStatus").Text);
                Scan(load, "2002");
                Assert.Equal("Work Order #2002 not planned for this shipment.", Find<Label>(load, "lblScanStatus").Text);
                Scan(load, "10x1");
                Assert.Equal("Invalid input: 10x1", Find<Label>(load, "lblScanStatus").Text);
                Assert.Single(m_oData.Writes);
            }
        }

        [Fact]
        public void AShipmentWhoseLastWorkOrderIsScannedIsMarkedCompleteOnYesAndLeavesTheList()
        {
            // Mono raises the combo boxes' SelectedIndexChanged as the completed shipment leaves them, with none selected.
            m_oData.User.SecurityXML = "<ZALDETIASecurity><MPCanCloseShipmentFromScanForm Value=\"1\" /></ZALDETIASecurity>";
            // Sets the configuration's private m_bScanWithSP field to true by reflection.
            typeof(SchedulerConfiguration).GetField("m_bScanWithSP", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(m_oData.SchedulerConfiguration, true);
            // The shipment's only work order, still unloaded, so its scan fills the shipment.
            m_oData.ShipmentWorkOrders.Rows.Add(501, "1001 1 of 1", "", Guid.NewGuid(), 0, 0, 0);

            using (Form load = (Form)m_oWindow.OpenScreen("Bar Coding/Load Work Order To Shipment"))
            {
                Find<ComboBox>(load, "cbShipments").SelectedIndex = 0;
                // Loading the last work order brings up the complete shipment dialog, and
                // answering Yes marks the shipment complete.
                List<string> said = MessageBoxCloser.Answer(() => Scan(load, "1001"), dialog => DialogResult.Yes);

                Assert.Equal(new[] { "Mark Shipment as Complete" }, said);
                Assert.Equal(new[] { "load work order 501 on shipment 8", "complete shipment 8" }, m_oData.Writes);
                // The completed shipment is gone from both shipment lists.
                Assert.Empty(Find<ComboBox>(load, "cbShipments").Items);
                Assert.Empty(Find<ComboBox>(load, "cbShipmentsName").Items);
            }
        }

        /// <summary>
        /// Raises the toolbar's protected OnButtonClick for the one button with that text, found by
        /// reflection; no match or two matches throws from Single.
        /// </summary>
        private static void ClickToolBarButton(ToolBar ToolBar, string Text)
        {
            typeof(ToolBar).GetMethod("OnButtonClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(ToolBar, new object[] { new ToolBarButtonClickEventArgs(ToolBar.Buttons.Cast<ToolBarButton>().Single(b => b.Text == Text)) });
        }

        [Fact]
        public void FreeOnBoardAddsANamedEntryAndRefusesToDeleteOneThatPurchaseOrdersName()
        {
            // Grants the add and delete rights for free on board.
            m_oData.User.SecurityXML = "<ZALDETIASecurity><TPFreeOnBoardAdd Value=\"1\" /><TPFreeOnBoardDelete Value=\"1\" /></ZALDETIASecurity>";
            // Origin (ID 4) is named by a purchase order, so deleting it must fail.
            m_oData.FreeOnBoard.Add(new InventoryManager.FreeOnBoard { FOBID = 4, Name = "Origin" });
            m_oData.FreeOnBoardOnOrders.Add(4);

            using (Form freeOnBoard = (Form)m_oWindow.OpenScreen("Purchasing/Free On Board"))
            {
                ListView list = Find<ListView>(freeOnBoard, "lstDetail");
                ToolBar toolBar = Find<ToolBar>(freeOnBoard, "toolBar1");

                // The name is set on the add dialog before answering OK; the saved entry comes
                // back with ID 9 on its tag.
                MessageBoxCloser.Answer(() => ClickToolBarButton(toolBar, "Add"), dialog => { ((ItemMasterControl.FormAddFreeOnBoard)dialog).NameFOB = "Destination"; return DialogResult.OK; });
                Assert.Equal(new[] { "Origin", "Destination" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
                Assert.Equal(9, ((InventoryManager.FreeOnBoard)list.Items[1].Tag).FOBID);

                list.Items[0].Selected = true;
                // The delete is refused with a message, and both entries stay.
                List<string> said = MessageBoxCloser.Answer(() => ClickToolBarButton(toolBar, "Delete"), dialog => DialogResult.OK);
                Assert.Contains("associated with existing purchase orders", said.Single());
                Assert.Equal(2, list.Items.Count);
            }
            // Only the add wrote; the refused delete left no line.
            Assert.Equal(new[] { "save free on board 0 Destination" }, m_oData.Writes);
        }

        [Fact]
        public void PurchaseOrderShipMethodsAreRenamedAndDeletedByTheListsEntries()
        {
            // Truck (ID 2) and Air (ID 5), listed in this order.
            m_oData.ShipMethods.Add(new InventoryManager.POShipMethod { ShipMethodID = 2, Name = "Truck" });
            m_oData.ShipMethods.Add(new InventoryManager.POShipMethod { ShipMethodID = 5, Name = "Air" });

            using (Form shipMethods = (Form)m_oWindow.OpenScreen("Purchasing/PO Shipping Methods"))
            {
                ListView list = Find<ListView>(shipMethods, "lstDetail");
                ToolBar toolBar = Find<ToolBar>(shipMethods, "toolBar1");
                list.Items[0].Selected = true;
                string shown = null;
                // The edit dialog opens showing the current name, which is replaced before OK.
                List<string> said = MessageBoxCloser.Answer(() => ClickToolBarButton(toolBar, "Edit"), dialog =>
                {
                    ItemMasterControl.FormAddPOShippingMethod edit = (ItemMasterControl.FormAddPOShippingMethod)dialog;
                    shown = edit.NameShipMethod;
                    edit.NameShipMethod = "Freight truck";
                    return DialogResult.OK;
                });
                Assert.Equal("Truck", shown);
                Assert.Equal(new[] { "Edit PO Shipping Method" }, said);

                list.Items[1].Selected = true;
                // The delete writes without a dialog, and Air leaves the list.
                ClickToolBarButton(toolBar, "Delete");
                Assert.Equal(new[] { "Freight truck" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
            }
            // The rename kept ID 2, and the delete logs Air's ID 5.
            Assert.Equal(new[] { "save ship method 2 Freight truck", "delete ship method 5" }, m_oData.Writes);
        }

        [Fact]
        public void TheInvoicesScreenListsTheSalesOrdersASearchFindsAndBillsTheShippedUninvoicedUnitsOfTheFirstOnesInvoice()
        {
            SalesOrder order = new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-7", ClientName = "Harbor Homes" };
            m_oData.SalesOrders.Add(order);
            m_oData.SalesOrders.Add(new SalesOrder { QuoteID = Guid.NewGuid(), SalesOrderNumber = "SO-8", ClientName = "Lakeside" });
            TormeVex.Invoicing.Invoice invoice = new TormeVex.Invoicing.Invoice { InvoiceID = Guid.NewGuid(), QuoteID = order.QuoteID, InvoiceNumber = "1001", InvoiceDate = new DateTime(2026, 3, 2) };
            invoice.LineItems.Add(new TormeVex.Invoicing.LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 2, QuantityShipped = 2, DealerPrice = 50, DealerExtendedPrice = 100 });
            invoice.LineItems.Add(new TormeVex.Invoicing.LIOrder { LineItemMasterNumber = 1, LineNumber = 2, Quantity = 3, QuantityShipped = 1, DealerPrice = 30, DealerExtendedPrice = 90 });
            m_oData.Invoices.Add(invoice.InvoiceID, invoice);

            Control screen = null;
            List<string> said = MessageBoxCloser.Answer(() =>
            {
                screen = m_oWindow.OpenScreen("Invoicing/Invoices");
                // Searching with no number returns both orders.
                Find<Invoicing.InvoiceSearchControl>(screen, "invoiceSearchControl1").DoSearch();
            }, dialog => DialogResult.OK);
            // An empty list means no dialog came up while opening and searching.
            Assert.Equal(new string[0], said);

            DataGridView orders = Find<DataGridView>(screen, "dgvSalesOrders");
            Assert.Equal(new object[] { "SO-7", "SO-8" }, orders.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["chSONumber"].Value));
            Assert.Contains("search sales orders FilterSalesOrderWithInvoice '' retrieve " + (int)RetrieveSalesOrderType.RetrieveAll, m_oData.Writes);
            Assert.Equal("1001", Find<ComboBox>(screen, "cbInvoices").Text);
            // Only shipped units are billed: 2 × 50 + 1 × 30 = 130.
            Assert.Equal("130", Find<TextBox>(screen, "txtSubTotal").Text);
            // The due total is 130 formatted with N in the current culture.
            Assert.Equal(130.ToString("N"), Find<TextBox>(screen, "txtTotalDue").Text);
        }

        [Fact]
        public void ACreditInvoiceTakesTheClientsCreditsMovedOntoItAndIsRefusedWithoutAny()
        {
            // Issueable credits of 35.5 show as text in the client's row.
            m_oData.Clients.Add(new TormeVex.ClientInfo { ClientID = Guid.NewGuid(), ClientName = "Harbor Homes", ClientIntegrationID = "HH-1", IssueableCredits = 35.5 });
            Control screen = m_oWindow.OpenScreen("Invoicing/Credit Invoices");
            ListView clients = Find<ListView>(screen, "lvClients");
            Assert.Equal(new[] { "Harbor Homes", "HH-1", "35.5" }, clients.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(i => i.Text));

            // Selecting the client loads the two credits that CreateNewCreditInvoiceForClient
            // supplies.
            clients.Items[0].Selected = true;
            ListView available = Find<ListView>(screen, "lvAvailableCredits");
            Assert.Equal(new[] { "Damaged sash", "Late delivery" }, available.Items.Cast<ListViewItem>().Select(i => i.Text));
            Find<TextBox>(screen, "txbInvoiceNumber").Text = "CM-12";
            ToolStripItem save = Find<ToolStrip>(screen, "adddelToolStrip").Items["btnSave"];
            // Saving with no credits added shows a message and saves nothing.
            List<string> said = MessageBoxCloser.Answer(save.PerformClick, dialog => DialogResult.OK);
            Assert.Equal(new[] { "Please add credits to invoice." }, said);
            Assert.Empty(m_oData.SavedInvoices);

            // The first credit, ID 4 for 25.5, is moved onto the invoice before it is saved.
            available.Items[0].Selected = true;
            Find<Button>(screen, "btnAddToInvoice").PerformClick();
            save.PerformClick();
            TormeVex.Invoicing.Invoice saved = m_oData.SavedInvoices.Single();
            Assert.Equal("CM-12", saved.InvoiceNumber);
            // A credit invoice totals negative: moving the 25.5 credit gives -25.5.
            Assert.Equal(-25.5, saved.GrandTotal);
            Assert.Equal(new[] { 4 }, saved.CreditMemos.Cast<TormeVex.Invoicing.CreditMemoItem>().Select(m => m.CreditMemoID));
        }
    }
}
