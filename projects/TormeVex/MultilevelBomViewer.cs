using System;
using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// Written from its callers (the item master editor names TormeVex.MultilevelBomViewer; no project holds it): the
    /// multilevel BOM viewer's window over MultilevelBomViewerControl, with a part name search the caller answers
    /// (SearchPartNamesButtonClick, then SearchPartNamesResult) and the bill's XML after an edit (GetBOMXml).
    /// </summary>
    public class MultilevelBomViewer : Form
    {
        private readonly MultilevelBomViewerControl m_oViewer = new MultilevelBomViewerControl { Dock = DockStyle.Fill };
        private readonly TextBox txtPartName = new TextBox { Width = 200, ReadOnly = true };

        public event EventHandler SearchPartNamesButtonClick;

        public MultilevelBomViewer(MultiLevelBomViewerParameters parameters)
        {
            Text = "Bill of Materials";
            MinimumSize = new Size(400, 300);
            Size = new Size(640, 520);
            StartPosition = FormStartPosition.CenterParent;
            m_oViewer.Initialize(parameters);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = parameters.Editable };
            Button search = new Button { Text = "Search Parts", AutoSize = true, Enabled = parameters.Editable };
            search.Click += (s, e) => { if (SearchPartNamesButtonClick != null) SearchPartNamesButtonClick(this, EventArgs.Empty); };
            buttons.Controls.AddRange(new Control[] { cancel, ok, search, txtPartName });
            CancelButton = cancel;
            Controls.Add(m_oViewer);
            Controls.Add(buttons);
        }

        /// <summary>The part name the caller's search found.</summary>
        public string SearchPartNamesResult
        {
            get { return txtPartName.Text; }
            set { txtPartName.Text = value; }
        }

        /// <summary>The bill's XML after an edit; null when it was not edited.</summary>
        public string GetBOMXml()
        {
            return m_oViewer.newXML;
        }
    }
}
