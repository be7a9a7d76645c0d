using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex.Scheduling;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The calls of ZALDETIA.SchedulerNET's shipping schedule (the work order manager): its views, saved search filters and date values.</summary>
    public partial class BaseDataAccess
    {
        public virtual IView GetViewByName(string ViewName)
        {
            DataTable table = Query("GetViewByName", "@ViewName", ViewName);
            if (table.Rows.Count == 0)
                return null;
            return ViewOf(table.Rows[0]);
        }

        /// <summary>The views of the type that the user may use; ExcludeDataViews leaves out the views of orders' data.</summary>
        public virtual ArrayList GetAllViewsForSpecificViewTypeWithUserFiltering(ViewTypes ViewType, clsUser User, bool ExcludeDataViews)
        {
            return new ArrayList(ViewsOf(Query("GetAllViewsForSpecificViewTypeWithUserFiltering", "@ViewType", (int)ViewType,
                "@UserID", User == null ? (object)null : User.UserID, "@ExcludeDataViews", ExcludeDataViews)));
        }

        /// <summary>Target becomes a copy of Source, unless Source is missing or is Target itself.</summary>
        public virtual void CloneViewNotSame(IView Source, ref IView Target)
        {
            if (Source != null && !ReferenceEquals(Source, Target))
                Target = Source.CloneMe();
        }

        /// <summary>The search filter saved for the view on the tab (a view serialization); empty when none is.</summary>
        public virtual string LoadSearchFilter(int ViewID, CurrentTab Tab)
        {
            DataTable table = Query("LoadSearchFilter", "@ViewID", ViewID, "@Tab", (int)Tab);
            return table.Rows.Count == 0 || table.Rows[0].IsNull(0) ? string.Empty : Convert.ToString(table.Rows[0][0]);
        }

        /// <summary>Saves the view's search filter for the tab, or deletes it.</summary>
        public virtual void SaveSearchFilter(string Serialization, int ViewID, bool Delete, CurrentTab Tab)
        {
            Execute("SaveSearchFilter", "@Serialization", Serialization, "@ViewID", ViewID, "@Delete", Delete, "@Tab", (int)Tab);
        }

        /// <summary>With a saved search filter, NewView is a copy of View holding it and View becomes that copy; else NewView is View.
        /// The saved filter holds no rows: the copy keeps View's rows, whose tags the shipping schedule matches by reference.</summary>
        public virtual void CreateNewView(ref IView View, ref IView NewView, string SearchFilter)
        {
            NewView = View;
            if (!string.IsNullOrEmpty(SearchFilter))
            {
                NewView = View.CloneMe();
                NewView.LoadSerialization(SearchFilter);
                NewView.ViewItems = View.ViewItems;
                View = NewView;
            }
        }

        /// <summary>The date of the kind given (or DateTime.MinValue) of the item whose ID is given; Type names the item's table.</summary>
        public virtual DateTime GetDateValueFromData(string ID, byte Type, FilterTypeDateSchedule DateType)
        {
            DataTable table = Query("GetDateValueFromData", "@ID", ID, "@Type", Type, "@DateType", (int)DateType);
            return table.Rows.Count == 0 || table.Rows[0].IsNull(0) ? DateTime.MinValue : Convert.ToDateTime(table.Rows[0][0]);
        }

        /// <summary>Writes the value (a date, or a shipping method's ID) of the kind given to each item.</summary>
        public virtual void UpdateDateValueFromData(List<IViewTag> Items, ViewTypes ViewType, object Value, FilterTypeDateSchedule DateType)
        {
            Execute("UpdateDateValueFromData", "@IDs", string.Join(",", Items.Select(t => t.ID)), "@ViewType", (int)ViewType, "@Value", Value, "@DateType", (int)DateType);
        }

        /// <summary>Fills the view with the orders in the filter's statuses that the filters select.</summary>
        public virtual void GetOrdersWithStatus(IView View, StatusFilter Status, FilterList Filters)
        {
            GetOrdersWithStatus(View, Status.Status, Filters, 1, new List<int>(), new List<OrderFilter>());
        }
    }
}
