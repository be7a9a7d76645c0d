/*
 * Runs the purchase order search and loads the lists its screens choose from. SearchForPONumber
 * hands every criterion of the search object to one stored procedure and wraps the rows in a
 * POLimitedInfoList. Vendors come straight from a procedure, while branches are rebuilt as ID and
 * name pairs from GetBranches' table. A last call reads a single value telling whether an order
 * serves an internal requisition.
 */
using System;
using System.Data;
using TormeVex;
using TormeVex.Inventory;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's FormPurchaseOrderSearch and FormPrintFaxPurchaseOrders). The purchase order search's calls.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The orders the criteria find: a row per order and sales order pair, grouped by PO number.</summary>
        public virtual POLimitedInfoList SearchForPONumber(POSearchData Search)
        {
            POLimitedInfoList orders = new POLimitedInfoList();
            // Enum criteria go as integers, the nullable ones through int? so an unset one stays
            // null; every date range goes through NullDate, as the journal search's dates do.
            orders.AddRange(FillList<POLimitedInfo>(Query("SearchForPONumber", "@PONumber", Search.PONumber, "@SONumber", Search.SONumber,
                "@WONumber", Search.WONumber, "@PartNumber", Search.PartNumber, "@Comment", Search.Comment, "@POComment", Search.POComment,
                "@VendorInvoiceNumber", Search.VendorInvoiceNumber, "@VendorShipment", Search.VendorShipment, "@ClientName", Search.ClientName,
                "@ClientNumber", Search.ClientNumber, "@Status", (int?)Search.SearchStatus, "@PurchaseOrderType", (int)Search.PurchaseOrderType,
                "@BranchID", Search.BranchID, "@VendorID", Search.VendorID, "@StartDate", NullDate(Search.StartDate), "@EndDate", NullDate(Search.EndDate),
                "@ExpectedStartDate", NullDate(Search.ExpectedStartDate), "@ExpectedEndDate", NullDate(Search.ExpectedEndDate),
                "@HoldStartDate", NullDate(Search.HoldStartDate), "@HoldEndDate", NullDate(Search.HoldEndDate), "@Outstanding", (int)Search.IsOutstanding,
                "@ParentBranchIDs", Search.ParentBranchID, "@ShippingBranchIDs", Search.ShippingBranches, "@ManufacturingBranchIDs", Search.ManufacturingBranches,
                "@AwaitingAcceptance", Search.AwaitingAcceptance, "@Confirmed", Search.Confirmed, "@IsSent", Search.IsSent, "@POMethod", (int?)Search.POMethod,
                "@ExcludeNonePOMethod", Search.ExcludeNonePOMethod, "@FilterCancelled", Search.FilterCancelled)));
            return orders;
        }

        /// <summary>
        /// Unlike the overload taking a VendorID, this one passes the procedure no parameters.
        /// </summary>
        public virtual VendorLimitedInfoList GetAllVendorsLimitedInfo()
        {
            VendorLimitedInfoList vendors = new VendorLimitedInfoList();
            vendors.AddRange(FillList<VendorLimitedInfo>(Query("GetAllVendorsLimitedInfo")));
            return vendors;
        }

        /// <summary>The branches of GetBranches as named IDs.</summary>
        public virtual NameIntList GetAllBranches()
        {
            NameIntList branches = new NameIntList();
            // Each row must carry BranchID and Name; Convert.ToString turns a DBNull name into an
            // empty string.
            foreach (DataRow row in GetBranches().Rows)
                branches.Add(new NameInt { ID = Convert.ToInt32(row["BranchID"]), Name = Convert.ToString(row["Name"]) });
            return branches;
        }

        public virtual bool IsPurchaseOrderForInternalRequisition(int PurchaseOrderID)
        {
            // A null from Scalar is read as false.
            return Convert.ToBoolean(Scalar("IsPurchaseOrderForInternalRequisition", "@PurchaseOrderID", PurchaseOrderID) ?? false);
        }
    }
}
