using System.Collections.Generic;
using ZALDETIA.PartsConfigurator;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The parts a product selection may offer beside the window sets: the part tree nodes of each additional database, whether parts may be added, and the parts data access.</summary>
    public class ProductSelectionPartDataParams
    {
        public ProductSelectionPartDataParams(Dictionary<int, List<PartTreeNode>> partTreeNodesByAdditionalDatabaseID, bool canAddParts,
            ZALDETIA.PartsConfigurator.Data.IDataAccess partsDataAccess)
        {
            PartTreeNodesByAdditionalDatabaseID = partTreeNodesByAdditionalDatabaseID;
            CanAddParts = canAddParts;
            PartsDataAccess = partsDataAccess;
        }

        public Dictionary<int, List<PartTreeNode>> PartTreeNodesByAdditionalDatabaseID { get; private set; }
        public bool CanAddParts { get; private set; }
        public ZALDETIA.PartsConfigurator.Data.IDataAccess PartsDataAccess { get; private set; }
    }
}
