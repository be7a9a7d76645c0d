using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>A work order's bill-of-materials entries.</summary>
    public class BOMItemList : List<BOMItem>
    {
    }
}
