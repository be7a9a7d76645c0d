/*
 * Passes the scheduler's inventory, unit-of-measure, inventory-count, purchase-lot and
 * purchase-order requests to named database calls through Query, QuerySet, Scalar and Execute,
 * each given as parameter name and value pairs. Read methods map the rows through FillObject or
 * FillList, or hand back the raw table when the form binds it directly. The static methods use the
 * Shared() instance rather than this one. Save methods that take DataTables or DataSets send only
 * the rows they select, one call per row, and most then call AcceptChanges so the caller's table
 * no longer reports those rows as pending.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's inventory and purchasing calls.</summary>
    public partial class BaseDataAccess
    {
        #region Items and locations
        public virtual InventoryItem GetInventoryItem(int ItemMasterID)
        {
            // The int overload only converts the ID to text, so both overloads go through the same
            // string-typed query.
            return GetInventoryItem(ItemMasterID.ToString());
        }

        public virtual InventoryItem GetInventoryItem(string ItemMasterID)
        {
            DataTable table = Query("GetInventoryItem", "@ItemMasterID", ItemMasterID);
            // Only the first row is mapped; no row gives null rather than an empty item.
            return table.Rows.Count == 0 ? null : FillObject<InventoryItem>(table.Rows[0]);
        }

        public virtual InventoryItem GetInventoryItemByCode(string Code)
        {
            DataTable table = Query("GetInventoryItemByCode", "@Code", Code);
            return table.Rows.Count == 0 ? null : FillObject<InventoryItem>(table.Rows[0]);
        }

        public virtual int GetInventoryItemIDByCode(string Code)
        {
            // A null scalar, when no item has the code, becomes 0 through the ?? fallback.
            return Convert.ToInt32(Scalar("GetInventoryItemIDByCode", "@Code", Code) ?? 0);
        }

        /// <summary>Saves the item's changes (ordered quantity of a purchase order line, costs).</summary>
        public virtual void SaveInventoryItem(InventoryItem Original, InventoryItem Modified, string WorkOrderID, string PurchaseOrderID, string BranchID)
        {
            // Only the difference in ordered quantity is sent, not the new total: original 10 and
            // modified 15 send 5, and a null Original sends the whole modified 15.
            Execute("SaveInventoryItem", "@ItemMasterID", Modified.ItemID, "@WorkOrderID", WorkOrderID, "@PurchaseOrderID", PurchaseOrderID,
                "@BranchID", BranchID, "@OrderedQuantityChange", Modified.OrderedQuantity - (Original == null ? 0 : Original.OrderedQuantity));
        }

        public virtual ItemLocationList GetItemLocation(int ItemMasterID)
        {
            ItemLocationList locations = new ItemLocationList();
            // The rows are copied into an ItemLocationList because callers expect that list type
            // rather than a plain List.
            locations.AddRange(FillList<ItemLocation>(Query("GetItemLocation", "@ItemMasterID", ItemMasterID)));
            return locations;
        }

        public virtual void SaveItemLocationDefaultVendor(ItemLocation Location)
        {
            Execute("SaveItemLocationDefaultVendor", "@ItemMasterID", Location.ItemMasterID, "@BranchID", Location.BranchID, "@VendorID", Location.DefaultVendorID);
        }

        public virtual List<VendorPart> GetVendorsForPart(int ItemMasterID)
        {
            return FillList<VendorPart>(Query("GetVendorsForPart", "@ItemMasterID", ItemMasterID));
        }

        /// <summary>Saves the changed rows of the vendor lead times by location (the inventory forms' table: a vendor part is its vendor and item).</summary>
        public virtual void SaveVendorPartLocations(DataTable LeadTimes)
        {
            // GetChanges returns null when no row was added or modified, so the null check is
            // needed; deleted rows are never sent by this method.
            DataTable changes = LeadTimes.GetChanges(DataRowState.Added | DataRowState.Modified);
            if (changes != null)
            {
                foreach (DataRow row in changes.Rows)
                    Execute("SaveVendorPartLocation", "@VendorID", row["VendorID"], "@ItemMasterID", row["ItemMasterID"], "@BranchID", row["BranchID"],
                        "@LeadTime", row["LeadTime"], "@PurchaseOrderGroupingMethod", row["PurchaseOrderGroupingMethod"]);
            }
            // AcceptChanges runs even when nothing was sent, marking every row Unchanged so a
            // second save does not resend it; it is skipped when an Execute throws, leaving the
            // rows pending.
            LeadTimes.AcceptChanges();
        }

        /// <summary>Adjusts an item's quantities at a location and records the inventory transaction.</summary>
        public virtual void UpdateItemLocationAndInventoryTransaction(int ItemMasterID, int BranchID, double OrderedQuantityAdjustment,
            double OnHandQuantityAdjustment, double CommittedQuantityAdjustment, double AvailableQuantityAdjustment, double WIPQuantityAdjustment,
            double AllocatedQuantityAdjustment, double BackOrderedQuantityAdjustment, string Comment, string DocumentNumber, int DocumentID,
            InventoryTransactionDocType DocumentType, double UnitCost, double ExtendedCost, int VendorID, int LotID, string ReasonCode,
            DateTime? TransactionDate, Guid UserID, int PurchaseOrderID, string DocumentCode, TransactionSources Source, int ContainerID,
            int SubLocationID, UpdateSubLocationInfo SubLocationInfo)
        {
            // The sub-location argument takes SubLocationInfo's ID when that object is present and
            // has a value, and the plain SubLocationID otherwise: info holding 42 with
            // SubLocationID 7 sends 42, while a null info sends 7.
            Execute("UpdateItemLocationAndInventoryTransaction",
                "@ItemMasterID", ItemMasterID, "@BranchID", BranchID, "@OrderedQuantityAdjustment", OrderedQuantityAdjustment,
                "@OnHandQuantityAdjustment", OnHandQuantityAdjustment, "@CommittedQuantityAdjustment", CommittedQuantityAdjustment,
                "@AvailableQuantityAdjustment", AvailableQuantityAdjustment, "@WIPQuantityAdjustment", WIPQuantityAdjustment,
                "@AllocatedQuantityAdjustment", AllocatedQuantityAdjustment, "@BackOrderedQuantityAdjustment", BackOrderedQuantityAdjustment,
                "@Comment", Comment, "@DocumentNumber", DocumentNumber, "@DocumentID", DocumentID, "@DocumentType", (int)DocumentType,
                "@UnitCost", UnitCost, "@ExtendedCost", ExtendedCost, "@VendorID", VendorID, "@LotID", LotID, "@ReasonCode", ReasonCode,
                "@TransactionDate", TransactionDate, "@UserID", UserID, "@PurchaseOrderID", PurchaseOrderID, "@DocumentCode", DocumentCode,
                "@Source", (int)Source, "@ContainerID", ContainerID,
                "@SubLocationID", SubLocationInfo != null && SubLocationInfo.SubLocationID.HasValue ? SubLocationInfo.SubLocationID.Value : SubLocationID);
        }

        public virtual bool HasAnyInventoryInSubLocation(int ItemMasterID, int BranchID)
        {
            // Any positive count means inventory exists in a sub-location; a null result counts as
            // 0 and gives false.
            return Convert.ToInt32(Scalar("HasAnyInventoryInSubLocation", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID) ?? 0) > 0;
        }

        public static List<Tuple<int, string>> GetParentLocationsForSubLocationsForm()
        {
            // The columns are read by position, not name, so the query's first column must be the
            // int ID and its second the display name.
            return Shared().Query("GetParentLocationsForSubLocationsForm").Rows.Cast<DataRow>()
                .Select(r => Tuple.Create(Convert.ToInt32(r[0]), Convert.ToString(r[1]))).ToList();
        }

        public static List<SubLocationForItem> GetSubLocationsForItem(int ItemMasterID, bool IncludeEmpty)
        {
            // Static, so it can be called without an instance; IncludeEmpty is passed through to
            // the query unchanged.
            return FillList<SubLocationForItem>(Shared().Query("GetSubLocationsForItem", "@ItemMasterID", ItemMasterID, "@IncludeEmpty", IncludeEmpty));
        }

        public virtual List<SubLocation> GetSubLocationsSorted(int LocationID)
        {
            List<SubLocation> subLocations = FillList<SubLocation>(Query("GetSubLocations", "@LocationID", LocationID));
            // Sort uses SubLocation's own default comparison, so the order comes from that type
            // rather than from the query.
            subLocations.Sort();
            return subLocations;
        }

        public virtual void RemoveItemFromSubLocation(int ItemMasterID, int SubLocationID)
        {
            Execute("RemoveItemFromSubLocation", "@ItemMasterID", ItemMasterID, "@SubLocationID", SubLocationID);
        }
        #endregion

        #region Units of measure
        public virtual string GetDefaultPurchaseUnitOfMeasure(string ItemMasterID)
        {
            return Convert.ToString(Scalar("GetDefaultPurchaseUnitOfMeasure", "@ItemMasterID", ItemMasterID));
        }

        /// <summary>The item's units of measure with their conversion factors to its stocking unit.</summary>
        public virtual Hashtable GetUnitOfMeasureConversionFactors(string ItemMasterID)
        {
            Hashtable factors = new Hashtable();
            // Keys are unit names and values their factors; a name that appears twice keeps the
            // factor of its last row.
            foreach (DataRow row in Query("GetUnitsOfMeasureForItemMaster", "@ItemMasterID", ItemMasterID).Rows)
                factors[Convert.ToString(row["Name"])] = Convert.ToDouble(row["ConversionFactor"]);
            return factors;
        }

        public virtual DataTable GetUnitsOfMeasureForItemMaster(int ItemMasterID)
        {
            return Query("GetUnitsOfMeasureForItemMaster", "@ItemMasterID", ItemMasterID);
        }

        public virtual DataTable GetUomInformationForItem(int ItemMasterID)
        {
            return Query("GetUomInformationForItem", "@ItemMasterID", ItemMasterID);
        }

        public virtual DataTable GetUomInformationForItems(List<int> ItemMasterIDs)
        {
            // The IDs travel as one comma-separated string, so [3, 7, 12] is sent as "3,7,12".
            return Query("GetUomInformationForItems", "@ItemMasterIDs", string.Join(",", ItemMasterIDs));
        }

        /// <summary>
        /// Saves the added, changed and deleted units of measure of the table, a changed one with its
        /// columns as parameters (the units form: the name, factor, unit flags and Status, its delete).
        /// </summary>
        public virtual void SaveUnitsOfMeasure(DataTable Units)
        {
            // Unlike the lead-time save, GetChanges() here has no filter, so deleted rows are
            // included and need their own branch.
            DataTable changes = Units.GetChanges();
            if (changes != null)
            {
                foreach (DataRow row in changes.Rows)
                {
                    // A deleted row's current values cannot be read, so the unit ID is taken from
                    // its Original version.
                    if (row.RowState == DataRowState.Deleted)
                        Execute("DeleteUnitOfMeasure", "@UnitID", row["UnitID", DataRowVersion.Original]);
                    else
                        Execute("SaveUnitOfMeasure", RowParameters(row));
                }
            }
            // AcceptChanges also removes the deleted rows from the caller's table once their
            // deletes have been sent.
            Units.AcceptChanges();
        }

        public virtual void SaveInventoryTransactionReason(int ItemMasterID, List<string> Reasons)
        {
            // One call per reason, in list order; an empty list sends nothing.
            foreach (string reason in Reasons)
                Execute("SaveInventoryTransactionReason", "@ItemMasterID", ItemMasterID, "@Reason", reason);
        }

        /// <summary>Converts the item's purchase lot quantities by the factor (a new stocking unit).</summary>
        public virtual void ConvertPurchaseLotQuantities(double Factor, int ItemMasterID)
        {
            // The factor is applied by the database to every purchase lot of the item, not to a
            // single lot.
            Execute("ConvertPurchaseLotQuantities", "@Factor", Factor, "@ItemMasterID", ItemMasterID);
        }
        #endregion

        #region Inventory counts
        public virtual DataTable GetInventoryCounts(bool IncludeClosed, bool IncludeConfirmed)
        {
            return Query("GetInventoryCounts", "@IncludeClosed", IncludeClosed, "@IncludeConfirmed", IncludeConfirmed);
        }

        public virtual DataTable GetInventoryCountParts(int InventoryCountID, bool OnlyCounted)
        {
            return Query("GetInventoryCountParts", "@InventoryCountID", InventoryCountID, "@OnlyCounted", OnlyCounted);
        }

        public virtual DataTable GetInventoryCountPartsTags(int InventoryCountID)
        {
            return Query("GetInventoryCountPartsTags", "@InventoryCountID", InventoryCountID);
        }

        public virtual DataTable GetInventoryCountVarianceReasons(bool ActiveOnly)
        {
            return Query("GetInventoryCountVarianceReasons", "@ActiveOnly", ActiveOnly);
        }

        public virtual DataTable GetNewInventoryCountParts(List<int> ItemMasterIDs, int BranchID)
        {
            // The item IDs are joined into one comma-separated string, the same way as in
            // GetUomInformationForItems.
            return Query("GetNewInventoryCountParts", "@ItemMasterIDs", string.Join(",", ItemMasterIDs), "@BranchID", BranchID);
        }

        /// <summary>Saves the count's header row, deletes its deleted parts (a part's delete takes its tags), then saves its parts and their tags (none when null), each with its own columns as parameters
        /// (its name, dates, flags; a part's location, unit and count, a tag's number and count) and the count's ID.</summary>
        public virtual void SaveInventoryCount(DataRow InventoryCount, DataTable Parts, DataTable PartsTags)
        {
            // The header is saved first, then deleted parts, then current parts and tags. Select()
            // without arguments returns every current row, unchanged ones included, so all parts
            // and tags are resent each time. No AcceptChanges is called, so the caller's row
            // states stay as they were.
            Execute("SaveInventoryCount", RowParameters(InventoryCount));
            // Only Select with DataViewRowState.Deleted returns deleted rows; their IDs must come
            // from the Original version because current values are gone.
            foreach (DataRow part in Parts == null ? new DataRow[0] : Parts.Select(null, null, DataViewRowState.Deleted))
                Execute("DeleteInventoryCountPart", "@InventoryCountPartID", part["InventoryCountPartID", DataRowVersion.Original]);
            foreach (DataRow part in Parts == null ? new DataRow[0] : Parts.Select())
                Execute("SaveInventoryCountPart", CountLineParameters(InventoryCount, part));
            foreach (DataRow tag in PartsTags == null ? new DataRow[0] : PartsTags.Select())
                Execute("SaveInventoryCountPartTag", CountLineParameters(InventoryCount, tag));
        }

        private static object[] CountLineParameters(DataRow InventoryCount, DataRow Line)
        {
            return new object[] { "@InventoryCountID", InventoryCount["InventoryCountID"] }.Concat(Line.Table.Columns.Cast<DataColumn>()
                .Where(c => c.ColumnName != "InventoryCountID").SelectMany(c => new[] { "@" + c.ColumnName, Line[c] })).ToArray();
        }
        #endregion

        #region Purchase lots, vendors and purchase orders
        /// <summary>The lots in a table named PurchaseLots, where the lot list and the lots form read them.</summary>
        public virtual DataSet GetPurchaseLots(string PurchaseOrderID)
        {
            // Both lot queries share PurchaseLots so the first table always carries the name
            // PurchaseLots.
            return PurchaseLots(QuerySet("GetPurchaseLots", "@PurchaseOrderID", PurchaseOrderID));
        }

        public virtual DataSet GetPurchaseLotsByItem(int ItemMasterID)
        {
            return PurchaseLots(QuerySet("GetPurchaseLotsByItem", "@ItemMasterID", ItemMasterID));
        }

        private static DataSet PurchaseLots(DataSet Lots)
        {
            // A data set with no tables is returned as it came, without error.
            if (Lots.Tables.Count > 0)
                Lots.Tables[0].TableName = "PurchaseLots";
            return Lots;
        }

        /// <summary>Saves the added and changed purchase lots of the data set's first table, each with its columns as parameters (the lot list: ID, item, order, received quantity and cost, ...).</summary>
        public virtual void SavePurchaseLots(DataSet PurchaseLots)
        {
            // Only the first table is read; with no table there are no changes and nothing is
            // sent.
            DataTable changes = PurchaseLots.Tables.Count > 0 ? PurchaseLots.Tables[0].GetChanges(DataRowState.Added | DataRowState.Modified) : null;
            if (changes != null)
            {
                foreach (DataRow row in changes.Rows)
                    Execute("SavePurchaseLot", RowParameters(row));
            }
            // AcceptChanges is called on the whole data set, so rows in any other table are also
            // marked Unchanged.
            PurchaseLots.AcceptChanges();
        }

        /// <summary>Recomputes the item's average cost after the quantity received on the date.</summary>
        public virtual void UpdatePurchaseLotAverageCost(string ItemID, DateTime ReceivedDate, double ReceivedQuantity)
        {
            Execute("UpdatePurchaseLotAverageCost", "@ItemID", ItemID, "@ReceivedDate", ReceivedDate, "@ReceivedQuantity", ReceivedQuantity);
        }

        /// <summary>Recomputes the item's average cost from its purchase lots (all of them, or the received ones) and returns it.</summary>
        public virtual object UpdatePurchaseLotAverageCost(int ItemID, bool IncludeUnreceived)
        {
            // The scalar is returned as the database gives it, so callers must handle null or
            // DBNull themselves.
            return Scalar("UpdatePurchaseLotAverageCostForItem", "@ItemID", ItemID, "@IncludeUnreceived", IncludeUnreceived);
        }

        public virtual DataTable GetVendor(string VendorID)
        {
            return Query("GetVendor", "@VendorID", VendorID);
        }

        public virtual DataTable GetPurchaseOrder(string ID, byte Status)
        {
            return Query("GetPurchaseOrder", "@ID", ID, "@Status", Status);
        }

        public virtual DataTable GetPurchaseOrder(string WorkOrderID, byte Status, string PartSequenceID)
        {
            return Query("GetPurchaseOrderForPart", "@WorkOrderID", WorkOrderID, "@Status", Status, "@PartSequenceID", PartSequenceID);
        }

        /// <summary>The order (the revised purchasing model every caller reads: the editor, FormEditPurchaseOrder, the search and
        /// print list, the lot editor) and, asked for, its lines (the procedure's second table).</summary>
        public virtual TormeVex.Purchasing.PurchaseOrder LoadPurchaseOrder(int PurchaseOrderID, bool LoadLines)
        {
            DataSet set = QuerySet("LoadPurchaseOrder", "@PurchaseOrderID", PurchaseOrderID, "@LoadLines", LoadLines);
            // A missing first table or an empty one both mean no order, and null is returned.
            if (set.Tables.Count == 0 || set.Tables[0].Rows.Count == 0)
                return null;
            TormeVex.Purchasing.PurchaseOrder order = FillObject<TormeVex.Purchasing.PurchaseOrder>(set.Tables[0].Rows[0]);
            // Lines are mapped only when they were asked for and the second table came back;
            // otherwise PurchasedPartsGroups keeps whatever FillObject left in it.
            if (LoadLines && set.Tables.Count > 1)
                order.PurchasedPartsGroups = FillList<TormeVex.Purchasing.PurchasedPartsGroup>(set.Tables[1]);
            return order;
        }

        /// <summary>Saves the order's header and lines; a new order takes the ID the procedure returns.</summary>
        public virtual void SavePurchaseOrder(TormeVex.Purchasing.PurchaseOrder PurchaseOrder, bool InternalRequisition)
        {
            // Query is used rather than Execute because the first cell of the first returned row
            // carries the new order's ID.
            DataTable table = Query("SavePurchaseOrder", "@PurchaseOrderID", PurchaseOrder.PurchaseOrderID, "@VendorID", PurchaseOrder.VendorID,
                "@ShippingAddressID", PurchaseOrder.ShippingAddressID, "@ShippingMethod", PurchaseOrder.ShippingMethod,
                "@FreeOnBoardID", PurchaseOrder.FreeOnBoardID, "@ShippingCost", PurchaseOrder.ShippingCost, "@CurrencyID", PurchaseOrder.CurrencyID,
                "@Status", (int)PurchaseOrder.Status, "@PurchaseDate", PurchaseOrder.PurchaseDate, "@ExpectedDate", PurchaseOrder.ExpectedDate,
                "@VendorInvoiceNumber", PurchaseOrder.VendorInvoiceNumber, "@Comment", PurchaseOrder.Comment, "@IsOutstanding", PurchaseOrder.IsOutstanding,
                "@VendorShipmentID", PurchaseOrder.VendorShipmentID, "@InternalRequisition", InternalRequisition);
            // The ID is replaced only for a new order (ID 0), and before the lines are saved, so
            // every line is saved under the new ID.
            if (table.Rows.Count > 0 && PurchaseOrder.PurchaseOrderID == 0)
                PurchaseOrder.PurchaseOrderID = Convert.ToInt32(table.Rows[0][0]);
            // Each line is saved as it stands; lines missing from the list are not deleted here.
            foreach (TormeVex.Purchasing.PurchasedPartsGroup line in PurchaseOrder.PurchasedPartsGroups)
            {
                Execute("SavePurchasedPartsGroup", "@PurchaseOrderID", PurchaseOrder.PurchaseOrderID, "@PurchasedPartsGroupID", line.PurchasedPartsGroupID,
                    "@ItemMasterID", line.ItemMasterID, "@PartOrder", line.PartOrder, "@Quantity", line.Quantity, "@BaseCost", line.BaseCost,
                    "@Status", (int)line.Status, "@Comment", line.Comment);
            }
        }
        #endregion

        #region Work orders and assemblies to transfer
        /// <summary>The work orders of the ID list (or of the container), for an inventory transfer.</summary>
        public virtual List<WorkOrder> GetWorkorder(string IDs, int ContainerID, bool Loaded, bool FromContainer, bool IncludeShipped)
        {
            // IDs is passed as a single text value, and ContainerID and FromContainer go with it,
            // so the query can select by list or by container.
            return FillList<WorkOrder>(Query("GetWorkordersForTransfer", "@IDs", IDs, "@ContainerID", ContainerID, "@Loaded", Loaded,
                "@FromContainer", FromContainer, "@IncludeShipped", IncludeShipped));
        }

        /// <summary>The assemblies of the ID list (or of the container), for an inventory transfer.</summary>
        public virtual List<AssemblySequence> GetAssembly(string IDs, int ContainerID, bool Loaded, bool FromContainer, bool IncludeShipped)
        {
            return FillList<AssemblySequence>(Query("GetAssembliesForTransfer", "@IDs", IDs, "@ContainerID", ContainerID, "@Loaded", Loaded,
                "@FromContainer", FromContainer, "@IncludeShipped", IncludeShipped));
        }

        /// <summary>The work orders or assemblies whose number matches the text.</summary>
        public virtual List<object> SearchAssemblyWO(string SearchText, int ContainerID, ItemTypeInventoryTransfer ItemType, bool FromContainer)
        {
            DataTable table = Query("SearchAssemblyWO", "@SearchText", SearchText, "@ContainerID", ContainerID, "@ItemType", (int)ItemType, "@FromContainer", FromContainer);
            // The same result table is mapped to AssemblySequence for the Assembly type and to
            // WorkOrder for any other type, then boxed as object, so callers must cast by the
            // ItemType they passed.
            return ItemType == ItemTypeInventoryTransfer.Assembly
                ? FillList<AssemblySequence>(table).Cast<object>().ToList()
                : FillList<WorkOrder>(table).Cast<object>().ToList();
        }
        #endregion
    }
}
