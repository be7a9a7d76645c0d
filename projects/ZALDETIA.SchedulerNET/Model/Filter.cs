using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>What a search filter of the shipping and component screens matches on.</summary>
    public enum FilterType
    {
        oSONumber,
        oShipmentNumber,
        oScheduledDatesSalesOrderSchedule,
        oCustomer,
        WorkOrderId,
        Customer,
        WOSalesOrderNumber,
        ShipmentNumber,
        PartNumber,
        ShipDate,
        Invoiced
    }

    /// <summary>One search filter: its type and its value (a text, a pair of bounds or a list, as the type takes).</summary>
    public class Filter
    {
        public FilterType Type { get; set; }
        public object Value { get; set; }
    }

    public class FilterList : List<Filter>
    {
    }
}
