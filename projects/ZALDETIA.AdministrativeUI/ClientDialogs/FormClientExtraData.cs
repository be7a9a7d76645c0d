// Written from its caller (formNewClient's extra fields button).
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Edits the client's extra fields in the array it is handed (SaveClient copies them into the
    /// client's data): OK writes each box back into its place.
    /// </summary>
    public class FormClientExtraData : Form
    {
        private readonly string[] m_sExtraFields;
        private TextBox[] m_aTextFields;

        public FormClientExtraData(clsApplicationConfiguration config, Icon icon, string[] extraFields)
        {
            m_sExtraFields = extraFields;
            InitializeComponent(icon);
        }

        private void butOK_Click(object sender, System.EventArgs e)
        {
            for (int i = 0; i < m_aTextFields.Length; i++)
            {
                m_sExtraFields[i] = m_aTextFields[i].Text;
            }
        }

        private void InitializeComponent(Icon icon)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Extra Fields", icon, 420, 480, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            m_aTextFields = new TextBox[m_sExtraFields.Length];
            for (int i = 0; i < m_aTextFields.Length; i++)
            {
                m_aTextFields[i] = DialogLayout.Text(table, "textExtraField" + (i + 1), "Extra field " + (i + 1), m_sExtraFields[i]);
            }
        }
    }
}
