using System;
using TormeVex.Quotation;

namespace TormeVex.Inventory
{
    public partial class MultiLevelBOMFlatList
    {
        /// <summary>
        /// Turns the BOMs of the master's lines (each line's BOMXML) into costs and weights per line, priced
        /// from the server database as of the order date (016's CallConfigurator). No reader of BOMXML
        /// exists in the build yet, so the costing fails plainly rather than return made-up costs.
        /// </summary>
        public static void GenerateCostInformation(clsLineItemMaster lineItemMaster, string connectionString, DateTime orderDate, MultiLevelBOMFlatListByLine bomInfoByLine)
        {
            throw new NotSupportedException("The line items' BOM XML has no reader in this build: no costs are generated.");
        }
    }
}
