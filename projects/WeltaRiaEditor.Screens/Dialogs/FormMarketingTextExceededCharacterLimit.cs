using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>The marketing text screen's notice: the nodes (each by its path) whose text is longer than the limit.</summary>
    public class FormMarketingTextExceededCharacterLimit : Form
    {
        public FormMarketingTextExceededCharacterLimit(IList<string> nodeHierarchies, int maxLength, Icon icon)
        {
            Text = "Marketing Text";
            Icon = icon;
            ClientSize = new Size(480, 300);
            StartPosition = FormStartPosition.CenterParent;
            var lblMessage = new Label { Dock = DockStyle.Top, Height = 36, Text = string.Format("The marketing text of these nodes is longer than {0} characters:", maxLength) };
            var lstNodes = new ListBox { Name = "lstNodes", Dock = DockStyle.Fill, HorizontalScrollbar = true };
            foreach (string node in nodeHierarchies)
                lstNodes.Items.Add(node);
            var btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(lstNodes);
            Controls.Add(lblMessage);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
        }
    }
}
