/*
 * Sorts a view's rows by one column: its index, its type and its direction. Comparer hands out a
 * ValueComparer that reads each row's text at SortField and passes it to the static CompareValues,
 * which SortByScheduleViewField and ViewFilterClause also call. GetSerialization and
 * LoadSerialization round-trip the three settings as attributes of one XML element.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Windows.Forms;
using System.Xml;
using ZALDETIA.Controls.GroupGrid;

namespace ZALDETIA.View
{
    /// <summary>
    /// A sort column of a view: the index of the column and its type, which decide how two rows'
    /// values compare (numbers and dates by value, quote and work order numbers naturally, text ignoring case;
    /// an empty value first), and the direction.
    /// </summary>
    public class SortByViewColumn : ISortByViewColumn
    {
        public SortByViewColumn()
            : this(0, typeof(string), SortOrder.Ascending)
        {
        }

        public SortByViewColumn(int sortField, Type columnType)
            : this(sortField, columnType, SortOrder.Ascending)
        {
        }

        public SortByViewColumn(int sortField, Type columnType, SortOrder sortOrder)
        {
            SortField = sortField;
            // A null type falls back to text, so CompareValues never sees null.
            ColumnType = columnType ?? typeof(string);
            SortOrder = sortOrder;
        }

        public int SortField { get; private set; }

        public Type ColumnType { get; private set; }

        public SortOrder SortOrder { get; private set; }

        public IComparer Comparer
        {
            // Each call makes a new comparer. It reads SortField, ColumnType and SortOrder at
            // compare time, so a later LoadSerialization changes how it sorts.
            get { return new ValueComparer(this); }
        }

        /// <summary>Compares the column's text values as the column's type.</summary>
        public static int CompareValues(string a, string b, Type columnType)
        {
            bool aEmpty = string.IsNullOrEmpty(a), bEmpty = string.IsNullOrEmpty(b);
            // Empty sorts before non-empty. For a empty and b "5": true.CompareTo(false) is 1,
            // times -1 gives -1. Two empties give 0.
            if (aEmpty || bEmpty)
                return aEmpty.CompareTo(bEmpty) * -1;

            if (columnType == typeof(DateTime))
            {
                DateTime da, db;
                // If either side fails to parse, the chain is left and the pair compares as text.
                if (DateTime.TryParse(a, out da) && DateTime.TryParse(b, out db))
                    return da.CompareTo(db);
            }
            else if (columnType == typeof(int) || columnType == typeof(long) || columnType == typeof(short) || columnType == typeof(double)
                || columnType == typeof(float) || columnType == typeof(decimal))
            {
                double na, nb;
                // NumberStyles.Any with the current culture accepts thousands separators and
                // currency signs. So under en-US "1,200" sorts after "950", although as text it
                // would sort first.
                if (double.TryParse(a, NumberStyles.Any, CultureInfo.CurrentCulture, out na) && double.TryParse(b, NumberStyles.Any, CultureInfo.CurrentCulture, out nb))
                    return na.CompareTo(nb);
            }
            else if (columnType == typeof(SortByQuoteNumber) || columnType == typeof(TormeVex.Scheduling.WorkOrder))
            {
                // Returns directly, with no text fallback.
                return new SortByQuoteNumber(a).CompareTo(new SortByQuoteNumber(b));
            }
            return string.Compare(a, b, StringComparison.CurrentCultureIgnoreCase);
        }

        private class ValueComparer : IComparer
        {
            private readonly SortByViewColumn m_oColumn;

            public ValueComparer(SortByViewColumn column)
            {
                m_oColumn = column;
            }

            public int Compare(object x, object y)
            {
                int result = CompareValues(ValueOf(x), ValueOf(y), m_oColumn.ColumnType);
                // The negation also flips the empty-first rule, so empty values come last when
                // descending.
                return m_oColumn.SortOrder == SortOrder.Descending ? -result : result;
            }

            private string ValueOf(object item)
            {
                IViewItem viewItem = item as IViewItem;
                // A row that is not an IViewItem, or has too few values, counts as empty.
                if (viewItem == null || m_oColumn.SortField >= viewItem.Fields.Count)
                    return string.Empty;
                return viewItem.Fields[m_oColumn.SortField].Value;
            }
        }

        public string GetSerialization()
        {
            // The type name is escaped so the attribute stays valid XML. The order is written as
            // the enum's integer.
            return "<sortbyviewcolumn field=\"" + SortField.ToString(CultureInfo.InvariantCulture)
                + "\" type=\"" + System.Security.SecurityElement.Escape(ColumnType.AssemblyQualifiedName)
                + "\" order=\"" + ((int)SortOrder).ToString(CultureInfo.InvariantCulture) + "\" />";
        }

        public string LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            // Malformed XML throws here, outside the try, instead of being returned as a message.
            doc.LoadXml(sXML);
            return LoadSerialization(doc.DocumentElement);
        }

        public string LoadSerialization(XmlNode Node)
        {
            // Returns an empty string on success, else the exception's message. A missing
            // attribute throws NullReferenceException. Values read before the failure stay
            // changed; a bad order, for example, keeps the new field and type.
            try
            {
                SortField = int.Parse(Node.Attributes["field"].Value, CultureInfo.InvariantCulture);
                // An unknown type name falls back to text.
                ColumnType = Type.GetType(Node.Attributes["type"].Value) ?? typeof(string);
                SortOrder = (SortOrder)int.Parse(Node.Attributes["order"].Value, CultureInfo.InvariantCulture);
                return string.Empty;
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }
    }
}
