using System.Collections;
using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>
    /// A list of work orders that sorts by several columns: AddSortColumn adds comparers in order of
    /// precedence and SortMe returns the orders sorted by them (a later column only breaks ties of
    /// the earlier ones; orders equal on every column keep their order).
    /// </summary>
    public class WorkOrderList : List<WorkOrder>
    {
        private readonly List<IComparer> m_alSortColumns = new List<IComparer>();

        public WorkOrderList()
        {
        }

        public WorkOrderList(IEnumerable<WorkOrder> orders) : base(orders)
        {
        }

        public void AddSortColumn(IComparer comparer)
        {
            m_alSortColumns.Add(comparer);
        }

        public void ClearSortOrder()
        {
            m_alSortColumns.Clear();
        }

        public WorkOrderList SortMe()
        {
            List<KeyValuePair<int, WorkOrder>> indexed = new List<KeyValuePair<int, WorkOrder>>();
            for (int i = 0; i < Count; i++)
                indexed.Add(new KeyValuePair<int, WorkOrder>(i, this[i]));
            indexed.Sort((a, b) =>
            {
                foreach (IComparer column in m_alSortColumns)
                {
                    int result = column.Compare(a.Value, b.Value);
                    if (result != 0)
                        return result;
                }
                return a.Key.CompareTo(b.Key);
            });
            WorkOrderList sorted = new WorkOrderList();
            sorted.m_alSortColumns.AddRange(m_alSortColumns);
            foreach (KeyValuePair<int, WorkOrder> entry in indexed)
                sorted.Add(entry.Value);
            return sorted;
        }

        /// <summary>A new list holding copies of the orders.</summary>
        public WorkOrderList CloneMe()
        {
            WorkOrderList clone = new WorkOrderList();
            clone.m_alSortColumns.AddRange(m_alSortColumns);
            foreach (WorkOrder order in this)
                clone.Add(order.CloneMe());
            return clone;
        }
    
        // What a drop of work orders on ZALDETIA.SchedulerNET.ShippingRevised's shipment editor reads: the list's own warning and whether the drop took them.
        public string Warning { get; set; } = string.Empty;
        public bool DragNDropSuccess { get; set; }
}
}
