/*
 * Gives a BindingList the sorting that a bound grid asks for. ApplySortCore reorders the
 * underlying list by the chosen property and records the sort, so IsSortedCore, SortDirectionCore
 * and SortPropertyCore can report it.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A binding list a grid sorts by a column header click: the items are ordered by that property's values.</summary>
    public class SortableBindingList<T> : BindingList<T>
    {
        private bool m_bSorted;
        private ListSortDirection m_eDirection;
        private PropertyDescriptor m_oProperty;

        protected override bool SupportsSortingCore
        {
            get { return true; }
        }

        protected override bool IsSortedCore
        {
            get { return m_bSorted; }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get { return m_eDirection; }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get { return m_oProperty; }
        }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            // The class declares no constructor, so the base list wraps its own List<T> and this
            // cast holds.
            List<T> items = (List<T>)Items;
            // OrderBy compares the property values through the default comparer, so the property's
            // type must be comparable; items with equal values keep their relative order.
            List<T> sorted = direction == ListSortDirection.Ascending
                ? items.OrderBy(item => prop.GetValue(item)).ToList()
                : items.OrderByDescending(item => prop.GetValue(item)).ToList();
            items.Clear();
            items.AddRange(sorted);
            m_bSorted = true;
            m_eDirection = direction;
            m_oProperty = prop;
            // A Reset tells bound controls to reread every item.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            // Only the sort state is cleared; the items keep their sorted order and the direction
            // keeps its last value.
            m_bSorted = false;
            m_oProperty = null;
        }
    }
}
