/*
 * Orders objects for sorting by reading a named property by reflection, comparing the two values,
 * then negating the result for descending order. ColumnType is stored and exposed, but Compare
 * never reads it.
 */
using System;
using System.Collections;
using System.Reflection;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Compares two objects (work orders) by one of their properties, as the property's type
    /// (numbers, dates and flags by value, text ignoring case; a null value first), in the given order.
    /// </summary>
    public class ObjectComparer : IComparer
    {
        public enum SortOrders
        {
            Ascending,
            Descending
        }

        private readonly string m_sPropertyName;
        private readonly SortOrders m_eOrder;

        public ObjectComparer(string PropertyName, Type ColumnType, SortOrders Order)
        {
            m_sPropertyName = PropertyName;
            this.ColumnType = ColumnType;
            m_eOrder = Order;
        }

        public Type ColumnType { get; private set; }

        /// <summary>
        /// If either value is a string, both are compared as text ignoring case, so 10 against "9"
        /// puts 10 first. Other IComparable values compare by value, and anything else compares by
        /// ToString text.
        /// </summary>
        public int Compare(object x, object y)
        {
            object a = ValueOf(x), b = ValueOf(y);
            int result;
            // A null item, a missing property and a null value all sort first: a null against b
            // set gives true.CompareTo(false) = 1, times -1 = -1, and two nulls give 0.
            if (a == null || b == null)
                result = (a == null).CompareTo(b == null) * -1;
            else if (a is string || b is string)
                result = string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
            else if (a is IComparable)
                result = ((IComparable)a).CompareTo(b);
            else
                result = string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase);
            // Negating the result also moves the null values to the end.
            return m_eOrder == SortOrders.Descending ? -result : result;
        }

        private object ValueOf(object item)
        {
            if (item == null)
                return null;
            // The lookup uses each item's own runtime type, so items of different types compare as
            // long as each has the named property.
            PropertyInfo property = item.GetType().GetProperty(m_sPropertyName);
            return property == null ? null : property.GetValue(item, null);
        }
    }
}
