/*
 * Keeps a flat list of view items beside a grouping grid and keeps the two in step. Each item's
 * position in the list is passed to the grid when its row is added, and every selection and check
 * lookup reads a row's Int32 Tag back as that position. Loading runs LoadData or LoadDataPage,
 * then UpdateGrid. UpdateGrid builds the columns through SetupViewColumns when the grid has none,
 * turns each field value into a cell through its column and groups when AutoGroup is on. The page
 * dictionary records which page numbers were loaded into the current view, and most other members
 * pass straight through to the grid.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.Controls.GroupGrid;
using ZALDETIA.Controls.GroupGrid.Aggregates;
using TenTec.Windows.iGridLib;

namespace ZALDETIA.View.ViewGridAdapter
{
    public class ViewGridAdapter
    {
        /// <summary>
        /// Items in the order their rows were added; lookups treat a row's Int32 Tag as an index
        /// here, and GetRowKey finds rows by that index written as text.
        /// </summary>
        private List<ViewItem> m_oGridItems = new List<ViewItem>();
        /// <summary>
        /// Used as a set of loaded page numbers; the key and value are always the same number,
        /// since only LoadDataPage adds to it.
        /// </summary>
        private Dictionary<Int32, Int32> m_oPages = new Dictionary<Int32, Int32>();

        public ViewGridAdapter(GroupGridControl Grid)
        {
            // View starts null, so the first LoadDataPage call with any non-null view sees a
            // different view and clears before loading.
            this.View = null;
            this.Grid = Grid;
            
            // Grouping after each load is on by default; Init runs last, so an override sees Grid
            // and AutoGroup already set, though a derived constructor body has not run yet.
            this.AutoGroup = true;
            this.Init();
        }

        #region BuildIn Grid Functionality

        // test to see if sorting is overridden
        // if there is a reload, sorting could still be overridden
        // even with nothing in the view
        public bool SortIsOverridden { get { return Grid.SortIsOverridden; } }
        // returns whether the grid has ever been sorted set in grid
        public bool IsSorted { get { return Grid.IsSorted; } }

        public bool AutoGroup { get; set; }

        public CheckBoxBehavior CheckBoxBehavior {
            get { return Grid.CheckBoxBehavior; }
            set { Grid.CheckBoxBehavior = value; }
        }

        public bool CollapseGroupsWhileLoading { get { return Grid.CollapseGroupsWhenLoading; } set { Grid.CollapseGroupsWhenLoading = value; } }

        protected GroupGridControl Grid { get; set; }

        public bool HideGroupBox {
            get { return Grid.HideGroupBox; }
            set { Grid.HideGroupBox = value; }
        }

        public IGroupGridCellFormatter RowFormatter {
            get { return Grid.RowFormatter; }
            set { Grid.RowFormatter = value; }
        }

        public ImageList StatusImages {
            get { return Grid.ImageList; }
            set { Grid.ImageList = value; }
        }

        public IView View { get; set; }

        #endregion

        #region Build-In iGrid Functionality

        public void ApplyGrouping()
        {
            Grid.Group();
        }

        public void BeginLoading()
        {
            Grid.BeginLoading();
        }

        public void BeginLoading(String message)
        {
            Grid.BeginLoading(message);
        }

        public void CheckAllItems() { Grid.CheckAll(); }

        public void Clear()
        {
            // The default clear keeps the grid's group and sort settings.
            Clear(true);
        }

        public void Clear(bool SaveGroupSort)
        {
            // The list and the rows are cleared together because row Tags index into the list.
            m_oGridItems.Clear();
            Grid.Clear(SaveGroupSort);
            m_oPages.Clear();
        }

        public void ClearCheckedItems() { Grid.UncheckAll(); }

        public void ClearSelection() { Grid.ClearSelection(); }

        public void ResetSort() { Grid.ResetSort(); }

        public void EndLoading()
        {
            Grid.EndLoading();
        }

        public List<ViewItem> GetAllItems()
        {
            // Returns the adapter's own list, not a copy, so changes made through it alter what
            // every Tag-based lookup resolves to.
            return m_oGridItems;
        }

        public List<ViewItem> GetCheckedItems()
        {
            List<ViewItem> oItems = new List<ViewItem>();
            // Rows without an Int32 Tag are skipped, and results follow the order of
            // Grid.CheckedRows.
            foreach (iGRow oRow in Grid.CheckedRows) {
                if (oRow.Tag != null && oRow.Tag.GetType() == typeof(Int32)) {
                    oItems.Add(m_oGridItems[(Int32)oRow.Tag]);
                }
            }
            return oItems;
        }

        public ViewItem GetFirstSelectedItem()
        {
            ViewItem Item = null;
            if (Grid.SelectedRows.Count > 0)
            {
                // Scans from the front and stops at the first row whose Tag is an Int32 index; the
                // result is null when no such row is selected.
                for (Int32 idx = 0; idx < Grid.SelectedRows.Count; idx++)
                {
                    if (Grid.SelectedRows[idx].Tag != null && Grid.SelectedRows[idx].Tag.GetType() == typeof(Int32))
                    {
                        Item = m_oGridItems[(Int32)Grid.SelectedRows[idx].Tag];
                        break;
                    }
                }
            }
            return Item;
        }

        public Int32 GetItemCount()
        {
            return m_oGridItems.Count;
        }

        protected static Func<Object, Object> GetItemGenerator(ViewField field)
        {
            // Without a column type there is no converter, so the column gets a null generator.
            if (field.ColumnType == null)
            {
                return null;
            }

            //we need to do a little custom work for bool columns so we can convert them to pretty "yes and no" values.
            if (field.ColumnType == typeof(Boolean))
            {
                // Boolean columns return here, ahead of the Schedule and Image checks and outside
                // the Not Found wrapper below, so null or Not Found becomes No. Example: "1" or
                // "True" gives Yes, "FALSE" or "0" gives No.
                return (value) =>
                {
                    if (value == null || value.ToString().Equals("not found", StringComparison.OrdinalIgnoreCase) 
                                      || value.ToString().Equals("0", StringComparison.OrdinalIgnoreCase)
                                      || value.ToString().Equals("false", StringComparison.OrdinalIgnoreCase)
                                      || value.ToString().Equals("no", StringComparison.OrdinalIgnoreCase))
                        value = "No";
                    else
                        value = "Yes";

                    return value;
                };
            }

            Func<Object, Object> formatter = null;

            // Schedule is checked before ColumnType, so such a field is wrapped for its
            // schedule comparer whatever its column type is.
            if (field.FieldType == ViewFieldType.Schedule )
            {
                formatter = (value) => new SortByScheduleViewField(field, value.ToString());
            }
            else if (field.FieldType == ViewFieldType.Image) 
            {
                formatter = (value) =>
                {
                    // Every value is replaced by this fixed text, while null and Not Found still
                    // become null through the wrapper.
                    return "Image display is not supported outside of reports";
                };
            }
            else if (field.ColumnType == typeof(String))
            {
                // Flattens text to one line: "a\r\nb" loses the \r and becomes "a b", and each tab
                // becomes a space.
                formatter = (value) => value.ToString().Replace("\n", " ").Replace("\r", "").Replace("\t", " ");
            }
            else if (field.ColumnType.IsEnum)
            {
                formatter = (value) =>
                {
                    // Example: "2" gives the name of the enum member valued 2; if the enum has no
                    // such member, or the text is not an integer, the raw value is kept.
                    Int32 intValue;
                    if (Int32.TryParse(value.ToString(), out intValue))
                        return Enum.GetName(field.ColumnType, intValue) ?? value;
                    return value;
                };
            }
            else if (field.ColumnType == typeof(DateTime))
            {
                formatter = (value) =>
                {
                    DateTime dt;
                    // TryParse without a culture argument uses the current culture, and text that
                    // fails to parse is shown as it came.
                    if (DateTime.TryParse(value.ToString(), out dt))
                        return dt;
                    return value;
                };
            }
            else if (field.ColumnType == typeof(Int32))
            {
                formatter = (value) =>
                {
                    Int32 i;
                    // As with dates, a failed parse keeps the raw value, so a column can hold both
                    // numbers and text.
                    if (Int32.TryParse(value.ToString(), out i))
                        return i;
                    return value;
                };
            }
            else if (field.ColumnType == typeof(Single))
            {
                formatter = (value) =>
                {
                    Single s;
                    if (Single.TryParse(value.ToString(), out s))
                        return s;
                    return value;
                };
            }
            else if (field.ColumnType == typeof(SortByQuoteNumber))
            {
                formatter = (value) => new SortByQuoteNumber(value.ToString());
            }

            // Types not matched above leave formatter null, and the method returns null for them.
            if (formatter != null)
            {
                return (value) =>
                {
                    // Formatters never receive null here, so their value.ToString() calls always
                    // have a value; Not Found matches in any letter case.
                    if (value == null || value.ToString().Equals("Not Found", StringComparison.OrdinalIgnoreCase)) return null;
                    return formatter(value);
                };
            }
            return null;
        }

        public ViewItem GetLastSelectedItem()
        {
            ViewItem Item = null;
            if (Grid.SelectedRows.Count > 0)
            {
                // Mirrors GetFirstSelectedItem but scans from the back.
                for (Int32 idx = Grid.SelectedRows.Count - 1; idx >= 0; idx--)
                {
                    if (Grid.SelectedRows[idx].Tag != null && Grid.SelectedRows[idx].Tag.GetType() == typeof(Int32))
                    {
                        Item = m_oGridItems[(Int32)Grid.SelectedRows[idx].Tag];
                        break;
                    }
                }
            }
            return Item;
        }

        public List<ViewItem> GetSelectedItems()
        {
            List<ViewItem> Items = new List<ViewItem>();
            // Order follows Grid.SelectedRows, and rows without an Int32 Tag are skipped.
            foreach (iGRow Row in Grid.SelectedRows)
            {
                if (Row.Tag != null && Row.Tag.GetType() == typeof(Int32))
                {
                    Items.Add(m_oGridItems[(Int32)Row.Tag]);
                }
            }
            return Items;
        }

        public String GetSortDescription() { return Grid.GetSortDescription(); }

        public ToolStripItem[] GetToolStripItems()
        {
            // ToArray gives a new array, so changing it does not change the grid's toolbar list.
            return Grid.ToolBarButtons.ToArray();
        }

        public void LoadData(IView View)
        {
            LoadData(View, false);
        }

        public void LoadData(IView View, Boolean ApplyFilter)
        {
            // Loading without a page means page 1, which clears first when page 1 is already
            // loaded.
            LoadDataPage(View, ApplyFilter, 1);
        }

        public void LoadDataPage(IView View, Int32 PageNumber)
        {
            LoadDataPage(View, false, PageNumber);
        }

        public void LoadDataPage(IView View, Boolean ApplyFilter, Int32 PageNumber)
        {
            // The view is compared by reference. Example: loading page 1 and then page 2 of the
            // same view appends rows and skips items already listed; asking for page 1 again
            // clears everything, and page 1 becomes the only recorded page.
            if (this.View != View || m_oPages.ContainsKey(PageNumber))
            {
                this.Clear();
                this.View = View;
            }
            // Clear has emptied the dictionary whenever this page was present, so Add never meets
            // a duplicate key here.
            m_oPages.Add(PageNumber, PageNumber);
            // Items come from the view's ViewItems whatever page number is given; the number only
            // decides whether to clear.
            UpdateGrid(this.View.ViewItems, ApplyFilter);
        }

        #endregion

        public static iGSortOrder MapSortOrder(System.Windows.Forms.SortOrder SortOrder)
        {
            // None and any other value fall back to Ascending.
            iGSortOrder SortelvoTecum = iGSortOrder.Ascending;
            switch (SortOrder)
            {
                case System.Windows.Forms.SortOrder.Ascending:
                    SortelvoTecum = iGSortOrder.Ascending;
                    break;
                case System.Windows.Forms.SortOrder.Descending:
                    SortelvoTecum = iGSortOrder.Descending;
                    break;
                default:
                    SortelvoTecum = iGSortOrder.Ascending;
                    break;
            }
            return SortelvoTecum;
        }

        public static ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction MapSummaryToAggregate(ViewFieldSummaryType SummaryType)
        {
            ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction AggregateAction;
            // The switch compares integer values, so the two enums are matched by member.
            // The range and yes/no summaries have no aggregate and map to None.
            switch ((Int32) SummaryType)
            {
                case (Int32) ViewFieldSummaryType.None:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.None;
                    break;
                case (Int32) ViewFieldSummaryType.NumericAverage:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.Average;
                    break;
                case (Int32) ViewFieldSummaryType.Count:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.Count;
                    break;
                // Numeric and date variants share one aggregate, so the column does not record
                // which kind of value it summarises.
                case (Int32) ViewFieldSummaryType.NumericMax:
                case (Int32) ViewFieldSummaryType.DateMax:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.Max;
                    break;
                case (Int32) ViewFieldSummaryType.NumericMin:
                case (Int32) ViewFieldSummaryType.DateMin:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.Min;
                    break;
                case (Int32) ViewFieldSummaryType.NumericSum:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.Sum;
                    break;
                case (Int32)ViewFieldSummaryType.First:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.FirstValue;
                    break;
                case (Int32)ViewFieldSummaryType.Last:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.LastValue;
                    break;
                    
                default:
                    AggregateAction = ZALDETIA.Controls.GroupGrid.Aggregates.AggregateAction.None;
                    break;
            }
            return AggregateAction;
        }

        public void SelectAllItems()
        {
            Grid.SelectAll();
        }

        public void SelectItems(Predicate<ViewItem> match)
        {
            // Matches come in list order, and each row is reached through the index key from
            // GetRowKey.
            List<ViewItem> Items = m_oGridItems.FindAll(match);
            foreach (ViewItem item in Items)
            {
                this.Grid.Rows[GetRowKey(item)].Selected = true;
            }
        }

        public void SelectNext(Int32 count)
        {
            // Uses the last selected row that has an Int32 Tag, passing that row's grid index and
            // the count to the grid's SelectRange; nothing happens when there is no such row.
            if (Grid.SelectedRows.Count > 0) {
                for (int idx = Grid.SelectedRows.Count - 1; idx >= 0; idx--)
                {
                    if (Grid.SelectedRows[idx].Tag != null && Grid.SelectedRows[idx].Tag.GetType() == typeof(Int32))
                    {
                        this.Grid.SelectRange(Grid.SelectedRows[idx].Index, count);

                        return;
                    }
                }
            }
        }

        public void SelectRange(ViewItem item, Int32 count)
        {
            // Null when the item is not in the list or its row key is missing, and then nothing is
            // selected.
            String key = GetRowKey(item);
            if (key != null)
            {
                this.Grid.SelectRange(this.Grid.Rows[key].Index, count);
            }
        }

        #region Protected Methods

        protected virtual IGroupGridCellFormatter GetCellFormatter(ViewField field)
        {
            // The base adapter sets no cell formatter; a subclass can return one per field, and it
            // also decides the column's image display style.
            return null;
        }

        protected ViewItem GetItemByIndex(Int32 index)
        {
            // Out-of-range indexes, negatives included, give null instead of throwing.
            if (index >= 0 && index < m_oGridItems.Count)
                return m_oGridItems[index];
            return null;
        }

        /// <summary>
        /// Hook run once, at the end of the constructor.
        /// </summary>
        protected virtual void Init() { }
        #endregion

        #region Private Methods

        private String GetRowKey(ViewItem item)
        {
            // IndexOf finds the first equal item. Example: an item at position 3 gives the key "3"
            // if the grid has a row with that key.
            Int32 itemIdx = m_oGridItems.IndexOf(item);
            if (itemIdx >= 0 && Grid.Rows.KeyExists(itemIdx.ToString()))
            {
                return itemIdx.ToString();
            }
            return null;
        }

        private void SetupViewColumns()
        {
            List<ISortByViewColumn> sortColumns = new List<ISortByViewColumn>();

            // The view's own sort is used only while the grid's sort has not been overridden, and
            // entries that are not ISortByViewColumn are dropped.
            if (!Grid.SortIsOverridden && this.View.DefaultSortOverridden())
            {
                foreach (Object col in this.View.ViewSortFields)
                {
                    ISortByViewColumn sortCol = col as ISortByViewColumn;
                    if (sortCol != null)
                        sortColumns.Add(sortCol);
                }
            }

            // Columns are rebuilt in View.Fields order, so a column's position equals its field's
            // index, which UpdateGrid and the SortField lookup below rely on.
            if (Grid.Columns == null)
                Grid.Columns = new GroupGridColumnCollection();
            else
                Grid.Columns.Clear();

            foreach (ViewField field in this.View.Fields)
            {
                GroupGridColumn column = new GroupGridColumn();
                column.Name = field.Name;
                // The key is the field ID as text, while CollectionIndex below is the field's
                // position in View.Fields.
                column.Key = field.ID.ToString();
                column.ValueType = field.ColumnType;
                column.IsGroup = field.IsGroup;
                // HideSummary is copied only for group columns.
                if (field.IsGroup)
                    column.HideSummary = field.HideSummary;
                column.Width = field.ColumnWidth;
                column.CollectionIndex = this.View.Fields.IndexOf(field);
                column.AggregateAction = MapSummaryToAggregate(field.SummaryType);

                // Added to provide cell formatting capabilities
                column.CellFormatProvider = GetCellFormatter(field);
                column.ItemGenerator = GetItemGenerator(field);

                // Inherit the display style from the cell formatter.
                column.ImageDisplayStyle = column.CellFormatProvider != null ? column.CellFormatProvider.DisplayStyle : CellImageDisplayStyle.FullSize;

                // With no view sort, each column gets a comparer and its default order and index.
                // With a view sort, every column starts at SortIndex -1 and the loop below sets
                // the sorted ones.
                if (sortColumns.Count == 0)
                {
                    // The comparer is chosen by column name first, then by schedule field type,
                    // then by the column's value type.
                    if (field.Name == "Quote #" || field.Name == "SO #")
                    {
                        column.SortComparer = new SortByQuoteNumberComparer();
                    }
                    else if (field.FieldType == ViewFieldType.Schedule)
                    {
                        column.SortComparer = SortByScheduleViewField.Comparer;
                    }
                    // Added this so that bin and cart columns are sorted properly
                    else if (field.Name == "Bin" || field.Name == "Cart")
                    {
                        column.SortComparer = new ColumnSortComparer(ComparerStrategies.CompareUnsureInt);
                    }
                    else
                    {
                        column.SortComparer = ComparerStrategies.GetObjectComparer(field.ColumnType);
                    }
                    column.SortOrder = MapSortOrder(field.DefaultSortOrder);
                    column.SortIndex = field.DefaultSortIndex;
                }
                else
                {
                    column.SortIndex = -1;
                }
                Grid.Columns.Add(column);
            }
            if (sortColumns.Count > 0)
            {
                // SortIndex is the entry's position in the list. Example: entries with SortField
                // 2, then 0, give column 2 index 0 and column 0 index 1; a SortField at or past
                // the column count is skipped.
                for (int ndx = 0; ndx < sortColumns.Count; ndx++)
                {
                    ISortByViewColumn sortColumn = sortColumns[ndx];
                    if (Grid.Columns.Count > sortColumn.SortField)
                    {
                        Grid.Columns[sortColumn.SortField].SortIndex = ndx;
                        // Comparer, order and custom sort type are set only when the entry is also
                        // an IComparer; otherwise only SortIndex changes.
                        if (sortColumns[ndx] is IComparer)
                        {
                            Grid.Columns[sortColumn.SortField].SortComparer = sortColumns[ndx].Comparer;
                            Grid.Columns[sortColumn.SortField].SortOrder = MapSortOrder(sortColumns[ndx].SortOrder);
                            Grid.Columns[sortColumn.SortField].SortType = iGSortType.Custom;
                        }
                    }
                }
            }
        }

        private void UpdateGrid(ViewItemCollection Items, Boolean ApplyFilter)
        {
            // An empty collection changes nothing: there is no update bracket, no column setup and
            // no grouping.
            if (Items.Count > 0)
            {
                Grid.BeginUpdate();
                // Columns are built only when the grid has none, so later pages reuse the existing
                // columns.
                if (Grid.Columns == null || Grid.Columns.Count == 0)
                {
                    SetupViewColumns();
                }

                // The set is checked for each item and grows as items are added, so an item is
                // added once even if it repeats in the collection or came with an earlier page.
                HashSet<ViewItem> existingItems = new HashSet<ViewItem>(m_oGridItems);


                foreach (ViewItem Item in Items)
                {
                    if (!existingItems.Contains(Item))
                    {
                        // With ApplyFilter, items the view's filter rejects are added neither to
                        // the list nor to the grid.
                        if (!ApplyFilter || this.View.DoesViewItemMatchFilter(Item))
                        {
                            m_oGridItems.Add(Item);
                            existingItems.Add(Item);
                            GroupGridCellInfo[] Cells = new GroupGridCellInfo[Item.Fields.Count];
                            // Field Col is paired with column Col, so each item's fields must
                            // follow View.Fields order.
                            for (int Col = 0; Col < Item.Fields.Count; Col++)
                            {
                                Cells[Col] = new GroupGridCellInfo(Grid.Columns[Col].GenerateItem(Item.Fields[Col].Value), Grid.Columns[Col]);
                            }
                            // The new item's list index goes with its row, and lookups later read
                            // it back from the row Tag.
                            Grid.AddRow(Cells, m_oGridItems.Count - 1);
                        }
                    }
                }

                // Grouping runs before EndUpdate, inside the same update.
                if (this.AutoGroup)
                {
                    ApplyGrouping();
                }
                Grid.EndUpdate();
            }
        }
        #endregion
    }
}
