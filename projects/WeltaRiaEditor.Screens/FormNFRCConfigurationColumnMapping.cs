/*
 * A modal dialog that edits one column-name transformation: the user picks a type from a fixed
 * list, types the before and after text, and the caller reads the result through
 * TransformationData once OK closes the form. The constructor fills the combo box and preloads an
 * existing transformation if one is passed. It then runs the selection handler once so the text
 * boxes and OK match the chosen type, and finally resizes and repositions the controls for the
 * screen DPI. Selection and text changes all pass through EnableDisableOKButton, which keeps OK
 * disabled until a type is chosen and the before text is non-empty.
 */
using System;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class FormNFRCConfigurationColumnMapping : Form
    {
        public FormNFRCConfigurationColumnMapping(System.Drawing.Icon Icon, ColumnNameTransformation ColumnNameTransformation)
        {
            InitializeComponent();

            this.Icon = Icon;
            // Only these six types are offered. A transformation whose Type is not among them
            // leaves no item selected, so the handler call below clears and disables its text.
            ColumnNameTransformationType[] Types = new ColumnNameTransformationType[] {
                ColumnNameTransformationType.Rename,
                ColumnNameTransformationType.StringReplace,
                ColumnNameTransformationType.AddPrefix,
                ColumnNameTransformationType.AddSuffix,
                ColumnNameTransformationType.RemovePrefix,
                ColumnNameTransformationType.RemoveSuffix
            };

            foreach (ColumnNameTransformationType Type in Types)
            {
                cboType.Items.Add(new ColumnNameTransformationEntry(Type));
            }

            // A null argument leaves nothing selected, so both text boxes and OK start disabled.
            if (ColumnNameTransformation != null)
            {
                txtBeforeText.Text = ColumnNameTransformation.BeforeText;
                txtAfterText.Text = ColumnNameTransformation.AfterText;

                // The items are wrapper entries, not the enum values, so the match is made on each
                // entry's Type.
                foreach (ColumnNameTransformationEntry entry in cboType.Items)
                {
                    if (entry.Type == ColumnNameTransformation.Type)
                    {
                        cboType.SelectedItem = entry;
                        break;
                    }
                }
            }

            // Called directly because SelectedIndexChanged never fires when nothing gets selected;
            // without it, the enabled state of the text boxes and OK would stay as the designer
            // left it.
            cboType_SelectedIndexChanged(null, null);

            // Sizes are pixel values at 96 DPI, scaled by the screen DPI. For example, at 144 DPI
            // the width 357 becomes 357 * 144 / 96 = 535.5, which Convert.ToInt32 rounds to 536.
            using (System.Drawing.Graphics g = this.CreateGraphics())
            {
                this.Size = new System.Drawing.Size(Convert.ToInt32((357F * g.DpiY) / 96F), Convert.ToInt32((184F * g.DpiY) / 96F));
                pnlBottom.Height = Convert.ToInt32((30F * g.DpiY) / 96F);

                btnOK.Size = new System.Drawing.Size(Convert.ToInt32((70F * g.DpiX) / 96F), Convert.ToInt32((26F * g.DpiY) / 96F));
                btnCancel.Size = new System.Drawing.Size(Convert.ToInt32((70F * g.DpiX) / 96F), Convert.ToInt32((26F * g.DpiY) / 96F));
                // Cancel sits 15 pixels from the bottom panel's right edge, and OK sits 8 pixels
                // to its left. These gaps are not DPI-scaled, and OK's position depends on
                // Cancel's, so Cancel must be placed first.
                btnCancel.Location = new System.Drawing.Point(pnlBottom.Width - 15 - btnCancel.Width, 0);
                btnOK.Location = new System.Drawing.Point(btnCancel.Location.X - 8 - btnOK.Width, 0);

                lblType.Size = new System.Drawing.Size(Convert.ToInt32((80F * g.DpiX) / 96F), Convert.ToInt32((16F * g.DpiY) / 96F));
                lblBeforeText.Size = new System.Drawing.Size(Convert.ToInt32((80F * g.DpiX) / 96F), Convert.ToInt32((16F * g.DpiY) / 96F));
                lblAfterText.Size = new System.Drawing.Size(Convert.ToInt32((80F * g.DpiX) / 96F), Convert.ToInt32((16F * g.DpiY) / 96F));

                // Rows are stacked below lblType's designer position at a scaled 30-pixel pitch.
                // The inputs placed below take their Y from these labels, so the labels must be
                // positioned first.
                lblBeforeText.Location = new System.Drawing.Point(lblType.Location.X, lblType.Location.Y + Convert.ToInt32((30F * g.DpiY) / 96F));
                lblAfterText.Location = new System.Drawing.Point(lblBeforeText.Location.X, lblBeforeText.Location.Y + Convert.ToInt32((30F * g.DpiY) / 96F));

                cboType.Size = new System.Drawing.Size(Convert.ToInt32((214F * g.DpiX) / 96F), Convert.ToInt32((24F * g.DpiY) / 96F));
                txtBeforeText.Size = new System.Drawing.Size(Convert.ToInt32((214F * g.DpiX) / 96F), Convert.ToInt32((24F * g.DpiY) / 96F));
                txtAfterText.Size = new System.Drawing.Size(Convert.ToInt32((214F * g.DpiX) / 96F), Convert.ToInt32((24F * g.DpiY) / 96F));

                cboType.Location = new System.Drawing.Point(Convert.ToInt32((115F * g.DpiX) / 96F), lblType.Location.Y);
                txtBeforeText.Location = new System.Drawing.Point(Convert.ToInt32((115F * g.DpiX) / 96F), lblBeforeText.Location.Y);
                txtAfterText.Location = new System.Drawing.Point(Convert.ToInt32((115F * g.DpiX) / 96F), lblAfterText.Location.Y);
            }
        }

        /// <summary>
        /// Builds a new object from the current control values on every read. If no item is
        /// selected, the cast yields null and reading Type throws; the OK rule prevents that state
        /// when the dialog closes with OK.
        /// </summary>
        public ColumnNameTransformation TransformationData
        {
            get
            {
                return new ColumnNameTransformation(txtBeforeText.Text, txtAfterText.Text,
                    ((ColumnNameTransformationEntry)cboType.SelectedItem).Type);
            }
        }

        /// <summary>
        /// Lets the combo box show the readable name from ToString while keeping the enum for
        /// matching and for TransformationData.
        /// </summary>
        private class ColumnNameTransformationEntry
        {
            public ColumnNameTransformationType Type;

            public ColumnNameTransformationEntry(ColumnNameTransformationType Type)
            {
                this.Type = Type;
            }

            public override string ToString()
            {
                return ColumnNameTransformation.GetReadableColumnNameTransformationType(Type);
            }
        }

        private void cboType_SelectedIndexChanged(object sender, EventArgs e)
        {
            ColumnNameTransformationEntry Entry = (ColumnNameTransformationEntry)cboType.SelectedItem;
            if (Entry != null)
            {
                // For the last three types the after text is also emptied, so TransformationData
                // returns an empty after text for them.
                switch (Entry.Type)
                {
                    case ColumnNameTransformationType.Rename:
                    case ColumnNameTransformationType.StringReplace:
                    case ColumnNameTransformationType.AddPrefix:
                        txtAfterText.Enabled = true;
                        break;
                    case ColumnNameTransformationType.AddSuffix:
                    case ColumnNameTransformationType.RemovePrefix:
                    case ColumnNameTransformationType.RemoveSuffix:
                        txtAfterText.Text = string.Empty;
                        txtAfterText.Enabled = false;
                        break;
                }
                txtBeforeText.Enabled = true;
            }
            else
            {
                // With no type selected, both texts are emptied, which also keeps OK disabled
                // through the before-text rule.
                txtBeforeText.Text = string.Empty;
                txtBeforeText.Enabled = false;
                txtAfterText.Text = string.Empty;
                txtAfterText.Enabled = false;
            }
            this.EnableDisableOKButton();
        }

        private void txtBeforeText_TextChanged(object sender, EventArgs e)
        {
            EnableDisableOKButton();
        }

        private void txtAfterText_TextChanged(object sender, EventArgs e)
        {
            EnableDisableOKButton();
        }

        /// <summary>
        /// The after text is never checked, so OK can be enabled with an empty after text even for
        /// types that use it.
        /// </summary>
        private void EnableDisableOKButton()
        {
            bool bEnabled = true;
            if ((ColumnNameTransformationEntry)cboType.SelectedItem == null)
            {
                bEnabled = false;
            }
            if (string.IsNullOrEmpty(txtBeforeText.Text))
            {
                bEnabled = false;
            }
            btnOK.Enabled = bEnabled;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
