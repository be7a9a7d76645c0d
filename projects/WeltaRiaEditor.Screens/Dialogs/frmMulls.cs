/*
 * Edits one mull option held in the Mull property, which is the object the caller handed in. The
 * constructor fills the controls from it, and only Save copies them back, so Cancel leaves it
 * unchanged. Save validates the name, copies the fields, stores them through AddEditMullOption and
 * takes the returned ID as Mull.MullID before closing with OK. Values opens the option's values
 * screen with its ID and stored orientation, and is usable only for an option that already had a
 * nonzero ID when the dialog opened.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The mull option dialog that the editor's window set mulls opens: a new mull option (ID 0), or the given
    /// one, edited field by field and saved through the editor's data access (AddEditMullOption, which
    /// adds an option without an ID and returns its new ID); Values opens a saved option's mull values
    /// (the editor's frmMullOptionsToValues, for its orientation).
    /// </summary>
    public class frmMulls : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly int iWindowSetID;
        private readonly TextBox txtDisplayName = new TextBox();
        private readonly TextBox txtBackendName = new TextBox();
        private readonly ComboBox cboOrientation = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly CheckBox chkVisible = new CheckBox { Text = "Visible" };
        private readonly TextBox txtHelpImage = new TextBox();
        private readonly TextBox txtHelpDescription = new TextBox();
        private readonly Button butSave = new Button { Text = "Save" };
        private readonly Button butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
        private readonly Button butValues = new Button { Text = "Values" };

        /// <summary>
        /// Without a given option the dialog edits a fresh ExtensibleMull marked visible.
        /// </summary>
        public frmMulls(int WindowSetID, EditorAppObject AO) : this(WindowSetID, AO, new ExtensibleMull { Visible = true }) { }

        public frmMulls(int WindowSetID, EditorAppObject AO, ExtensibleMull Mull)
        {
            m_AO = AO;
            iWindowSetID = WindowSetID;
            this.Mull = Mull;
            Text = "Mull Option";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            if (AO != null && AO.AppIcon != null)
                Icon = AO.AppIcon;
            cboOrientation.Items.AddRange(Enum.GetValues(typeof(MullOrientations)).Cast<object>().ToArray());
            int y = 10;
            foreach (var (label, control) in new (string, Control)[] { ("Display Name", txtDisplayName), ("Backend Name", txtBackendName), ("Orientation", cboOrientation),
                ("", chkVisible), ("Help Image", txtHelpImage), ("Help Description", txtHelpDescription) })
            {
                Controls.Add(new Label { Text = label, Left = 10, Top = y + 3, Width = 100 });
                control.SetBounds(110, y, 220, 20);
                Controls.Add(control);
                y += 28;
            }
            butSave.SetBounds(170, y + 5, 75, 23);
            butCancel.SetBounds(255, y + 5, 75, 23);
            butValues.SetBounds(10, y + 5, 75, 23);
            // This is computed once. Save closes the dialog, so a new option never enables Values
            // here.
            butValues.Enabled = Mull.MullID != 0;
            butValues.Click += butValues_Click;
            Controls.Add(butValues);
            butSave.Click += butSave_Click;
            Controls.Add(butSave);
            Controls.Add(butCancel);
            CancelButton = butCancel;
            ClientSize = new System.Drawing.Size(340, y + 40);

            txtDisplayName.Text = Mull.DisplayName;
            txtBackendName.Text = Mull.BackendName;
            // Items are the boxed MullOrientations values, so the stored orientation selects its
            // equal entry.
            cboOrientation.SelectedItem = Mull.MullOrientation;
            chkVisible.Checked = Mull.Visible;
            txtHelpImage.Text = Mull.ImageLocation;
            txtHelpDescription.Text = Mull.ImageDescription;
        }

        /// <summary>The mull option edited here; a new one has its ID once it is saved.</summary>
        public ExtensibleMull Mull { get; }

        private void butValues_Click(object sender, EventArgs e)
        {
            // Passes Mull.MullOrientation, which is still the stored orientation, because combo
            // changes reach Mull only on Save.
            using (var dlg = new frmMullOptionsToValues(iWindowSetID, Mull.MullID, m_AO, Mull.MullOrientation))
                dlg.ShowDialog(this);
        }

        private void butSave_Click(object sender, EventArgs e)
        {
            try
            {
                // The editor's field rule for a name, refusing with its own message.
                Validation.ValidateTxtName(txtDisplayName.Text.Trim());
            }
            catch (Exception ex)
            {
                // A refused name leaves the dialog open and Mull untouched.
                MessageBox.Show(this, ex.Message, Text);
                return;
            }
            Mull.DisplayName = txtDisplayName.Text.Trim();
            Mull.BackendName = txtBackendName.Text.Trim();
            Mull.MullOrientation = (MullOrientations)cboOrientation.SelectedItem;
            Mull.Visible = chkVisible.Checked;
            Mull.ImageLocation = txtHelpImage.Text;
            Mull.ImageDescription = txtHelpDescription.Text;
            // Every argument comes from Mull after the copies above, so the stored option matches
            // the controls. The returned ID replaces MullID.
            Mull.MullID = m_AO.DataAccess.AddEditMullOption(Mull.MullID, Mull.Visible, Mull.DisplayName, Mull.BackendName, Mull.MullOrientation, Mull.ImageLocation, Mull.ImageDescription);
            DialogResult = DialogResult.OK;
        }
    }
}
