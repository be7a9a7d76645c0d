using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (ComponentsListViewControl, the pick list of components).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>Fills the view with the line items of the configurator types and statuses that
        /// the filters keep (each filter a parameter of its own; a ship date filter is its two dates).</summary>
        public virtual void GetPickListViewItems(IView View, List<ConfiguratorTypes> ConfiguratorTypes, List<ScheduledStatus> ScheduledStatus, FilterList Filters)
        {
            List<object> parameters = new List<object>
            {
                "@ConfiguratorTypes", ConfiguratorTypes == null ? null : string.Join(",", ConfiguratorTypes.Select(t => (int)t)),
                "@ScheduledStatus", ScheduledStatus == null ? null : string.Join(",", ScheduledStatus.Select(s => (int)s))
            };
            foreach (Filter filter in Filters ?? new FilterList())
            {
                if (filter.Value is DateTime[] dates)
                    parameters.AddRange(new object[] { "@" + filter.Type + "From", dates[0], "@" + filter.Type + "To", dates[1] });
                else
                    parameters.AddRange(new object[] { "@" + filter.Type, filter.Value is InvoicedFilterStatus ? (int)filter.Value : filter.Value });
            }
            FillViewItems(View, Query("GetPickListViewItems", parameters.ToArray()), PickListTag);
        }

        private static IViewTag PickListTag(DataRow Row)
        {
            return new LineItemViewTag
            {
                ID = Convert.ToString(Row["LineItemID"]),
                WorkOrderID = Convert.ToInt32(Row["WorkOrderID"]),
                SequenceID = Convert.ToInt32(Row["WorkOrderID"]),
                Number = Convert.ToString(Row["WorkOrderNumber"])
            };
        }

        /// <summary>Every view the user may use; ExcludeDataViews leaves out the views of orders' data.</summary>
        public virtual List<IView> GetAllViewsWithUserFiltering(clsUser User, bool ExcludeDataViews)
        {
            return ViewsOf(Query("GetAllViewsWithUserFiltering", "@UserID", User == null ? (object)null : User.UserID, "@ExcludeDataViews", ExcludeDataViews));
        }

        /// <summary>The quote number of the line item's quote.</summary>
        public virtual string GetQuoteNumberDForLineItemID(Guid LineItemID)
        {
            return Convert.ToString(Scalar("GetQuoteNumberForLineItemID", "@LineItemID", LineItemID));
        }
    }
}
