// Stand-in for the report engine's viewer control (no package serves it; a plain stand-in of a
// renderer): a toolbar over the document's text, one page after another.
using System;
using System.Linq;
using System.Windows.Forms;

namespace DataDynamics.ActiveReports.Viewer
{
    public class ToolClickEventArgs : EventArgs
    {
        public ToolClickEventArgs(long id, string caption) { ID = id; Caption = caption; }
        public long ID { get; private set; }
        public string Caption { get; private set; }
    }

    public class Viewer : UserControl
    {
        /// <summary>The ID of the toolbar's built-in print tool.</summary>
        private const long PrintToolID = 2;

        private readonly ToolStrip m_oToolbar = new ToolStrip { Name = "toolbar" };
        private readonly System.Windows.Forms.TextBox m_oPages = new System.Windows.Forms.TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Name = "pages" };
        private Document.Document m_oDocument;

        public event EventHandler<ToolClickEventArgs> ToolClick;

        public Viewer()
        {
            Controls.Add(m_oPages);
            Controls.Add(m_oToolbar);
            AddTool(PrintToolID, "&Print");
        }

        public Document.Document Document
        {
            get { return m_oDocument; }
            set
            {
                m_oDocument = value;
                m_oPages.Text = value == null ? "" : string.Join("\r\n\r\n", value.Pages.Select(p => string.Join("\r\n", p.Lines)));
            }
        }

        public bool ToolbarVisible
        {
            get { return m_oToolbar.Visible; }
            set { m_oToolbar.Visible = value; }
        }

        /// <summary>Adds a button to the toolbar; clicking it raises ToolClick with its ID (the print tool prints first).</summary>
        public void AddTool(long id, string caption)
        {
            ToolStripButton button = new ToolStripButton(caption) { Tag = id, Name = "tool" + id };
            button.Click += (sender, e) => ClickTool(id);
            m_oToolbar.Items.Add(button);
        }

        public void ClickTool(long id)
        {
            ToolStripItem item = m_oToolbar.Items["tool" + id];
            if (id == PrintToolID && (m_oDocument == null || !m_oDocument.Print(true, false)))
                return;
            ToolClick?.Invoke(this, new ToolClickEventArgs(id, item.Text));
        }
    }
}
