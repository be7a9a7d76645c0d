using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>The kinds of search filter a schedule's order search is narrowed by.</summary>
    public enum FilterType
    {
        oSONumber = 0,
        oShipmentNumber = 1,
        oScheduledDatesSalesOrderSchedule = 2,
        oCustomer = 3,
        // ZALDETIA.SchedulerNET's container list.
        ContainerCode,
        ContainerType,
        ContainerBranch,
        ContainerIsActive,
        // ZALDETIA.SchedulerNET's components search and pick list.
        WorkOrderId,
        Customer,
        WOSalesOrderNumber,
        ShipmentNumber,
        PartNumber,
        ShipDate,
        Invoiced
    }

    /// <summary>One search filter of an order search: its kind and value.</summary>
    public class Filter
    {
        public FilterType Type { get; set; }
        public object Value { get; set; }
    }

    /// <summary>The search filters an order search applies together.</summary>
    public class FilterList : List<Filter>
    {
    }
}
