using System;
using System.Data;
using TormeVex;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    public static partial class PurchaseLib
    {
        /// <summary>The purchase order grouping methods as a list for a drop-down: DisplayName (its description) and Value (the number stored).</summary>
        public static DataTable GetPurchaseOrderGroupingMethodsDataTable()
        {
            DataTable table = new DataTable("PurchaseOrderGroupingMethods");
            table.Columns.Add("DisplayName", typeof(string));
            table.Columns.Add("Value", typeof(int));
            EnumToStringUsingDescription converter = new EnumToStringUsingDescription(typeof(PurchaseOrderGroupingMethod));
            foreach (PurchaseOrderGroupingMethod method in Enum.GetValues(typeof(PurchaseOrderGroupingMethod)))
                table.Rows.Add(converter.ConvertToString(method), (int)method);
            return table;
        }
    }
}
