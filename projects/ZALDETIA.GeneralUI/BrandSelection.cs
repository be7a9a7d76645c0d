using System.Windows.Forms;
using TormeVex.Brands;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// Lets the user pick one brand of the list it is handed (the BOM Generator's start and the
    /// PK testing brand selection). OK with a brand chosen sets SelectedBrand.
    /// </summary>
    public class BrandSelection : Form
    {
        private readonly ListBox lstBrands;

        public BrandSelection(BrandList brands)
        {
            this.lstBrands = new ListBox();
            this.lstBrands.Name = "lstBrands";
            this.lstBrands.Dock = DockStyle.Fill;
            foreach (Brand brand in brands)
            {
                this.lstBrands.Items.Add(brand);
            }
            if (this.lstBrands.Items.Count > 0)
            {
                this.lstBrands.SelectedIndex = 0;
            }
            this.lstBrands.DoubleClick += (sender, e) => { if (this.lstBrands.SelectedItem != null) this.DialogResult = DialogResult.OK; };

            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            this.Controls.Add(this.lstBrands);
            this.Controls.Add(btnOK);
            this.Controls.Add(btnCancel);
            this.AcceptButton = btnOK;
            this.CancelButton = btnCancel;
            this.Text = "Select Brand";
            this.StartPosition = FormStartPosition.CenterParent;
        }

        /// <summary>The brand chosen, or null when none is.</summary>
        public Brand SelectedBrand
        {
            get { return this.lstBrands.SelectedItem as Brand; }
        }
    }
}
