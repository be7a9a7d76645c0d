// Written from its callers (ZALDETIA.SchedulerNET's view grid adapters).
using System;
using System.Collections;
using System.Collections.Generic;
using TenTec.Windows.iGridLib;
using ZALDETIA.Controls.GroupGrid.Aggregates;

namespace ZALDETIA.Controls.GroupGrid
{
    /// <summary>
    /// A column of a group grid: its header, key and width; whether the rows are grouped by it and
    /// what its group rows total (AggregateAction, none where HideSummary); its place and order in
    /// the sort and the comparer its values sort by; how a row's value becomes the cell's value
    /// (ItemGenerator) and how the cell shows (CellFormatProvider, ImageDisplayStyle).
    /// </summary>
    public class GroupGridColumn
    {
        public GroupGridColumn()
        {
            SortIndex = -1;
            ImageDisplayStyle = CellImageDisplayStyle.FullSize;
        }

        public string Name { get; set; }

        public string Key { get; set; }

        public Type ValueType { get; set; }

        public bool IsGroup { get; set; }

        public bool HideSummary { get; set; }

        public int Width { get; set; }

        /// <summary>The column's place in its caller's list of fields.</summary>
        public int CollectionIndex { get; set; }

        public AggregateAction AggregateAction { get; set; }

        public IGroupGridCellFormatter CellFormatProvider { get; set; }

        public Func<object, object> ItemGenerator { get; set; }

        public CellImageDisplayStyle ImageDisplayStyle { get; set; }

        /// <summary>Compares two of the column's values; none compares them as GroupGridControl's default does.</summary>
        public IComparer SortComparer { get; set; }

        public iGSortOrder SortOrder { get; set; }

        /// <summary>The column's place among the sort columns; -1 when the rows are not sorted by it.</summary>
        public int SortIndex { get; set; }

        public iGSortType SortType { get; set; }

        /// <summary>The cell's value for a row's value: the item generator's, else the value itself.</summary>
        public object GenerateItem(object value)
        {
            return ItemGenerator == null ? value : ItemGenerator(value);
        }
    }

    public class GroupGridColumnCollection : List<GroupGridColumn>
    {
    }
}
