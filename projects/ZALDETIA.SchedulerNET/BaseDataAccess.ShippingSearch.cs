using System;
using System.Collections;
using System.Data;
using System.Linq;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the shipping search and work order shipping summary (ZALDETIA.SchedulerNET.Shipping).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The clients of the orders, with their ship state (columns ID, Name, ShipState).</summary>
        public virtual ClientShipInfoList GetDistinctClientShipInfo()
        {
            ClientShipInfoList clients = new ClientShipInfoList();
            clients.AddRange(FillList<ClientShipInfo>(Query("GetDistinctClientShipInfo")));
            return clients;
        }

        /// <summary>The ship zones (states) of the orders, as text.</summary>
        public virtual ArrayList GetDistinctZones()
        {
            return new ArrayList(Query("GetDistinctZones").Rows.Cast<DataRow>().Select(r => Convert.ToString(r[0])).ToList());
        }

        /// <summary>The work orders whose number matches.</summary>
        public virtual WorkOrderList GetOrders(string WorkOrderNumber)
        {
            return WorkOrderRows(Query("GetOrders", "@WorkOrderNumber", WorkOrderNumber));
        }

        /// <summary>The shipping reports (shipping, orders to invoice, shipping without prices, packing slip).</summary>
        public virtual ActiveReport[] GetShippingReports()
        {
            return FillList<ActiveReport>(Query("GetShippingReports")).ToArray();
        }

        /// <summary>The work orders in the shipping status, ship dates (none, one or a from-to pair, as the date search type
        /// takes them), and clients and ship zones taken in or left out as their search types say.</summary>
        public virtual WorkOrderList SearchShippingWO(ShippingStatus Status, ShipDateSearchTypes ShipDateSearchType, ArrayList ShipDates,
            BasicSearchTypes ClientSearchType, ClientShipInfoList Clients, BasicSearchTypes ShipZoneSearchType, ArrayList ShipZones)
        {
            return WorkOrderRows(Query("SearchShippingWO", "@Status", (int)Status, "@ShipDateSearchType", (int)ShipDateSearchType,
                "@ShipDateFrom", ShipDates.Count > 0 ? ShipDates[0] : null, "@ShipDateTo", ShipDates.Count > 1 ? ShipDates[1] : null,
                "@ClientSearchType", (int)ClientSearchType, "@ClientIDs", string.Join(",", Clients.Select(c => c.ID)),
                "@ShipZoneSearchType", (int)ShipZoneSearchType, "@ShipZones", string.Join(",", ShipZones.Cast<object>())));
        }
    }
}
