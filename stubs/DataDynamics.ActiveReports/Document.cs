// Stand-in for the report engine's run document (no package serves it; a plain stand-in of a renderer):
// pages of text lines, printed with System.Drawing.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace DataDynamics.ActiveReports.Document
{
    public class Page
    {
        public Page(IEnumerable<string> lines) { Lines = new List<string>(lines); }
        public List<string> Lines { get; private set; }

        /// <summary>Draws the page's lines from the top left of the bounds, one font height apart.</summary>
        internal void Draw(Graphics g, RectangleF bounds)
        {
            using (Font font = new Font(FontFamily.GenericMonospace, 9f))
            {
                float y = bounds.Top;
                foreach (string line in Lines)
                {
                    g.DrawString(line, font, Brushes.Black, bounds.Left, y);
                    y += font.GetHeight(g);
                }
            }
        }
    }

    public class Document
    {
        public Document() { Pages = new List<Page>(); }
        public List<Page> Pages { get; private set; }
        public string Name { get; set; }
        public PrinterSettings PrinterSettings { get; set; } = new PrinterSettings();

        /// <summary>Prints every page; false when the print dialog is cancelled.</summary>
        public bool Print(bool showPrintDialog, bool showPreview)
        {
            int next = 0;
            using (PrintDocument print = new PrintDocument { DocumentName = Name ?? "", PrinterSettings = PrinterSettings })
            {
                print.BeginPrint += (s, e) => next = 0;
                print.PrintPage += (s, e) =>
                {
                    if (next < Pages.Count)
                        Pages[next++].Draw(e.Graphics, e.MarginBounds);
                    e.HasMorePages = next < Pages.Count;
                };
                if (showPrintDialog)
                    using (PrintDialog dialog = new PrintDialog { Document = print })
                        if (dialog.ShowDialog() != DialogResult.OK)
                            return false;
                if (showPreview)
                    using (PrintPreviewDialog preview = new PrintPreviewDialog { Document = print })
                        preview.ShowDialog();
                else
                    print.Print();
            }
            return true;
        }
    }
}
