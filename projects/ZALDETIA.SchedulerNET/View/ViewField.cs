using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.View
{
    /// <summary>
    /// One column of a view: its display name and width, the backend field and database column it
    /// reads, its type and level, filters, grouping, default sort and summary. The nested comparers
    /// order fields for the setup screen (by name, grouping, sort index, or several in turn).
    /// </summary>
    public class ViewField
    {
        public int ID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string BackendName { get; set; } = string.Empty;
        public string DBColumnName { get; set; } = string.Empty;
        public string Alias { get; set; } = string.Empty;
        public int ColumnWidth { get; set; }
        public ViewFieldType FieldType { get; set; }
        public ViewFieldDBTable DBTable { get; set; }
        public Type ColumnType { get; set; } = typeof(string);
        public SchedulerFieldType SchedulerFieldType { get; set; }
        public int ScheduleID { get; set; }
        public int FieldIndexInView { get; set; }

        /// <summary>For a customer's own field: its table and the key column joining it to ForeignKeyTable.</summary>
        public string CustomTableName { get; set; } = string.Empty;
        public ViewFieldDBTable CustomForeignKeyTable { get; set; }
        public string CustomForeignKeyColumnName { get; set; } = string.Empty;

        /// <summary>The filter clauses of the column (e.g. " = 'A'"), joined by FilterOperand.</summary>
        public List<string> Filters { get; set; } = new List<string>();
        public FilterOperands FilterOperand { get; set; }

        public bool IsGroup { get; set; }
        /// <summary>The column's place among the default sort columns; -1 when it is not sorted.</summary>
        public int DefaultSortIndex { get; set; } = -1;
        public SortOrder DefaultSortOrder { get; set; } = SortOrder.None;
        public ViewFieldSummaryType SummaryType { get; set; }
        public bool HideSummary { get; set; }

        /// <summary>For a purchased part column: the part, what it shows, and whose parts.</summary>
        public string PartCode { get; set; } = string.Empty;
        public PurchasedPartViewFieldType PurchasedPartViewFieldType { get; set; }
        public ViewPullFrom PullFrom { get; set; }
        public string AssemblyName { get; set; } = string.Empty;
        public bool DirectlyRelatedAssembliesOnly { get; set; }

        /// <summary>A copy of the field with its own filters (a view's copy keeps its filters when the view's are cleared).</summary>
        public ViewField CloneMe()
        {
            ViewField clone = (ViewField)MemberwiseClone();
            clone.Filters = new List<string>(Filters);
            return clone;
        }

        public override string ToString()
        {
            return Name;
        }

        /// <summary>A comparison of two fields, usable as a Comparison or an IComparer.</summary>
        public abstract class AFieldComparer : IComparer<ViewField>
        {
            public abstract int Comparison(ViewField a, ViewField b);

            public int Compare(ViewField a, ViewField b)
            {
                return Comparison(a, b);
            }
        }

        /// <summary>By display name, ignoring case.</summary>
        public class FieldComparerByName : AFieldComparer
        {
            public override int Comparison(ViewField a, ViewField b)
            {
                return string.Compare(a.Name, b.Name, StringComparison.CurrentCultureIgnoreCase);
            }
        }

        /// <summary>Grouped fields first.</summary>
        public class FieldComparerByGroup : AFieldComparer
        {
            public override int Comparison(ViewField a, ViewField b)
            {
                return b.IsGroup.CompareTo(a.IsGroup);
            }
        }

        /// <summary>By default sort index; unsorted fields (-1) last.</summary>
        public class FieldComparerBySortIndex : AFieldComparer
        {
            public override int Comparison(ViewField a, ViewField b)
            {
                int ia = a.DefaultSortIndex < 0 ? int.MaxValue : a.DefaultSortIndex;
                int ib = b.DefaultSortIndex < 0 ? int.MaxValue : b.DefaultSortIndex;
                return ia.CompareTo(ib);
            }
        }

        /// <summary>Each comparer in turn; a later one only breaks the ties of the earlier ones.</summary>
        public class ComplexFieldComparer : AFieldComparer
        {
            private readonly AFieldComparer[] m_Comparers;

            public ComplexFieldComparer(params AFieldComparer[] comparers)
            {
                m_Comparers = comparers;
            }

            public override int Comparison(ViewField a, ViewField b)
            {
                foreach (AFieldComparer comparer in m_Comparers)
                {
                    int result = comparer.Comparison(a, b);
                    if (result != 0)
                        return result;
                }
                return 0;
            }
        }
    }
}
