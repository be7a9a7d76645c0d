using System;
using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    /// <summary>Mull-to-line-item map; a mull in no grouping falls back to DefaultLineItemID.</summary>
    public class MullLineItemList : List<MullLineItem>
    {
        public Guid DefaultLineItemID { get; set; }

        public Guid GetLineItemID(Guid mullID)
        {
            MullLineItem mullLineItem = Find(delegate(MullLineItem item) { return item.MullID == mullID; });
            return mullLineItem != null ? mullLineItem.LineItemID : DefaultLineItemID;
        }
    }
}
