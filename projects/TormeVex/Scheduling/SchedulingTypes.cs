using System;

namespace TormeVex.Scheduling
{
    /// <summary>
    /// Basic search modes
    /// </summary>
    public enum BasicSearchTypes
    {
        /// <summary>
        /// None applies no filter. Include and Exclude keep or drop the matching items.
        /// </summary>
        None = 0,
        Include = 1,
        Exclude = 2
    }

    /// <summary>
    /// A line item paired with its work order
    /// </summary>
    public struct PairOfID
    {
        /// <summary>
        /// A default PairOfID has Guid.Empty and 0, since a struct cannot require either field to
        /// be set.
        /// </summary>
        public Guid LineItemID;
        public int WorkOrderID;
    }

    /// <summary>
    /// Report filters
    /// </summary>
    public enum ReportFilter
    {
        None = 0,
        FortyTopIG = 1,
        FortyBottomIG = 2,
        FortyFixed = 3,
        DoubleHung = 4
    }

    /// <summary>
    /// Ship date search modes
    /// </summary>
    public enum ShipDateSearchTypes
    {
        /// <summary>
        /// Only Range needs two dates. After, Before and Date use one, and AnyDate and Today use
        /// none.
        /// </summary>
        AnyDate = 0,
        Today = 1,
        After = 2,
        Before = 3,
        Range = 4,
        Date = 5
    }
}
