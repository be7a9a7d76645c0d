using System;
using System.Collections.Generic;

namespace TormeVex.Purchasing
{
    /// <summary>Which way a purchase order line moves in its list.</summary>
    public enum DirectionToMove
    {
        UP_IN_LIST,
        DOWN_IN_LIST,
        UP = UP_IN_LIST,
        DOWN = DOWN_IN_LIST
    }

    /// <summary>What a vendor discount filter matches: an item, a range of values, or a quantity.</summary>
    public enum VendorDiscountFilterType : byte
    {
        Item,
        Range,
        Quantity,
        PPG
    }

    /// <summary>What the scheduler's screens hand on when they ask for a purchase order to be shown.</summary>
    public class DisplayPurchaseOrderEventInfo
    {
    }
}

namespace ZALDETIA.SchedulerNET
{


    /// <summary>A purchase order's number, vendor and status, as the print and fax list shows them.</summary>
    public class POLimitedInfo
    {
    }

    public class POLimitedInfoList : List<POLimitedInfo> { }

    /// <summary>The purchasing screen, as the purchasing report and controls see it.</summary>
    public interface IPurchasing
    {
    }
}
