// Written from its callers (formNewClient's comment and terms buttons).
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>Edits a free text (a client's comment or terms); OK hands it back in EditedText.</summary>
    public class FormEditText : Form
    {
        private TextBox textEdit;

        public FormEditText(string text, string title, Icon icon)
        {
            InitializeComponent(title, icon);
            textEdit.Text = text ?? string.Empty;
        }

        public string EditedText
        {
            get { return textEdit.Text; }
        }

        private void InitializeComponent(string title, Icon icon)
        {
            TableLayoutPanel table = DialogLayout.Begin(this, title, icon, 420, 260,
                DialogLayout.Button("butOK", "OK", DialogResult.OK), DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            textEdit = DialogLayout.Row(table, title, new TextBox { Name = "textEdit", Multiline = true, AcceptsReturn = true, ScrollBars = ScrollBars.Vertical }, true);
            AcceptButton = null;
        }
    }
}
