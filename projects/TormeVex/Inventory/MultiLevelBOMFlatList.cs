using System;
using System.Collections.Generic;

namespace TormeVex.Inventory
{
    /// <summary>Flattened bills keyed by window ID (Guid.Empty for a bill that is not a window's).</summary>
    public partial class MultiLevelBOMFlatList : Dictionary<Guid, MultiLevelBOMFlat>
    {
    }
}
