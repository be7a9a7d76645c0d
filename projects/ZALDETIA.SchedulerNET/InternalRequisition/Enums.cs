/*
 * Declares small enums across several namespaces, from requisition filters and shipment states to
 * capacity kinds, shared item kinds, SQL Server releases and start-date recalculation modes.
 * Explicit values keep each member's integer fixed if members are reordered.
 */
namespace ZALDETIA.SchedulerNET.InternalRequisition
{
    public enum FilterType
    {
        InternalStatus = 0,
        PartType = 1,
        CreationDate = 2,
        PartNumber = 3,
        Vendor = 4,
        OnlyErroredQuotes = 5
    }
}
namespace ZALDETIA.SchedulerNET
{

    // Shipping
    public enum ShipmentStatus : int
    {
        NotLoaded = 0,
        PartiallyLoaded = 1,
        Loaded = 2,
        Shipped = 3,
        InTransit = 4,
        PartiallyDelivered = 5,
        // The shipping module's split of a work order into assemblies skips a cancelled shipment.
        Cancelled = 6,
        /// <summary>
        /// New, Planned and Scheduled sit above Cancelled, so a range test like status &lt;
        /// Cancelled leaves them out.
        /// </summary>
        New = 7,
        Planned = 8,
        Scheduled = 9,
        ReserveError = 10,
        ReservePending = 11
    }

    // Shipping
    public enum ShipmentViewStatus : int
    {
        All = 0,
        Planned = 1,
        Unplanned = 2
    }

    // Shipping
    public enum WeightType : int
    {
        Other = 0,
        lb = 1,
        kg = 2
    }
}
namespace ZALDETIA.SchedulerNET.Modeling
{
    public enum CapacityType
    {
        ScheduleCapacity = 0,
        SelectedCapacity = 1,
        WIPCapacity = 2
    }
}
namespace ZALDETIA.SchedulerNET.ToUser
{
    public enum ItemType
    {
        /// <summary>
        /// Numbering starts at 1, so default(ItemType) names no member; since MasterSchedule equals
        /// Schedule, ToString on 2 cannot tell them apart.
        /// </summary>
        View = 1,
        Schedule = 2,
        CustomReport = 3,
        DefaultReport = 4,
        // AddSchedule reads a master schedule's users under this name; its general tab shares them as Schedule.
        MasterSchedule = Schedule
    }
}
namespace ZALDETIA.SchedulerNET
{
    public enum SqlServerVersion
    {
        V2000 = 0,
        V2005 = 1,
        V2008 = 2,
        V2008R2 = 3,
        V2012 = 4,
        V2014 = 5,
        V2016 = 6,
        V2017 = 7,
        V2019 = 8,
        V2022 = 9,
        Newer = 10
    }

    /// <summary>
    /// Implicit values make None, Pending and All 0, 1 and 2, so None is the default.
    /// </summary>
    public enum StartDateRecalculation
    {
        None,
        Pending,
        All
    }
}
