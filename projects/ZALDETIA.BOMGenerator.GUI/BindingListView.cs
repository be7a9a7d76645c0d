/*
 * Sorts a BindingList on one or more properties at once. The base class's single-property sort is
 * wrapped as a one-entry collection and passed to ApplySort, which chains the orderings and
 * refills the items in place. While a collection is stored, the list reports itself sorted, taking
 * its property and direction from the first entry. RemoveSort forgets the collection but does not
 * restore the earlier order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace ZALDETIA.BOMGenerator.GUI
{
    /// <summary>
    /// A binding list a BindingSource can sort on several properties at once ("A, B DESC"), as
    /// the base unit selector's grid is sorted. No filter is offered (Mono's BindingSource sets an
    /// empty one on each list it is handed).
    /// </summary>
    public class BindingListView<T> : BindingList<T>, IBindingListView
    {
        /// <summary>
        /// Null means unsorted; otherwise it holds the last collection passed to ApplySort.
        /// </summary>
        private ListSortDescriptionCollection sorts;

        public bool SupportsAdvancedSorting { get { return true; } }
        public bool SupportsFiltering { get { return false; } }
        public string Filter { get { return null; } set { if (!string.IsNullOrEmpty(value)) throw new NotSupportedException(); } }
        public ListSortDescriptionCollection SortDescriptions { get { return sorts; } }
        protected override bool SupportsSortingCore { get { return true; } }
        protected override bool IsSortedCore { get { return sorts != null; } }
        protected override ListSortDirection SortDirectionCore { get { return sorts == null ? ListSortDirection.Ascending : sorts[0].SortDirection; } }
        protected override PropertyDescriptor SortPropertyCore { get { return sorts == null ? null : sorts[0].PropertyDescriptor; } }

        public void ApplySort(ListSortDescriptionCollection sortCollection)
        {
            sorts = sortCollection;
            IOrderedEnumerable<T> ordered = null;
            foreach (ListSortDescription sort in sortCollection)
            {
                // For "A, B DESC" the chain is OrderBy(A) then ThenByDescending(B), so rows equal
                // on A are ordered by B, highest first.
                Func<T, object> key = item => sort.PropertyDescriptor.GetValue(item);
                bool down = sort.SortDirection == ListSortDirection.Descending;
                ordered = ordered == null
                    ? (down ? Items.OrderByDescending(key, Comparer<object>.Default) : Items.OrderBy(key, Comparer<object>.Default))
                    : (down ? ordered.ThenByDescending(key, Comparer<object>.Default) : ordered.ThenBy(key, Comparer<object>.Default));
            }
            if (ordered != null)
            {
                // The result is copied before Items is cleared, because the query reads Items
                // lazily and would otherwise return nothing.
                List<T> sorted = ordered.ToList();
                Items.Clear();
                sorted.ForEach(Items.Add);
            }
            // Items changes raise no per-item events, so one Reset makes bound controls reread the
            // list; an empty collection still raises it.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            ApplySort(new ListSortDescriptionCollection(new[] { new ListSortDescription(prop, direction) }));
        }

        protected override void RemoveSortCore()
        {
            sorts = null;
        }

        public void RemoveFilter()
        {
        }
    }
}
