using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.InventoryManager
{
    /// <summary>The journal's find dialog: Find hands the document number typed to the FindJournal handlers.</summary>
    public class FormFindJournal : Form
    {
        private readonly TextBox txtFind = new TextBox { Location = new Point(10, 12), Width = 200 };

        public event FindJournalHandler FindJournal;

        public FormFindJournal()
        {
            Text = "Find Document Number";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(300, 70);
            Button btnFind = new Button { Text = "Find", Location = new Point(215, 10) };
            btnFind.Click += delegate { if (FindJournal != null) FindJournal(txtFind.Text); };
            Controls.Add(txtFind);
            Controls.Add(btnFind);
            AcceptButton = btnFind;
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }
}
