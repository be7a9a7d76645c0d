using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The preference screen's XML editor (the editor's frmPreferences, Edit XML): the preference or global
    /// change XML the screen wrote, edited as text. Save stores it through the editor's data access
    /// (UpdatePreferences or UpdateGlobalChanges, as the screen's own save), since the screen reads its
    /// groups again from the database once the editor closes with OK; XML holds the saved text.
    /// </summary>
    public class frmXmlEditor : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly bool m_bPreferences;
        private readonly TextBox txtXml = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = false };
        private readonly Button butSave = new Button { Text = "Save" };
        private readonly Button butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        public string XML { get; private set; }

        public frmXmlEditor(EditorAppObject AO, string xml, bool preferences, bool allBrandsAllowed)
        {
            m_AO = AO;
            m_bPreferences = preferences;
            XML = xml;
            Text = preferences ? "Preferences XML" : "Global Changes XML";
            txtXml.SetBounds(10, 10, 600, 400);
            txtXml.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            txtXml.Text = xml;
            Controls.Add(txtXml);
            butSave.SetBounds(450, 420, 75, 23);
            butCancel.SetBounds(535, 420, 75, 23);
            butSave.Anchor = butCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            butSave.Click += butSave_Click;
            Controls.Add(butSave);
            Controls.Add(butCancel);
            CancelButton = butCancel;
            ClientSize = new System.Drawing.Size(620, 453);
        }

        private void butSave_Click(object sender, System.EventArgs e)
        {
            string xml = txtXml.Text;
            try
            {
                new System.Xml.XmlDocument().LoadXml(xml);
            }
            catch (System.Xml.XmlException ex)
            {
                MessageBox.Show(ex.Message, "Invalid XML");
                return;
            }
            bool success = m_bPreferences ? m_AO.DataAccess.UpdatePreferences(xml, -1) : m_AO.DataAccess.UpdateGlobalChanges(xml, -1);
            if (!success)
            {
                MessageBox.Show("Unable to update XML.", "Update error");
                return;
            }
            XML = xml;
            DialogResult = DialogResult.OK;
        }
    }
}
