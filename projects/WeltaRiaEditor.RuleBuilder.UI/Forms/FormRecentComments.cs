using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
    /// <summary>
    /// Lists the user's most recent change control comments so that one can be used again
    /// (FormChangeControlComments opens it; no project holds it). OK hands back the chosen comment.
    /// </summary>
    public class FormRecentComments : Form
    {
        private readonly ListBox lstComments = new ListBox();

        public FormRecentComments()
        {
            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            Panel pnlButtons = new Panel { Dock = DockStyle.Bottom, Height = btnOK.Height };
            pnlButtons.Controls.Add(btnOK);
            pnlButtons.Controls.Add(btnCancel);
            lstComments.Dock = DockStyle.Fill;
            lstComments.DoubleClick += (sender, e) => DialogResult = DialogResult.OK;
            Controls.Add(lstComments);
            Controls.Add(pnlButtons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Text = "Recent Comments";
        }

        /// <summary>The comment chosen, or null when none is.</summary>
        public string SelectedComment
        {
            get { return lstComments.SelectedItem as string; }
        }

        public void Initialize(List<string> comments)
        {
            lstComments.Items.Clear();
            lstComments.Items.AddRange(comments.ToArray());
            if (comments.Count > 0)
            {
                lstComments.SelectedIndex = 0;
            }
        }
    }
}
