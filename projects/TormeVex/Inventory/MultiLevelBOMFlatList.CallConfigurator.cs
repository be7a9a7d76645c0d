using System;
using TormeVex.Quotation;

namespace TormeVex.Inventory
{
    public partial class MultiLevelBOMFlatList
    {
        /// <summary>
        /// Turns the BOMs of the master's lines (each line's BOMXML) into costs and weights per line, priced
        /// from the server database as of the order date (CallOldParadigm's CallConfigurator). The parts are priced by
        /// the server's CalculatePartCostFromBOM procedure (CostingFunctions.GetPartsCostFromBOM),
        /// which no project holds, so the costing fails plainly rather than return made-up costs.
        /// </summary>
        public static void GenerateCostInformation(clsLineItemMaster lineItemMaster, string connectionString, DateTime orderDate, MultiLevelBOMFlatListByLine bomInfoByLine)
        {
            throw new NotSupportedException("The parts' costs come from the server's CalculatePartCostFromBOM procedure, which no part holds: no costs are generated.");
        }
    }
}
