using System.Windows.Forms;
using TormeVex.Brands;
using WeltaRia.Data;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The preference screen's group name dialog (the editor's frmPreferences, adding or renaming a tab): the
    /// group's name and, where the editor uses brands, the brand its questions load for (none, 0, or one
    /// of the app object's brands). OK writes both into the group it was handed, which PrefGroup returns.
    /// </summary>
    public class frmPrefNameChange : Form
    {
        private readonly TextBox txtName = new TextBox();
        private readonly ComboBox cboBrand = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Button butOK = new Button { Text = "OK" };
        private readonly Button butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        public PreferenceGroup PrefGroup { get; }

        public frmPrefNameChange(PreferenceGroup group, EditorAppObject AO)
        {
            PrefGroup = group;
            Text = "Group Name";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            Controls.Add(new Label { Text = "Name", Left = 10, Top = 13, Width = 60 });
            txtName.SetBounds(70, 10, 200, 20);
            txtName.Text = group.GroupName;
            Controls.Add(txtName);
            Controls.Add(new Label { Text = "Brand", Left = 10, Top = 41, Width = 60 });
            cboBrand.SetBounds(70, 38, 200, 20);
            cboBrand.Items.Add("(none)");
            cboBrand.SelectedIndex = 0;
            if (AO != null && AO.Config.EnableBrands)
            {
                foreach (Brand brand in AO.Brands)
                {
                    cboBrand.Items.Add(new ComboBoxItem(brand.DisplayName, brand.BrandID.ToString()));
                    if (brand.BrandID == group.BrandID)
                        cboBrand.SelectedIndex = cboBrand.Items.Count - 1;
                }
            }
            else
            {
                cboBrand.Enabled = false;
            }
            Controls.Add(cboBrand);
            butOK.SetBounds(110, 70, 75, 23);
            butCancel.SetBounds(195, 70, 75, 23);
            butOK.Click += (s, e) =>
            {
                PrefGroup.GroupName = txtName.Text.Trim();
                ComboBoxItem item = cboBrand.SelectedItem as ComboBoxItem;
                PrefGroup.BrandID = item == null ? 0 : int.Parse(item.Value);
                DialogResult = DialogResult.OK;
            };
            Controls.Add(butOK);
            Controls.Add(butCancel);
            AcceptButton = butOK;
            CancelButton = butCancel;
            ClientSize = new System.Drawing.Size(280, 103);
        }
    }
}
