using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>The parts bought for a work order.</summary>
    public class PurchaseItemList : List<PurchaseItem>
    {
    }
}
