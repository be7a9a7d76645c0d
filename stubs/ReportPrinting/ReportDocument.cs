// Stand-in for the ReportPrinting library (not served here): a PrintDocument that asks its
// IReportMaker for content when printing begins and draws it page by page.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;

namespace ReportPrinting
{
    /// <summary>
    /// Rebuilds its items from ReportMaker each time printing begins, then draws them page by page.
    /// The next item and table row are kept in fields, so a table cut off by the page bottom
    /// continues on the next page. Text and rows are laid out in hundredths of an inch, with
    /// margins given in inches and multiplied by 100. A page break ends a page only when that page
    /// already has content.
    /// </summary>
    public class ReportDocument : PrintDocument
    {
        internal abstract class Item { }
        internal class Text : Item { public string Value; public TextStyle Style; }
        internal class PageBreak : Item { }
        internal class Column { public string Field; public string Header; public float Width; }
        internal class Table : Item { public DataView View; public bool ShowHeader; public int PercentWidth; public List<Column> Columns = new List<Column>(); }

        internal readonly List<Item> Items = new List<Item>();
        internal string[] PageHeader;

        private int _item;
        private int _row;
        private int _page;

        public IReportMaker ReportMaker { get; set; }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            Items.Clear();
            PageHeader = null;
            _item = _row = _page = 0;
            ReportMaker?.MakeDocument(this);
            base.OnBeginPrint(e);
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            _page++;
            Graphics g = e.Graphics;
            RectangleF area = e.MarginBounds;
            float y = area.Top;
            if (PageHeader != null)
            {
                Font font = TextStyle.Normal.Font;
                g.DrawString(PageHeader[0], font, Brushes.Black, area.Left, y);
                string right = PageHeader[2].Replace("%p", _page.ToString());
                g.DrawString(right, font, Brushes.Black, area.Right - g.MeasureString(right, font).Width, y);
                y += font.GetHeight(g) * 2;
            }
            float top = y;
            while (_item < Items.Count)
            {
                Item item = Items[_item];
                if (item is PageBreak)
                {
                    _item++;
                    if (y > top)
                        break;
                    continue;
                }
                if (item is Text text)
                {
                    float height = text.Style.Font.GetHeight(g) * 1.5f + (text.Style.MarginTop + text.Style.MarginBottom) * 100f;
                    if (y + height > area.Bottom && y > top)
                        break;
                    y += text.Style.MarginTop * 100f;
                    g.DrawString(text.Value, text.Style.Font, text.Style.Brush, area.Left, y);
                    y += height - text.Style.MarginTop * 100f;
                    _item++;
                    continue;
                }
                Table table = (Table)item;
                if (!DrawTable(g, table, area, top, ref y))
                    break;
                _item++;
                _row = 0;
            }
            e.HasMorePages = _item < Items.Count;
        }

        /// <summary>Draws the rows that fit; false when the table goes on on the next page.</summary>
        private bool DrawTable(Graphics g, Table table, RectangleF area, float top, ref float y)
        {
            if (table.PercentWidth > 0)
            {
                float total = 0;
                foreach (Column c in table.Columns)
                    total += c.Width;
                foreach (Column c in table.Columns)
                    c.Width = c.Width / total * area.Width * table.PercentWidth / 100f;
                table.PercentWidth = 0;
            }
            Font font = TextStyle.TableRow.Font;
            bool first = y <= top;
            if (table.ShowHeader)
                y = DrawRow(g, table, area, y, c => c.Header, TextStyle.TableHeader);
            for (; _row < table.View.Count; _row++)
            {
                DataRowView row = table.View[_row];
                float height = RowHeight(g, table, c => Convert.ToString(row[c.Field]), font);
                if (y + height > area.Bottom && !first)
                    return false;
                y = DrawRow(g, table, area, y, c => Convert.ToString(row[c.Field]), TextStyle.TableRow);
                first = false;
            }
            y += font.GetHeight(g);
            return true;
        }

        private static float RowHeight(Graphics g, Table table, Func<Column, string> text, Font font)
        {
            float height = font.GetHeight(g);
            foreach (Column c in table.Columns)
                height = Math.Max(height, g.MeasureString(text(c), font, (int)c.Width).Height);
            return height;
        }

        private static float DrawRow(Graphics g, Table table, RectangleF area, float y, Func<Column, string> text, TextStyle style)
        {
            Font font = style.Font;
            float height = RowHeight(g, table, text, font);
            float x = area.Left;
            foreach (Column c in table.Columns)
            {
                if (style.BackgroundBrush != null)
                    g.FillRectangle(style.BackgroundBrush, x, y, c.Width, height);
                g.DrawString(text(c), font, style.Brush, new RectangleF(x, y, c.Width, height));
                x += c.Width;
            }
            return y + height;
        }
    }
}
