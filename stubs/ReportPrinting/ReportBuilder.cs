// Stand-in for the ReportPrinting library (not served here): adds page headers, text, tables
// and page breaks to a ReportDocument, in order.
using System;
using System.Data;

namespace ReportPrinting
{
    public class ReportBuilder
    {
        private readonly ReportDocument _document;
        private ReportDocument.Table _table;

        public ReportBuilder(ReportDocument reportDocument)
        {
            _document = reportDocument;
        }

        /// <summary>Header printed on every page; "%p" is replaced by the page number.</summary>
        public void AddPageHeader(string left, string center, string right)
            => _document.PageHeader = new[] { left, center, right };

        /// <summary>
        /// Plain, as the layout engine is a renderer's part and not rebuilt: whatever the direction,
        /// the items that follow print one under another.
        /// </summary>
        public void StartLinearLayout(Direction direction) { }

        public void FinishLinearLayout() { }

        public void AddText(string text) => AddText(text, TextStyle.Normal);

        public void AddText(string text, TextStyle style)
            => _document.Items.Add(new ReportDocument.Text { Value = text, Style = style });

        public void AddPageBreak() => _document.Items.Add(new ReportDocument.PageBreak());

        /// <summary>Adds a table over the view's rows; its columns follow with AddColumn.</summary>
        public void AddTable(DataView dataView, bool showHeader)
        {
            _table = new ReportDocument.Table { View = dataView, ShowHeader = showHeader };
            _document.Items.Add(_table);
        }

        /// <summary>As AddTable(dataView, showHeader), the columns sharing percentWidth of the page's width.</summary>
        public void AddTable(DataView dataView, bool showHeader, int percentWidth)
        {
            AddTable(dataView, showHeader);
            _table.PercentWidth = percentWidth;
        }

        /// <summary>Adds a column of the last table: the field, its header and its width in inches.</summary>
        public void AddColumn(string field, string header, float maxWidth, bool sizeWidthToHeader, bool sizeWidthToContents)
        {
            if (_table == null)
                throw new InvalidOperationException("AddColumn needs a table.");
            if (!_table.View.Table.Columns.Contains(field))
                throw new ArgumentException("The table has no column " + field + ".", nameof(field));
            _table.Columns.Add(new ReportDocument.Column { Field = field, Header = header, Width = maxWidth * 100f });
        }
    }
}
