/*
 * Edits one mull value. The constructor lays the fields out in one labelled column, starts from a
 * blank value, replaces it with the stored value whose ID matches if one is found, and fills the
 * controls. Save runs the editor's validators and shows the first failure's message while staying
 * open. On success it copies the controls back into MullValue, passes it to SaveMullValue, and
 * closes with OK for the caller to read MullValue.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The mull value dialog that the editor's mull list opens for a window set: a new value, or the value of
    /// the given ID, edited field by field (the MullValues columns) and saved through the editor's data
    /// access (SaveMullValue), which gives a new value its ID.
    /// </summary>
    public class frmMullValues : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly int iWindowSetID;
        private readonly TextBox txtDisplayName = new TextBox();
        private readonly TextBox txtBackendName = new TextBox();
        private readonly TextBox txtValue = new TextBox();
        private readonly TextBox txtOrder = new TextBox();
        private readonly ComboBox cboOrientation = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox cboType = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly CheckBox chkVisible = new CheckBox { Text = "Visible", Checked = true };
        private readonly TextBox txtHelpImage = new TextBox();
        private readonly TextBox txtHelpDescription = new TextBox();
        private readonly Button butSave = new Button { Text = "Save" };
        private readonly Button butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        /// <summary>
        /// Passing Guid.Empty means no stored value is looked up, so the dialog opens blank.
        /// </summary>
        public frmMullValues(int WindowSetID, EditorAppObject AO) : this(WindowSetID, AO, Guid.Empty) { }

        public frmMullValues(int WindowSetID, EditorAppObject AO, Guid MullID)
        {
            m_AO = AO;
            iWindowSetID = WindowSetID;
            Text = "Mull Value";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            if (AO != null && AO.AppIcon != null)
                Icon = AO.AppIcon;
            cboOrientation.Items.AddRange(Enum.GetValues(typeof(MullOrientations)).Cast<object>().ToArray());
            cboType.Items.AddRange(Enum.GetValues(typeof(MullTypes)).Cast<object>().ToArray());
            // Each row is 28 pixels below the last. With nine rows y ends at 10 + 9 × 28 = 262, so
            // the buttons sit at 267 and the client height is 302.
            int y = 10;
            // The check box has an empty label because it carries its own text.
            foreach (var (label, control) in new (string, Control)[] { ("Display Name", txtDisplayName), ("Backend Name", txtBackendName), ("Value", txtValue), ("Order", txtOrder),
                ("Orientation", cboOrientation), ("Type", cboType), ("", chkVisible), ("Help Image", txtHelpImage), ("Help Description", txtHelpDescription) })
            {
                Controls.Add(new Label { Text = label, Left = 10, Top = y + 3, Width = 100 });
                control.SetBounds(110, y, 220, 20);
                Controls.Add(control);
                y += 28;
            }
            butSave.SetBounds(170, y + 5, 75, 23);
            butCancel.SetBounds(255, y + 5, 75, 23);
            butSave.Click += butSave_Click;
            Controls.Add(butSave);
            Controls.Add(butCancel);
            CancelButton = butCancel;
            ClientSize = new System.Drawing.Size(340, y + 40);

            // Defaults for a value not found or not asked for: empty strings, visible, and ID
            // Guid.Empty.
            MullValue = new MullValues { ID = Guid.Empty, Visible = true, DisplayName = "", BackendName = "", HelpImageLocation = "", HelpImageDescription = "" };
            if (MullID != Guid.Empty)
                MullValue = AO.DataAccess.GetMullValues(-1).Find(m => m.ID == MullID) ?? MullValue;
            txtDisplayName.Text = MullValue.DisplayName;
            txtBackendName.Text = MullValue.BackendName;
            // A value with ID Guid.Empty shows blank Value and Order boxes instead of its numeric
            // defaults, so the user must type both.
            txtValue.Text = MullValue.ID == Guid.Empty ? "" : MullValue.MullValue.ToString();
            txtOrder.Text = MullValue.ID == Guid.Empty ? "" : MullValue.MullOrder.ToString();
            // The combo items are the boxed enum values, so setting SelectedItem to the stored
            // value selects the equal entry.
            cboOrientation.SelectedItem = MullValue.MullOrientation;
            cboType.SelectedItem = MullValue.MullType;
            chkVisible.Checked = MullValue.Visible;
            txtHelpImage.Text = MullValue.HelpImageLocation;
            txtHelpDescription.Text = MullValue.HelpImageDescription;
        }

        /// <summary>The value edited here; a new one has its ID once it is saved.</summary>
        public MullValues MullValue { get; private set; }

        private void butSave_Click(object sender, EventArgs e)
        {
            try
            {
                // The editor's field rules, each refusing with its own message.
                Validation.ValidateTxtName(txtDisplayName.Text.Trim());
                // Each validator throws to refuse, so the first failing field stops the rest, and
                // the catch below shows its message.
                Validation.ValidateTxtValue(txtValue.Text);
                Validation.ValidateTxtOrder(txtOrder.Text);
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Text);
                return;
            }
            MullValue.DisplayName = txtDisplayName.Text.Trim();
            MullValue.BackendName = txtBackendName.Text.Trim();
            // Parsing runs only after ValidateTxtValue and ValidateTxtOrder have passed the same
            // untrimmed text.
            MullValue.MullValue = float.Parse(txtValue.Text);
            MullValue.MullOrder = int.Parse(txtOrder.Text);
            MullValue.MullOrientation = (MullOrientations)cboOrientation.SelectedItem;
            MullValue.MullType = (MullTypes)cboType.SelectedItem;
            MullValue.Visible = chkVisible.Checked;
            MullValue.HelpImageLocation = txtHelpImage.Text;
            MullValue.HelpImageDescription = txtHelpDescription.Text;
            m_AO.DataAccess.SaveMullValue(MullValue);
            // OK closes the dialog, and the caller then reads the saved MullValue.
            DialogResult = DialogResult.OK;
        }
    }
}
