using System;
using System.Data;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (the discount control and PurchasingClassLibrary). Builds vendor discounts from template rows, as LandedCostLib builds landed costs.</summary>
    public static class VendorDiscountLib
    {
        /// <summary>A discount from a template or purchase order row, with its template's filter rows and related item master IDs (rows of other templates are skipped).</summary>
        public static VendorDiscount CreateDiscountFromDataRow(DataRow Row, DataTable Filters, DataTable RelatedItemMasterIDs)
        {
            VendorDiscount discount = BaseDataAccess.FillObject<VendorDiscount>(Row);
            if (Filters != null)
            {
                foreach (DataRow filterRow in Filters.Rows)
                {
                    if (OfTemplate(filterRow, discount.VendorDiscountTemplateID))
                        discount.Filters.Add(BaseDataAccess.FillObject<VendorDiscountFilter>(filterRow));
                }
            }
            if (RelatedItemMasterIDs != null && RelatedItemMasterIDs.Columns.Contains("ItemMasterID"))
            {
                foreach (DataRow idRow in RelatedItemMasterIDs.Rows)
                {
                    if (OfTemplate(idRow, discount.VendorDiscountTemplateID) && !idRow.IsNull("ItemMasterID"))
                        discount.RelatedItemMasterIDs.Add(Convert.ToInt32(idRow["ItemMasterID"]));
                }
            }
            return discount;
        }

        private static bool OfTemplate(DataRow Row, int TemplateID)
        {
            return !Row.Table.Columns.Contains("VendorDiscountTemplateID") || Row.IsNull("VendorDiscountTemplateID")
                || Convert.ToInt32(Row["VendorDiscountTemplateID"]) == TemplateID;
        }
    }
}
