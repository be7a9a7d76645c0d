/*
 * Wraps the stored procedures for purchase orders, their purchased parts and the part lookups,
 * sending named parameters through the one scheduler data access it holds. Each method either
 * returns the procedure's table as is, reads values from the first row, or turns each row into a
 * PurchasedPart through BaseDataAccess.FillObject. GetNextPurchaseOrderNumber and
 * SavePurchaseOrder both pass their number and read stamp by reference or by value, so a caller
 * can carry the stamp from the first into the second. GetPartExpectedDate builds the Hashtable
 * whose keys UpdatePurchasedPart reads back.
 */
using System;
using System.Collections;
using System.Data;
using TormeVex.Purchasing;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The purchase order data access of the purchasing screens: purchase orders, their purchased
    /// parts and the lookups a part needs (vendors, branches, expected dates). It runs through the
    /// scheduler data access it is given, on the scheduler database.
    /// </summary>
    public class TempDataAccess
    {
        /// <summary>
        /// Every call in the class goes through this instance; the constructor does not check it,
        /// so a null passed in fails only at the first query.
        /// </summary>
        private readonly BaseDataAccess m_oDA;

        /// <summary>On a scheduler data access of the last initialized configuration.</summary>
        public TempDataAccess() : this(new BaseDataAccess())
        {
        }

        public TempDataAccess(BaseDataAccess DataAccess)
        {
            m_oDA = DataAccess;
        }

        /// <summary>The next purchase order number; readStamp receives the server's row version.</summary>
        public int GetNextPurchaseOrderNumber(ref long readStamp)
        {
            // An empty result returns 0 and leaves readStamp holding whatever the caller passed
            // in.
            DataTable table = m_oDA.RunQuery("GetNextPurchaseOrderNumber");
            if (table.Rows.Count == 0)
                return 0;
            // The stamp is optional: when the column is missing or DBNull, readStamp keeps its
            // previous value.
            if (table.Columns.Contains("ReadStamp") && !table.Rows[0].IsNull("ReadStamp"))
                readStamp = Convert.ToInt64(table.Rows[0]["ReadStamp"]);
            // The number is read from the first column by position, not by name.
            return Convert.ToInt32(table.Rows[0][0]);
        }

        /// <summary>Adds the purchase order; returns its ID and sets its number.</summary>
        public string SavePurchaseOrder(ref int PurchaseOrderNumber, long ReadStamp, string VendorID, string ShippingAddressID, string ShippingMethod,
            DateTime ExpectedDate, double ShippingCost, PurchasedPartStatusEnum Status, bool IsStock, string FOBID, string VendorInvoiceNumber,
            string Comment, DateTime HoldDate, int CurrencyID, bool IsOutstanding, bool? IsSent)
        {
            // Status goes to the server as its integer value. The nullable IsSent is handed to
            // RunQuery unchanged.
            DataTable table = m_oDA.RunQuery("SavePurchaseOrder", "@PurchaseOrderNumber", PurchaseOrderNumber, "@ReadStamp", ReadStamp,
                "@VendorID", VendorID, "@ShippingAddressID", ShippingAddressID, "@ShippingMethod", ShippingMethod, "@ExpectedDate", ExpectedDate,
                "@ShippingCost", ShippingCost, "@Status", (int)Status, "@IsStock", IsStock, "@FOBID", FOBID, "@VendorInvoiceNumber", VendorInvoiceNumber,
                "@Comment", Comment, "@HoldDate", HoldDate, "@CurrencyID", CurrencyID, "@IsOutstanding", IsOutstanding, "@IsSent", IsSent);
            // With no row returned, the result is an empty ID and the caller's PurchaseOrderNumber
            // is left untouched.
            if (table.Rows.Count == 0)
                return string.Empty;
            // When the row carries the column, the caller's number is replaced by the server's
            // value. For example, passing 1005 and getting back 1006 leaves 1006 in the caller's
            // variable. The ID is always the first column.
            if (table.Columns.Contains("PurchaseOrderNumber"))
                PurchaseOrderNumber = Convert.ToInt32(table.Rows[0]["PurchaseOrderNumber"]);
            return Convert.ToString(table.Rows[0][0]);
        }

        public void UpdatePurchaseOrder(string PurchaseOrderID, int PurchaseOrderNumber, string VendorID, string ShippingAddressID, string ShippingMethod,
            DateTime ExpectedDate, double ShippingCost, PurchasedPartStatusEnum Status, string FOBID, string VendorInvoiceNumber, string Comment,
            DateTime HoldDate, int CurrencyID, bool IsOutstanding, bool? IsSent)
        {
            // Unlike SavePurchaseOrder, this call sends no read stamp and no IsStock, and it
            // ignores RunExecute's result.
            m_oDA.RunExecute("UpdatePurchaseOrder", "@PurchaseOrderID", PurchaseOrderID, "@PurchaseOrderNumber", PurchaseOrderNumber,
                "@VendorID", VendorID, "@ShippingAddressID", ShippingAddressID, "@ShippingMethod", ShippingMethod, "@ExpectedDate", ExpectedDate,
                "@ShippingCost", ShippingCost, "@Status", (int)Status, "@FOBID", FOBID, "@VendorInvoiceNumber", VendorInvoiceNumber,
                "@Comment", Comment, "@HoldDate", HoldDate, "@CurrencyID", CurrencyID, "@IsOutstanding", IsOutstanding, "@IsSent", IsSent);
        }

        /// <summary>The purchased parts of the purchase order, as PurchasedPart objects.</summary>
        public ArrayList GetPurchasedParts(string PurchaseOrderID)
        {
            return ToParts(m_oDA.RunQuery("GetPurchasedParts", "@PurchaseOrderID", PurchaseOrderID));
        }

        /// <summary>The purchased parts of a stock purchase order shipped to the branch.</summary>
        public ArrayList GetPurchasedPartsForStockPurchaseOrder(string PurchaseOrderID, string ShippingAddressID)
        {
            return ToParts(m_oDA.RunQuery("GetPurchasedPartsForStockPurchaseOrder", "@PurchaseOrderID", PurchaseOrderID, "@ShippingAddressID", ShippingAddressID));
        }

        /// <summary>
        /// Yields one PurchasedPart per row, in row order, with properties filled from matching
        /// columns. An empty table gives an empty list, never null.
        /// </summary>
        private ArrayList ToParts(DataTable table)
        {
            ArrayList parts = new ArrayList();
            foreach (DataRow row in table.Rows)
            {
                PurchasedPart part = new PurchasedPart();
                BaseDataAccess.FillObject(part, row);
                parts.Add(part);
            }
            return parts;
        }

        public void SavePurchasedParts(PurchasedPart Part)
        {
            // The part's BaseCost is what goes to the server as @Cost.
            m_oDA.RunExecute("SavePurchasedPart", "@PurchaseOrderID", Part.PurchaseOrderID, "@PartSequenceID", Part.PartSequenceID,
                "@ItemMasterID", Part.ItemMasterID, "@Quantity", Part.Quantity, "@Description", Part.Description, "@Cost", Part.BaseCost,
                "@Status", (int)Part.Status, "@VendorPartNumber", Part.VendorPartNumber, "@Comment", Part.Comment, "@GLAccountNumber", Part.GLAccountNumber,
                "@PurchasedPartOrder", Part.PurchasedPartOrder);
        }

        public void SavePurchasedPartsWorkOrderLink(PurchasedPart Part)
        {
            // Uses Part.ID, so the part must already carry the ID of a saved row for the link to
            // point at it.
            m_oDA.RunExecute("SavePurchasedPartsWorkOrderLink", "@PurchasedPartID", Part.ID, "@WorkOrderNumber", Part.WorkOrderNumber);
        }

        /// <summary>Saves a purchased part's changes, with its expected dates; false when the server refused them.</summary>
        public bool UpdatePurchasedPart(string ID, string PartSequenceID, double Quantity, string Description, double Cost, int Status,
            Hashtable PartExpectedDate, double QuantityReceived, string VendorPartNumber, string Comment, string GLAccountNumber, bool IsStock,
            string VarianceReasonID, string VarianceComment, DateTime PartPromisedDate, int PurchasedPartOrder, bool Reintegrate)
        {
            // Returns true only when RunExecute returns more than zero. A null PartExpectedDate
            // makes all three date parameters null through the null-conditional indexer. A
            // Hashtable missing one of the keys also yields null for that parameter.
            return m_oDA.RunExecute("UpdatePurchasedPart", "@ID", ID, "@PartSequenceID", PartSequenceID, "@Quantity", Quantity,
                "@Description", Description, "@Cost", Cost, "@Status", Status, "@ExpectedReceiveDate", PartExpectedDate?["ExpectedReceiveDate"],
                "@POExpectedDate", PartExpectedDate?["POExpectedDate"], "@IsOverwriteExpectedDate", PartExpectedDate?["IsOverwriteExpectedDate"], "@QuantityReceived", QuantityReceived,
                "@VendorPartNumber", VendorPartNumber, "@Comment", Comment, "@GLAccountNumber", GLAccountNumber, "@IsStock", IsStock,
                "@VarianceReasonID", VarianceReasonID, "@VarianceComment", VarianceComment, "@PartPromisedDate", PartPromisedDate,
                "@PurchasedPartOrder", PurchasedPartOrder, "@Reintegrate", Reintegrate) > 0;
        }

        public void DeletePurchasedPart(string ID)
        {
            m_oDA.RunExecute("DeletePurchasedPart", "@ID", ID);
        }

        /// <summary>
        /// The lookup methods from here on return the procedure's table unchanged, with no checks
        /// on row count.
        /// </summary>
        public DataTable GetBranches(string ItemID)
        {
            return m_oDA.RunQuery("GetBranchesForItem", "@ItemID", ItemID);
        }

        public DataTable GetVendors(string ItemID)
        {
            return m_oDA.RunQuery("GetVendorsForItem", "@ItemID", ItemID);
        }

        /// <summary>The part's expected dates (ExpectedReceiveDate, POExpectedDate) and IsOverwriteExpectedDate, by column name, as UpdatePurchasedPart saves them.</summary>
        public Hashtable GetPartExpectedDate(string PurchasedPartID)
        {
            Hashtable dates = new Hashtable();
            DataTable table = m_oDA.RunQuery("GetPartExpectedDate", "@PurchasedPartID", PurchasedPartID);
            // Adds one entry per result column, taken only from the first row. The value is null
            // when there are no rows or the cell is DBNull, so every key exists even when nothing
            // was found.
            foreach (DataColumn column in table.Columns)
                dates[column.ColumnName] = table.Rows.Count == 0 || table.Rows[0].IsNull(column) ? null : table.Rows[0][column];
            return dates;
        }

        public DataTable GetPartSeqInfo(string PartSequenceID)
        {
            return m_oDA.RunQuery("GetPartSeqInfo", "@PartSequenceID", PartSequenceID);
        }

        public string GetPartVendorID(string PartID)
        {
            DataTable table = m_oDA.RunQuery("GetPartVendorID", "@PartID", PartID);
            // No row gives the string form of Guid.Empty rather than null or an empty string, so
            // callers compare against that value.
            return table.Rows.Count == 0 ? Guid.Empty.ToString() : Convert.ToString(table.Rows[0][0]);
        }

        public DataTable GetPurchaseOrderInfo(string PartSequenceID)
        {
            return m_oDA.RunQuery("GetPurchaseOrderInfo", "@PartSequenceID", PartSequenceID);
        }
    }
}
