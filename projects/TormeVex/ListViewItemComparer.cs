using System;
using System.Collections;
using System.Globalization;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// Sorts list view items by one column's text, read as the column's type (a number or a date
    /// compares by value; a text that does not parse sorts before those that do; a sales order or line number by its
    /// master and line numbers), in the order given.
    /// </summary>
    public class ListViewItemComparer : IComparer
    {
        private readonly int m_iColumn;
        private readonly SortOrder m_eOrder;
        private readonly Type m_oType;

        public ListViewItemComparer(int Column, SortOrder Order)
            : this(Column, Order, typeof(string))
        {
        }

        public ListViewItemComparer(int Column, SortOrder Order, Type ColumnType)
        {
            m_iColumn = Column;
            m_eOrder = Order;
            m_oType = ColumnType ?? typeof(string);
        }

        public int Compare(object x, object y)
        {
            int result = CompareTexts(Text(x), Text(y));
            return m_eOrder == SortOrder.Descending ? -result : result;
        }

        private string Text(object item)
        {
            ListViewItem listItem = (ListViewItem)item;
            return m_iColumn < listItem.SubItems.Count ? listItem.SubItems[m_iColumn].Text : string.Empty;
        }

        private int CompareTexts(string a, string b)
        {
            if (m_oType == typeof(DateTime))
            {
                DateTime da, db;
                bool pa = DateTime.TryParse(a, out da), pb = DateTime.TryParse(b, out db);
                return pa && pb ? da.CompareTo(db) : pa.CompareTo(pb);
            }
            if (m_oType == typeof(decimal) || m_oType != typeof(string) && m_oType.IsPrimitive)
            {
                double na, nb;
                bool pa = double.TryParse(a, NumberStyles.Any, CultureInfo.CurrentCulture, out na);
                bool pb = double.TryParse(b, NumberStyles.Any, CultureInfo.CurrentCulture, out nb);
                return pa && pb ? na.CompareTo(nb) : pa.CompareTo(pb);
            }
            if (m_oType == typeof(Quotation.LineItemMasterComparer))
            {
                // A sales order or line number: the master, then the line after the dash, each as a number ("1000-9" before "1000-10").
                string[] sa = a.Trim().Split(new[] { '-' }, 2), sb = b.Trim().Split(new[] { '-' }, 2);
                int master = CompareInts(sa[0], sb[0]);
                return master != 0 ? master : CompareInts(sa.Length > 1 ? sa[1] : null, sb.Length > 1 ? sb[1] : null);
            }
            return string.Compare(a, b, StringComparison.CurrentCulture);
        }

        /// <summary>As numbers where both parse; a number before a text; else as text.</summary>
        private static int CompareInts(string a, string b)
        {
            int ia, ib;
            bool pa = int.TryParse(a, out ia), pb = int.TryParse(b, out ib);
            return pa && pb ? ia.CompareTo(ib) : pa != pb ? pb.CompareTo(pa) : string.Compare(a, b, StringComparison.OrdinalIgnoreCase);
        }
    }
}
