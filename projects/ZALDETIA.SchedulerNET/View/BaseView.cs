/*
 * Holds a scheduler list as columns (Fields) and rows (ViewItems, one value per column), and turns
 * it into list view rows, CSV text, report XML and a saved definition. Sorting keeps two lists.
 * ViewSortFields holds the chosen ISortByViewColumn objects and is serialized; m_oSortColumns
 * holds the comparers that SortMe applies. AddSortColumn and AddSortColumns fill both lists, while
 * AddSortColumn(IComparer) fills only the comparers. When no comparer is set, SortMe uses
 * DefaultSortFields. Filters are strings on each field, and DoesViewItemMatchFilter evaluates them
 * when list view rows are built with ApplyFilter. GetSerialization writes the properties as
 * elements and the fields as attributes, and LoadSerialization reads them back, replacing Fields,
 * ViewSortFields and ViewItems.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using TormeVex;

namespace ZALDETIA.View
{
    /// <summary>
    /// A configurable list of the scheduler: its columns (Fields) and rows (ViewItems, each holding
    /// one value per column and the tag of the order, assembly or part it shows), with their
    /// filters, sort columns, and export to list view rows, CSV and report XML. The typed views
    /// (WorkOrderView, ShippingView, ...) set ViewType and their default columns.
    /// Serialized as one element named after the view's class, holding the view's properties, its
    /// fields and sort columns, and optionally its items.
    /// </summary>
    public partial class BaseView : IView
    {
        /// <summary>
        /// Backing field of ViewType. LoadSerialization assigns it only when the ViewType element
        /// is present, so a typed view keeps its own type when loading a definition that lacks it.
        /// </summary>
        protected ViewTypes m_eViewType;

        /// <summary>The sort columns a typed view sets up by default.</summary>
        protected List<ISortByViewColumn> m_oDefaultSortFields = new List<ISortByViewColumn>();

        /// <summary>
        /// These comparers are applied in order by SortMe, each breaking the ties of the ones
        /// before it. They are added by AddSortColumn(s), emptied by ClearSortColumns, and never
        /// serialized.
        /// </summary>
        private readonly List<IComparer> m_oSortColumns = new List<IComparer>();

        /// <summary>
        /// Starts with empty lists and empty strings instead of nulls. ViewType is left at its
        /// default value until a typed view sets it.
        /// </summary>
        public BaseView()
        {
            Fields = new List<ViewField>();
            ViewItems = new ViewItemCollection();
            ViewSortFields = new ArrayList();
            Name = string.Empty;
            Description = string.Empty;
            Category = string.Empty;
            SecurityPermission = string.Empty;
            ServerViewName = string.Empty;
            Paging = new ZALDETIA.SchedulerNET.Paging();
        }

        #region Properties
        public ZALDETIA.SchedulerNET.Paging Paging { get; set; }
        public ViewOptimizationMethod OptimizationMethod { get; set; }
        public bool IgnoreIndexedView { get; set; }
        public bool SearchFilter { get; set; }
        public string SecurityPermission { get; set; }
        public int ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
        public bool Default { get; set; }
        public ViewTypes ViewType { get { return m_eViewType; } set { m_eViewType = value; } }
        public List<ViewField> Fields { get; set; }
        public ViewItemCollection ViewItems { get; set; }
        public WorkOrderViewFilterType FilterType { get; set; }
        public ViewDataType DataType { get; set; }
        public ZALDETIA.SchedulerNET.WorkOrderReportSearch SearchCriteria { get; set; }
        public string ServerViewName { get; set; }
        public bool ViewTagUseColumnName { get; set; }

        /// <summary>The sort columns the user chose (ISortByViewColumn), overriding the default ones.</summary>
        public ArrayList ViewSortFields { get; set; }

        /// <summary>The fields' own default sort (index and direction, as the setup screen sets them) where any field has one, else the view's.</summary>
        public List<ISortByViewColumn> DefaultSortFields
        {
            get
            {
                // Pairs each field with its position and keeps those with DefaultSortIndex ≥ 0,
                // ordered by that index. Any order other than Descending becomes Ascending. Fields
                // A(-1), B(1, Descending) and C(0, None) give [C ascending on column 2, B
                // descending on column 1].
                List<ISortByViewColumn> byFields = Fields.Select((f, i) => new { f, i }).Where(x => x.f.DefaultSortIndex >= 0).OrderBy(x => x.f.DefaultSortIndex)
                    .Select(x => (ISortByViewColumn)new SortByViewColumn(x.i, x.f.ColumnType, x.f.DefaultSortOrder == SortOrder.Descending ? SortOrder.Descending : SortOrder.Ascending)).ToList();
                // The fallback returns the view's own m_oDefaultSortFields list, not a copy, while
                // byFields is built fresh on each read.
                return byFields.Count > 0 ? byFields : m_oDefaultSortFields;
            }
        }
        #endregion

        #region List view rows and CSV
        /// <summary>
        /// No filter, colour index 0, with sorting.
        /// </summary>
        public ListViewItem[] GenerateToListViewItemCollection()
        {
            return GenerateToListViewItemCollection(false, 0, true);
        }

        public ListViewItem[] GenerateToListViewItemCollection(bool ApplyFilter)
        {
            return GenerateToListViewItemCollection(ApplyFilter, 0, true);
        }

        public ListViewItem[] GenerateToListViewItemCollection(bool ApplyFilter, int FontColor)
        {
            return GenerateToListViewItemCollection(ApplyFilter, FontColor, true);
        }

        /// <summary>One row per item (only the items the filters let through when ApplyFilter), sorted by the view's sort
        /// columns unless bSortItems is false (the shorter forms sort: the lists' header clicks add a column and reload),
        /// its first value as text and the others as sub-items, its tag as the row's Tag.
        /// FontColor is the index of the view's "start date" field (-1 for none), as the schedules'
        /// GetFontColor finds it; nothing gives the colours it stands for, so rows keep the list's own.</summary>
        public ListViewItem[] GenerateToListViewItemCollection(bool ApplyFilter, int FontColor, bool bSortItems)
        {
            // SortMe reorders ViewItems itself, so the view stays in the sorted order after the
            // rows are built.
            if (bSortItems)
                SortMe();
            List<ListViewItem> rows = new List<ListViewItem>();
            foreach (ViewItem item in ViewItems)
            {
                // Filtered-out items are only left out of the returned rows; they stay in
                // ViewItems.
                if (ApplyFilter && !DoesViewItemMatchFilter(item))
                    continue;
                rows.Add(ToListViewItem(item));
            }
            return rows.ToArray();
        }

        public List<ListViewItem> GenerateListViewItemCollection()
        {
            return GenerateListViewItemCollection(0);
        }

        public List<ListViewItem> GenerateListViewItemCollection(int FontColor)
        {
            // This form never sorts and never filters.
            return new List<ListViewItem>(GenerateToListViewItemCollection(false, FontColor, false));
        }

        private ListViewItem ToListViewItem(ViewItem item)
        {
            // A row gets as many cells as the item has values, with no padding up to Fields.Count.
            // An item with no values gives one empty cell.
            ListViewItem row = new ListViewItem(item.Fields.Count > 0 ? item.Fields[0].Value : string.Empty);
            for (int i = 1; i < item.Fields.Count; i++)
                row.SubItems.Add(item.Fields[i].Value);
            row.Tag = item.Tag;
            // The check mark mirrors the tag's Checked; an item without a tag gives an unchecked
            // row.
            if (item.Tag != null)
                row.Checked = item.Tag.Checked;
            return row;
        }

        /// <summary>A header line of the column names, then one line per item; a value holding a
        /// comma, quote or line break is quoted, with its quotes doubled.</summary>
        public string GenerateToCSV()
        {
            StringBuilder csv = new StringBuilder();
            // Every line has exactly Fields.Count values: missing values become empty and extra
            // values are dropped. With 3 fields, an item holding "a","b" gives "a,b,".
            csv.AppendLine(string.Join(",", Fields.Select(f => CsvValue(f.Name))));
            foreach (ViewItem item in ViewItems)
            {
                List<string> values = new List<string>();
                for (int i = 0; i < Fields.Count; i++)
                    values.Add(CsvValue(i < item.Fields.Count ? item.Fields[i].Value : string.Empty));
                csv.AppendLine(string.Join(",", values));
            }
            return csv.ToString();
        }

        private static string CsvValue(string value)
        {
            value = value ?? string.Empty;
            // A value such as He said "hi", ok becomes "He said ""hi"", ok" including the outer
            // quotes. A null becomes an empty value.
            if (value.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0)
                return "\"" + value.Replace("\"", "\"\"") + "\"";
            return value;
        }

        public ColumnHeader[] GetColumnHeaders()
        {
            // Header widths come from each field's ColumnWidth.
            return Fields.Select(f => new ColumnHeader { Text = f.Name, Width = f.ColumnWidth }).ToArray();
        }

        public Type[] GetColumnHeadersListViewManager()
        {
            // A field without a ColumnType is reported as string, the same default the serializer
            // writes.
            return Fields.Select(f => f.ColumnType ?? typeof(string)).ToArray();
        }
        #endregion

        #region Definition and serialization
        /// <summary>
        /// The error text that LoadSerialization returns is dropped here. XML that does not parse
        /// throws from LoadXml, because that call sits outside LoadSerialization's try.
        /// </summary>
        public void SetDefinition(string Definition)
        {
            LoadSerialization(Definition);
        }

        /// <summary>
        /// A definition is the view's layout without its items.
        /// </summary>
        public string GetDefinition()
        {
            return GetSerialization(false);
        }

        public string GetSerialization()
        {
            return GetSerialization(true);
        }

        public string GetSerialization(bool ViewItemInclude)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            // The root element is the full type name, e.g. ZALDETIA.View.ShippingView.
            // LoadSerialization reads the children without checking this name.
            writer.WriteStartElement(GetType().ToString());
            writer.WriteElementString("ID", ID.ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("Name", Name ?? string.Empty);
            writer.WriteElementString("Description", Description ?? string.Empty);
            writer.WriteElementString("Category", Category ?? string.Empty);
            // bool.ToString writes "True" or "False", which LoadSerialization compares against
            // bool.TrueString.
            writer.WriteElementString("Default", Default.ToString());
            // Enums are written as their integer values in the invariant culture, so they read
            // back as the same numbers on any locale.
            writer.WriteElementString("ViewType", ((int)m_eViewType).ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("DataType", ((int)DataType).ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("FilterType", ((int)FilterType).ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("SearchFilter", SearchFilter.ToString());
            writer.WriteElementString("SecurityPermission", SecurityPermission ?? string.Empty);
            writer.WriteElementString("ServerViewName", ServerViewName ?? string.Empty);
            writer.WriteElementString("OptimizationMethod", ((int)OptimizationMethod).ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("IgnoreIndexedView", IgnoreIndexedView.ToString());

            writer.WriteStartElement("fields");
            foreach (ViewField field in Fields)
                WriteField(writer, field);
            writer.WriteEndElement();

            writer.WriteStartElement("sortfields");
            foreach (object sort in ViewSortFields)
            {
                ISortByViewColumn column = sort as ISortByViewColumn;
                // Entries that are not ISortByViewColumn are not written. WriteRaw inserts the
                // column's XML unescaped, so it must be well-formed on its own.
                if (column != null)
                    writer.WriteRaw(column.GetSerialization());
            }
            writer.WriteEndElement();

            // Items are written only for the full serialization; GetDefinition passes false.
            if (ViewItemInclude)
            {
                writer.WriteStartElement("viewitems");
                foreach (ViewItem item in ViewItems)
                    writer.WriteRaw(item.GetSerialization());
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            // Flush pushes buffered output into the StringBuilder before it is read.
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        private static void WriteField(XmlWriter writer, ViewField field)
        {
            writer.WriteStartElement("field");
            writer.WriteAttributeString("ID", field.ID.ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("Name", field.Name ?? string.Empty);
            writer.WriteAttributeString("BackendName", field.BackendName ?? string.Empty);
            writer.WriteAttributeString("DBColumnName", field.DBColumnName ?? string.Empty);
            writer.WriteAttributeString("Alias", field.Alias ?? string.Empty);
            writer.WriteAttributeString("ColumnWidth", field.ColumnWidth.ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("FieldType", ((int)field.FieldType).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("DBTable", ((int)field.DBTable).ToString(CultureInfo.InvariantCulture));
            // The type is written by its assembly-qualified name, which Type.GetType resolves in
            // ReadField. A null type is written as string.
            writer.WriteAttributeString("ColumnType", (field.ColumnType ?? typeof(string)).AssemblyQualifiedName);
            writer.WriteAttributeString("SchedulerFieldType", ((int)field.SchedulerFieldType).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("ScheduleID", field.ScheduleID.ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("IsGroup", field.IsGroup.ToString());
            writer.WriteAttributeString("DefaultSortIndex", field.DefaultSortIndex.ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("DefaultSortOrder", ((int)field.DefaultSortOrder).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("SummaryType", ((int)field.SummaryType).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("HideSummary", field.HideSummary.ToString());
            writer.WriteAttributeString("FilterOperand", ((int)field.FilterOperand).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("PartCode", field.PartCode ?? string.Empty);
            writer.WriteAttributeString("PurchasedPartViewFieldType", ((int)field.PurchasedPartViewFieldType).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("PullFrom", ((int)field.PullFrom).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("AssemblyName", field.AssemblyName ?? string.Empty);
            writer.WriteAttributeString("DirectlyRelatedAssembliesOnly", field.DirectlyRelatedAssembliesOnly.ToString());
            // Filters become <filter> children in list order. The writer escapes their text, so
            // clauses holding < or > round-trip.
            foreach (string filter in field.Filters)
                writer.WriteElementString("filter", filter);
            writer.WriteEndElement();
        }

        private static ViewField ReadField(XmlNode node)
        {
            // A missing attribute reads as "". number gives 0 when the value is missing or does
            // not parse. flag is true only for a value bool.TryParse accepts as true, in any
            // letter case.
            Func<string, string> attr = n => node.Attributes[n] != null ? node.Attributes[n].Value : string.Empty;
            Func<string, int> number = n => { int v; return int.TryParse(attr(n), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; };
            Func<string, bool> flag = n => { bool v; return bool.TryParse(attr(n), out v) && v; };
            // ColumnType falls back to string when the stored name no longer resolves. A missing
            // DefaultSortIndex reads as -1 (no default sort), but one present and unparsable reads
            // as 0.
            ViewField field = new ViewField
            {
                ID = number("ID"),
                Name = attr("Name"),
                BackendName = attr("BackendName"),
                DBColumnName = attr("DBColumnName"),
                Alias = attr("Alias"),
                ColumnWidth = number("ColumnWidth"),
                FieldType = (ViewFieldType)number("FieldType"),
                DBTable = (ViewFieldDBTable)number("DBTable"),
                ColumnType = Type.GetType(attr("ColumnType")) ?? typeof(string),
                SchedulerFieldType = (SchedulerFieldType)number("SchedulerFieldType"),
                ScheduleID = number("ScheduleID"),
                IsGroup = flag("IsGroup"),
                DefaultSortIndex = node.Attributes["DefaultSortIndex"] != null ? number("DefaultSortIndex") : -1,
                DefaultSortOrder = (SortOrder)number("DefaultSortOrder"),
                SummaryType = (ViewFieldSummaryType)number("SummaryType"),
                HideSummary = flag("HideSummary"),
                FilterOperand = (FilterOperands)number("FilterOperand"),
                PartCode = attr("PartCode"),
                PurchasedPartViewFieldType = (PurchasedPartViewFieldType)number("PurchasedPartViewFieldType"),
                PullFrom = (ViewPullFrom)number("PullFrom"),
                AssemblyName = attr("AssemblyName"),
                DirectlyRelatedAssembliesOnly = flag("DirectlyRelatedAssembliesOnly")
            };
            // Filters are read in document order, which keeps the AND/OR sequence that
            // DoesViewItemMatchFilter depends on.
            foreach (XmlNode filter in node.SelectNodes("filter"))
                field.Filters.Add(filter.InnerText);
            return field;
        }

        /// <summary>
        /// Malformed XML throws here instead of returning an error string.
        /// </summary>
        public string LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            return LoadSerialization(doc.DocumentElement);
        }

        /// <summary>Reads a view written by GetSerialization; returns "" or the error that stopped it.</summary>
        public string LoadSerialization(XmlNode Node)
        {
            try
            {
                // A missing element reads as "", so an absent number falls back to 0.
                Func<string, string> text = n => Node.SelectSingleNode(n) != null ? Node.SelectSingleNode(n).InnerText : string.Empty;
                Func<string, int> number = n => { int v; return int.TryParse(text(n), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; };
                ID = number("ID");
                Name = text("Name");
                Description = text("Description");
                Category = text("Category");
                // Matches "True" exactly, so "true" loads as false. This is stricter than
                // ReadField's case-insensitive flag.
                Default = text("Default") == bool.TrueString;
                if (Node.SelectSingleNode("ViewType") != null)
                    m_eViewType = (ViewTypes)number("ViewType");
                DataType = (ViewDataType)number("DataType");
                FilterType = (WorkOrderViewFilterType)number("FilterType");
                SearchFilter = text("SearchFilter") == bool.TrueString;
                SecurityPermission = text("SecurityPermission");
                ServerViewName = text("ServerViewName");
                OptimizationMethod = (ViewOptimizationMethod)number("OptimizationMethod");
                IgnoreIndexedView = text("IgnoreIndexedView") == bool.TrueString;

                // Fields, sort fields and items are all replaced, not merged with what the view
                // held.
                Fields = new List<ViewField>();
                foreach (XmlNode fieldNode in Node.SelectNodes("fields/field"))
                    Fields.Add(ReadField(fieldNode));

                // Only ViewSortFields is rebuilt from the XML; m_oSortColumns keeps whatever
                // comparers it already held.
                ViewSortFields = new ArrayList();
                XmlNode sorts = Node.SelectSingleNode("sortfields");
                if (sorts != null)
                {
                    // Each child node becomes a SortByViewColumn and reads itself, whatever its
                    // element name.
                    foreach (XmlNode sortNode in sorts.ChildNodes)
                    {
                        SortByViewColumn column = new SortByViewColumn();
                        column.LoadSerialization(sortNode);
                        ViewSortFields.Add(column);
                    }
                }

                // Without a viewitems element, as in a definition, the view ends up with no items.
                ViewItems = new ViewItemCollection();
                XmlNode items = Node.SelectSingleNode("viewitems");
                if (items != null)
                {
                    foreach (XmlNode itemNode in items.ChildNodes)
                    {
                        ViewItem item = new ViewItem();
                        item.LoadSerialization(itemNode);
                        ViewItems.Add(item);
                    }
                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                // Any exception ends the load with its message. Properties assigned before the
                // failure keep their new values.
                return ex.Message;
            }
        }

        public IView CloneMe()
        {
            // MemberwiseClone copies every field; the lines after it give the clone its own lists.
            // The sort column objects in ViewSortFields, m_oSortColumns, Paging and SearchCriteria
            // stay shared with the original.
            BaseView clone = (BaseView)MemberwiseClone();
            clone.Fields = Fields.Select(field => field.CloneMe()).ToList();
            clone.ViewItems = new ViewItemCollection();
            foreach (ViewItem item in ViewItems)
                clone.ViewItems.Add((ViewItem)item.CloneMe());
            clone.ViewSortFields = new ArrayList(ViewSortFields);
            clone.m_oDefaultSortFields = new List<ISortByViewColumn>(m_oDefaultSortFields);
            return clone;
        }
        #endregion

        #region Report XML
        public string GenerateReportXml()
        {
            // The shorter overloads pass the view's ViewTagUseColumnName property, except where a
            // caller gives the flag.
            return GenerateReportXml(false, null, ViewTagUseColumnName);
        }

        public string GenerateReportXml(bool checkedItemsOnly)
        {
            return GenerateReportXml(checkedItemsOnly, null, ViewTagUseColumnName);
        }

        /// <summary>
        /// Here the parameter hides the property of the same name.
        /// </summary>
        public string GenerateReportXml(bool checkedItemsOnly, bool ViewTagUseColumnName)
        {
            return GenerateReportXml(checkedItemsOnly, null, ViewTagUseColumnName);
        }

        public string GenerateReportXml(ViewBatch Batch)
        {
            return GenerateReportXml(false, Batch, ViewTagUseColumnName);
        }

        public string GenerateReportXml(ViewBatch Batch, bool ViewTagUseColumnName)
        {
            return GenerateReportXml(false, Batch, ViewTagUseColumnName);
        }

        /// <summary>
        /// The view as report data: a "ReportData" root with the view's name, the batch (when one
        /// is given) and one element per item (only the checked ones when checkedItemsOnly) holding
        /// a child per column.
        /// </summary>
        public string GenerateReportXml(bool checkedItemsOnly, ViewBatch Batch, bool ViewTagUseColumnName)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("ReportData");
            writer.WriteAttributeString("ViewName", Name ?? string.Empty);
            // The batch's XML comes first, raw, ahead of the items.
            if (Batch != null)
                writer.WriteRaw(Batch.GetSerialization());
            foreach (ViewItem item in ViewItems)
            {
                // With checkedItemsOnly, items without a tag are skipped along with the unchecked
                // ones.
                if (checkedItemsOnly && (item.Tag == null || !item.Tag.Checked))
                    continue;
                writer.WriteRaw(item.GenerateXml(Fields, ViewTagUseColumnName));
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>The report data of each item on its own.</summary>
        public List<string> GenerateReportXmlPerViewItem(bool checkedItemsOnly)
        {
            List<string> result = new List<string>();
            foreach (ViewItem item in ViewItems)
            {
                if (checkedItemsOnly && (item.Tag == null || !item.Tag.Checked))
                    continue;
                // The root is built by concatenation. SecurityElement.Escape turns & < > " ' in
                // the name into entities, and the item's XML is inserted as is.
                result.Add("<ReportData ViewName=\"" + System.Security.SecurityElement.Escape(Name ?? string.Empty) + "\">"
                    + item.GenerateXml(Fields, ViewTagUseColumnName) + "</ReportData>");
            }
            return result;
        }
        #endregion

        #region Sorting
        public IComparer GetFieldIComparer(int FieldIndex, bool Ascending)
        {
            // An index past the last field gets string comparison; a negative index throws from
            // the list indexer.
            return new SortByViewColumn(FieldIndex, FieldIndex < Fields.Count ? Fields[FieldIndex].ColumnType : typeof(string),
                Ascending ? SortOrder.Ascending : SortOrder.Descending).Comparer;
        }

        public List<SorterStruct> GenerateSorterStructs()
        {
            List<SorterStruct> sorters = new List<SorterStruct>();
            // The list positions match the field positions, one ascending and one descending
            // comparer each.
            for (int i = 0; i < Fields.Count; i++)
            {
                sorters.Add(new SorterStruct
                {
                    DisplayName = Fields[i].Name,
                    SortByAsc = GetFieldIComparer(i, true),
                    SortByDesc = GetFieldIComparer(i, false)
                });
            }
            return sorters;
        }

        public void AddSortColumn(int ColumnValue, SortOrder Order)
        {
            // Keeps ViewSortFields and m_oSortColumns in step. Each new column is appended, so it
            // only breaks ties left by the columns already there.
            SortByViewColumn column = new SortByViewColumn(ColumnValue,
                ColumnValue < Fields.Count ? Fields[ColumnValue].ColumnType : typeof(string), Order);
            ViewSortFields.Add(column);
            m_oSortColumns.Add(column.Comparer);
        }

        public void AddSortColumn(IComparer sorter)
        {
            // The comparer is neither serialized nor counted by DefaultSortOverridden, because
            // ViewSortFields is not touched.
            m_oSortColumns.Add(sorter);
        }

        public void AddSortColumns(ArrayList sorters)
        {
            foreach (object sorter in sorters)
            {
                // The ISortByViewColumn test comes first, so an object that is also an IComparer
                // is stored in both lists. Entries of any other type are ignored.
                if (sorter is ISortByViewColumn)
                {
                    ViewSortFields.Add(sorter);
                    m_oSortColumns.Add(((ISortByViewColumn)sorter).Comparer);
                }
                else if (sorter is IComparer)
                {
                    m_oSortColumns.Add((IComparer)sorter);
                }
            }
        }

        public void ClearSortColumns()
        {
            // Clearing both lists makes SortMe fall back to DefaultSortFields.
            m_oSortColumns.Clear();
            ViewSortFields.Clear();
        }

        /// <summary>True when the user chose sort columns of their own.</summary>
        public bool DefaultSortOverridden()
        {
            // Only ViewSortFields counts, so comparers added through AddSortColumn(IComparer)
            // alone leave this false.
            return ViewSortFields.Count > 0;
        }

        /// <summary>
        /// Sorts the items by the chosen sort columns, else by the default ones; a later column
        /// only breaks the ties of the earlier ones, and items equal on all keep their order.
        /// </summary>
        public void SortMe()
        {
            // A copy is taken so the default comparers added below never enter m_oSortColumns.
            List<IComparer> columns = new List<IComparer>(m_oSortColumns);
            if (columns.Count == 0)
                columns.AddRange(DefaultSortFields.Select(f => f.Comparer));
            if (columns.Count == 0)
                return;
            // Each item is paired with its current position for the final tie-break.
            List<KeyValuePair<int, ViewItem>> indexed = ViewItems.Select((item, index) => new KeyValuePair<int, ViewItem>(index, item)).ToList();
            // List.Sort is not stable, so the original index is the last key. Items X (index 0)
            // and Y (index 1) that are equal on every column keep X before Y.
            indexed.Sort((a, b) =>
            {
                foreach (IComparer column in columns)
                {
                    int result = column.Compare(a.Value, b.Value);
                    if (result != 0)
                        return result;
                }
                return a.Key.CompareTo(b.Key);
            });
            List<ViewItem> sorted = indexed.Select(x => x.Value).ToList();
            // The same collection object is refilled, so holders of ViewItems see the new order.
            ViewItems.Clear();
            foreach (ViewItem item in sorted)
                ViewItems.Add(item);
        }

        public void SwapItemPosition(IViewTag Tag1, IViewTag Tag2)
        {
            // Tags are compared by reference. If either tag is missing, nothing changes.
            int first = ViewItems.FindIndex(i => i.Tag == Tag1);
            int second = ViewItems.FindIndex(i => i.Tag == Tag2);
            if (first < 0 || second < 0)
                return;
            ViewItem item = ViewItems[first];
            ViewItems[first] = ViewItems[second];
            ViewItems[second] = item;
        }
        #endregion

        #region Filters
        public void ClearFilterColumns()
        {
            foreach (ViewField field in Fields)
                field.Filters.Clear();
        }

        /// <summary>
        /// Whether the item's values pass the columns' filters. Each filter is a clause on the
        /// column's value ("= 'A'", "&lt;&gt; 5", "&gt;= 10", "LIKE 'AB%'", "IS NULL") or the AND/OR that
        /// joins a column's clauses; the columns are joined by each column's FilterOperand (And, Or).
        /// </summary>
        public bool DoesViewItemMatchFilter(ViewItem oViewItem)
        {
            // Stays null until the first field that has filters. That field's FilterOperand is
            // never read; each later one joins its result to the running value, left to right. A
            // true, then B (Or) false, then C (And) false gives (true || false) && false = false.
            bool? result = null;
            for (int i = 0; i < Fields.Count; i++)
            {
                ViewField field = Fields[i];
                // Fields without filters neither pass nor fail an item.
                if (field.Filters.Count == 0)
                    continue;
                // An item with fewer values than fields is tested against "" for the missing ones.
                string value = i < oViewItem.Fields.Count ? oViewItem.Fields[i].Value : string.Empty;
                // the clauses are joined by the AND/OR entries between them, as GenerateFilterClause joins them (AND first)
                bool fieldMatch = false, clausesMatch = true;
                foreach (string filter in field.Filters)
                {
                    // Joiners are recognised in any letter case and with surrounding spaces. Other
                    // entries go to ViewFilterClause.Matches untrimmed. With filters "= 'A'",
                    // "AND", "<> 'B'", "OR", "= 'C'" and value C, the first group is false, the OR
                    // saves it, and "= 'C'" makes the field true.
                    string joiner = filter.Trim().ToUpperInvariant();
                    if (joiner == "OR") { fieldMatch |= clausesMatch; clausesMatch = true; }
                    else if (joiner != "AND") clausesMatch &= ViewFilterClause.Matches(filter, value, field.ColumnType);
                }
                // The last group after the final OR still counts. A field whose only entries are
                // joiners matches.
                fieldMatch |= clausesMatch;
                if (result == null)
                    result = fieldMatch;
                else if (field.FilterOperand == FilterOperands.Or)
                    result = result.Value || fieldMatch;
                else
                    result = result.Value && fieldMatch;
            }
            // With no filter on any field, every item matches.
            return result ?? true;
        }
        #endregion
    }
}
