/*
 * Vendor set-up data calls: each public method runs one scheduler stored procedure through the
 * shared Query, Scalar or Execute helpers, which open and close their own connection per call, and
 * maps the returned rows onto objects with FillObject or FillList. Several methods build on other
 * overloads: the branch lookup of an item location filters the per-item list, the ShowEmpty
 * variants prepend a blank entry to the plain lists, and GetReports hands its arguments to
 * GetAllScheduleActiveReports. Two calls can run on a connection the caller passes in. Template ID
 * lists reach the server as comma-separated text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using TormeVex.Inventory;
using ZALDETIA.InventoryManager;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's vendor set-up calls (ZALDETIA.SchedulerNET's SetupVendor and AddEditVendor).</summary>
    public partial class BaseDataAccess
    {
        public virtual TormeVex.Inventory.Vendor GetVendorInv(int VendorID)
        {
            DataTable table = Query("GetVendorInv", "@VendorID", VendorID);
            // Only the first returned row is mapped; an unknown VendorID yields null rather than
            // an empty vendor, so callers must check for null.
            return table.Rows.Count == 0 ? null : FillObject<TormeVex.Inventory.Vendor>(table.Rows[0]);
        }

        /// <summary>Adds or updates the vendor; its ID, which a new vendor takes (the vendor set-up reads it back from the vendor).</summary>
        public virtual int SaveVendor(TormeVex.Inventory.Vendor Vendor)
        {
            // The three nullable auto-PTO IDs are sent as DBNull when unset; the procedure both
            // inserts (VendorID 0) and updates, and may return the vendor's ID as a scalar.
            object id = Scalar("SaveVendor", "@VendorID", Vendor.ID, "@VendorNumber", Vendor.VendorNumber, "@Name", Vendor.Name,
                "@ContactName", Vendor.ContactName, "@Address1", Vendor.Address1, "@Address2", Vendor.Address2, "@City", Vendor.City,
                "@State", Vendor.State, "@Zip", Vendor.Zip, "@Country", Vendor.Country, "@Phone", Vendor.Phone, "@Fax", Vendor.Fax,
                "@Email", Vendor.Email, "@POFaxEmailMethod", Vendor.POFaxEmailMethod, "@VendorTermsCode", Vendor.VendorTermsCode,
                "@CurrencyID", Vendor.CurrencyID, "@APVendorNumber", Vendor.APVendorNumber, "@APVendorName", Vendor.APVendorName,
                "@APAddress1", Vendor.APAddress1, "@APAddress2", Vendor.APAddress2, "@APCity", Vendor.APCity, "@APState", Vendor.APState,
                "@APZip", Vendor.APZip, "@APCountry", Vendor.APCountry, "@APPhone", Vendor.APPhone, "@APFax", Vendor.APFax,
                "@IntegrationGroup", Vendor.IntegrationGroup, "@IntegrationAssembly", Vendor.IntegrationAssembly,
                "@IntegrationClass", Vendor.IntegrationClass, "@IntegrationFilePath", Vendor.IntegrationFilePath,
                "@MaxTotalPOCost", Vendor.MaxTotalPOCost, "@AutoCreatePTOPurchaseOrders", Vendor.AutoCreatePTOPurchaseOrders,
                "@SendAutoPTOPurchaseOrders", Vendor.SendAutoPTOPurchaseOrders,
                "@SeparateAutoPTOPurchaseOrdersBySalesOrder", Vendor.SeparateAutoPTOPurchaseOrdersBySalesOrder,
                "@AutoPTOPurchaseOrderShippingMethodID", (object)Vendor.AutoPTOPurchaseOrderShippingMethodID ?? DBNull.Value,
                "@AutoPTOPurchaseOrderFreightOnBoardID", (object)Vendor.AutoPTOPurchaseOrderFreightOnBoardID ?? DBNull.Value,
                "@AutoPTOPurchaseOrderReportID", (object)Vendor.AutoPTOPurchaseOrderReportID ?? DBNull.Value);
            // When the procedure returns nothing or DBNull, the vendor keeps the ID it had; for a
            // new vendor with ID 0 and a returned 57, Vendor.ID becomes 57 and 57 is returned.
            if (id != null && id != DBNull.Value)
                Vendor.ID = Convert.ToInt32(id);
            return Vendor.ID;
        }

        public virtual void DeleteVendor(int VendorID)
        {
            Execute("DeleteVendor", "@VendorID", VendorID);
        }

        public virtual List<VendorTermsLimitedInfo> GetAllVendorTermsComboBox()
        {
            return FillList<VendorTermsLimitedInfo>(Query("GetAllVendorTermsComboBox"));
        }

        /// <summary>The item groups as the item tree shows them.</summary>
        public virtual ArrayList GetAllInventoryItemGroupsTreeView()
        {
            // The mapped list is copied into an ArrayList for the tree view callers, which take
            // the untyped collection.
            return new ArrayList(FillList<InventoryItemGroup>(Query("GetAllInventoryItemGroupsTreeView")));
        }

        public virtual VendorPartList GetVendorPartLocationsForVendor(int VendorID)
        {
            VendorPartList parts = new VendorPartList();
            // Both part-location queries return a VendorPartList filled through AddRange; an empty
            // result gives an empty list, never null.
            parts.AddRange(FillList<VendorPart>(Query("GetVendorPartLocationsForVendor", "@VendorID", VendorID)));
            return parts;
        }

        public virtual VendorPartList GetVendorPartLocationsForItemAndVendor(int ItemID, int VendorID)
        {
            VendorPartList parts = new VendorPartList();
            parts.AddRange(FillList<VendorPart>(Query("GetVendorPartLocationsForItemAndVendor", "@ItemID", ItemID, "@VendorID", VendorID)));
            return parts;
        }

        public virtual void SaveVendorPartLocation(VendorPart Part)
        {
            // A part location is keyed by VendorID, ItemID and BranchID, the same three values
            // DeleteVendorPartLocation sends.
            Execute("SaveVendorPartLocation", "@VendorID", Part.VendorID, "@ItemID", Part.ItemID, "@BranchID", Part.BranchID,
                "@VendorPartNumber", Part.VendorPartNumber, "@VendorPartDescription", Part.VendorPartDescription, "@Cost", Part.Cost,
                "@LeadTime", Part.LeadTime, "@MaximumOrderQuantity", Part.MaximumOrderQuantity, "@MinimumReorderQuantity", Part.MinimumReorderQuantity,
                "@FixedReorderQuantity", Part.FixedReorderQuantity, "@ApplyToAllLocations", Part.ApplyToAllLocations,
                "@MaxPurchaseOrderCost", Part.MaxPurchaseOrderCost);
        }

        public virtual void DeleteVendorPartLocation(VendorPart Part)
        {
            Execute("DeleteVendorPartLocation", "@VendorID", Part.VendorID, "@ItemID", Part.ItemID, "@BranchID", Part.BranchID);
        }

        /// <summary>The item's location at the branch (null when the item is not stocked there).</summary>
        public virtual ItemLocation GetItemLocation(int BranchID, int ItemMasterID)
        {
            // Linear scan of every location of the item; the first whose BranchID matches is
            // returned, so with duplicates the earlier one wins.
            foreach (ItemLocation location in GetItemLocation(ItemMasterID))
                if (location.BranchID == BranchID)
                    return location;
            return null;
        }

        /// <summary>Records why an item's location changed, on the connection handed in.</summary>
        public virtual void SaveInventoryTransactionReason(int ItemMasterID, int BranchID, string Reason, System.Data.SqlClient.SqlConnection Connection)
        {
            // The command runs on the caller's connection, which must already be open; it is
            // neither opened nor closed here, so the caller controls its lifetime.
            Procedure(Connection, "SaveInventoryTransactionReason", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID, "@Reason", Reason).ExecuteNonQuery();
        }

        /// <summary>The PO ship methods, after an empty one when ShowEmpty.</summary>
        public virtual List<POShipMethod> GetAllPOShipMethod(bool ShowEmpty)
        {
            List<POShipMethod> methods = GetAllPOShipMethod();
            // The blank entry is inserted at index 0 of the list the overload returned, so it
            // shows first; without ShowEmpty that list is returned unchanged.
            if (ShowEmpty)
                methods.Insert(0, new POShipMethod());
            return methods;
        }

        /// <summary>The free-on-board terms, after an empty one when ShowEmpty.</summary>
        public virtual List<FreeOnBoard> GetAllFreeOnBoard(bool ShowEmpty)
        {
            List<FreeOnBoard> terms = GetAllFreeOnBoard();
            if (ShowEmpty)
                terms.Insert(0, new FreeOnBoard());
            return terms;
        }

        /// <summary>The reports of the type the user may run, with their definitions: the callers print or view what they pick.</summary>
        public virtual ArrayList GetReports(SchedulerActiveReportTypes Type, clsUser User)
        {
            // Only reorders the arguments for GetAllScheduleActiveReports, passing true as its
            // first one.
            return GetAllScheduleActiveReports(true, User, Type);
        }

        /// <summary>The currencies by ID; DefaultCurrencyID takes the one flagged as default.</summary>
        public virtual Dictionary<int, string> GetCurrencies(ref int DefaultCurrencyID)
        {
            Dictionary<int, string> currencies = new Dictionary<int, string>();
            foreach (DataRow row in Query("GetCurrencies").Rows)
            {
                // Rows missing either the ID or the name are skipped, so they are neither listed
                // nor eligible as the default.
                if (row.IsNull("CurrencyID") || row.IsNull("CurrencyName"))
                    continue;
                // Dictionary.Add throws ArgumentException if the procedure returns the same
                // CurrencyID twice.
                currencies.Add(Convert.ToInt32(row["CurrencyID"]), row["CurrencyName"].ToString());
                // DefaultCurrencyID keeps its incoming value when no row is flagged; when several
                // are flagged, the last one read wins.
                if (!row.IsNull("IsDefaultCurrency") && Convert.ToBoolean(row["IsDefaultCurrency"]))
                    DefaultCurrencyID = Convert.ToInt32(row["CurrencyID"]);
            }
            return currencies;
        }

        public virtual List<string> GetIntegrationGroups()
        {
            List<string> groups = new List<string>();
            // Only the first column is read; null values are dropped, so the list can be shorter
            // than the result.
            foreach (DataRow row in Query("GetIntegrationGroups").Rows)
                if (!row.IsNull(0))
                    groups.Add(row[0].ToString());
            return groups;
        }

        /// <summary>The dealer vendors (ID, Name, Status, VendorType, IconComp) the vendor may be associated with.</summary>
        public virtual DataTable GetDealerVendors(int VendorID)
        {
            return Query("GetDealerVendors", "@VendorID", VendorID);
        }

        /// <summary>The dealer vendor the vendor is associated with (0: none).</summary>
        public virtual int GetDealerVendorAssocation(int VendorID, System.Data.SqlClient.SqlConnection Connection, bool CloseConnection)
        {
            // With no connection the call opens its own through Scalar; with one, the procedure
            // runs on that already open connection.
            object id = Connection == null ? Scalar("GetDealerVendorAssocation", "@VendorID", VendorID)
                : Procedure(Connection, "GetDealerVendorAssocation", "@VendorID", VendorID).ExecuteScalar();
            // A passed-in connection is closed only when CloseConnection is true, letting the
            // caller reuse it for later calls.
            if (Connection != null && CloseConnection)
                Connection.Close();
            // Null or DBNull maps to 0, meaning no association; a returned 12 gives 12.
            return id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id);
        }

        public virtual void UpdateDealerVendorAssociation(int VendorID, int DealerVendorID, string Name, byte Type, byte Status, byte[] IconComp, DealerVendorAction Action)
        {
            // A null icon is sent as DBNull, and the action enum is sent as its integer value.
            Execute("UpdateDealerVendorAssociation", "@VendorID", VendorID, "@DealerVendorID", DealerVendorID, "@Name", Name, "@Type", Type,
                "@Status", Status, "@IconComp", (object)IconComp ?? DBNull.Value, "@Action", (int)Action);
        }

        public virtual DataTable GetDiscountTemplatesForVendor(int VendorID)
        {
            return Query("GetDiscountTemplatesForVendor", "@VendorID", VendorID);
        }

        public virtual DataTable GetLandedCostTemplatesForVendorSetup(int VendorID)
        {
            return Query("GetLandedCostTemplatesForVendorSetup", "@VendorID", VendorID);
        }

        /// <summary>The vendor's landed cost templates: TemplateIDs, comma separated.</summary>
        public virtual void UpdateVendorsToLandedCostTemplates(int VendorID, string TemplateIDs)
        {
            // Here the caller supplies the already joined ID text, unlike the discount variant
            // below, which joins a List<int> itself.
            Execute("UpdateVendorsToLandedCostTemplates", "@VendorID", VendorID, "@TemplateIDs", TemplateIDs);
        }

        public virtual void UpdateVendorsToDiscountTemplates(int VendorID, List<int> TemplateIDs)
        {
            // The IDs are joined with commas, so {3, 7, 9} becomes "3,7,9" and an empty list sends
            // an empty string; string.Join throws ArgumentNullException on a null list.
            Execute("UpdateVendorsToDiscountTemplates", "@VendorID", VendorID, "@TemplateIDs", string.Join(",", TemplateIDs));
        }

        public virtual void UpdateVendorPartLocationsToLandedCostTemplates(int VendorID, int ItemID, int BranchID, string TemplateIDs)
        {
            // The per-part-location variant identifies the location by VendorID, ItemID and
            // BranchID, matching SaveVendorPartLocation.
            Execute("UpdateVendorPartLocationsToLandedCostTemplates", "@VendorID", VendorID, "@ItemID", ItemID, "@BranchID", BranchID, "@TemplateIDs", TemplateIDs);
        }

        public virtual void UpdateVendorPartLocationsToDiscountTemplates(int VendorID, int ItemID, int BranchID, List<int> TemplateIDs)
        {
            // Same comma joining as the vendor-level discount call, applied to one part location.
            Execute("UpdateVendorPartLocationsToDiscountTemplates", "@VendorID", VendorID, "@ItemID", ItemID, "@BranchID", BranchID,
                "@TemplateIDs", string.Join(",", TemplateIDs));
        }
    }
}
