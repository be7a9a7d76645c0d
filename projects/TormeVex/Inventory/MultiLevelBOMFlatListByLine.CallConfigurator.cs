using System;
using System.Collections.Generic;

namespace TormeVex.Inventory
{
    /// <summary>The costed, flattened bills of a line item master, by line item ID.</summary>
    public class MultiLevelBOMFlatListByLine
    {
        public Dictionary<Guid, MultiLevelBOMFlatList> BOMInfoByLine { get; } = new Dictionary<Guid, MultiLevelBOMFlatList>();
    }
}
