using System;
using System.Collections;
using System.Globalization;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// Sorts list view items by one column's text, read as the column's type (a number or a date
    /// compares by value; a text that does not parse sorts before those that do), in the order given.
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
            return string.Compare(a, b, StringComparison.CurrentCulture);
        }
    }
}
