using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Brands;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// Written from its callers: the brands a client may quote, checked in the list of all brands (the administrative UI's client
    /// form), and whether brands added later are given to it.
    /// </summary>
    public class BrandAssociations : UserControl
    {
        private readonly CheckedListBox clbBrands = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
        private readonly CheckBox chkAutoAddNewBrands = new CheckBox { Dock = DockStyle.Bottom, Text = "Automatically add new brands" };

        public BrandAssociations()
        {
            Controls.Add(clbBrands);
            Controls.Add(chkAutoAddNewBrands);
        }

        /// <summary>Lists the brands, the associated ones checked (none given: all of them, as for a new client).</summary>
        public void Initialize(clsApplicationObject AppObject, List<int> BrandIDs, CPBrandList Brands, bool AutoAddNewBrands, bool ShowAutoAddNewBrands)
        {
            clbBrands.Items.Clear();
            if (Brands != null)
            {
                foreach (CPBrand brand in Brands)
                {
                    clbBrands.Items.Add(brand, BrandIDs == null || BrandIDs.Contains(brand.BrandID));
                }
            }
            chkAutoAddNewBrands.Checked = AutoAddNewBrands;
            chkAutoAddNewBrands.Visible = ShowAutoAddNewBrands;
        }

        public List<int> AssociatedBrands
        {
            get
            {
                List<int> ids = new List<int>();
                foreach (CPBrand brand in clbBrands.CheckedItems)
                {
                    ids.Add(brand.BrandID);
                }
                return ids;
            }
        }

        public bool AutoAddNewBrands
        {
            get { return chkAutoAddNewBrands.Checked; }
        }

        public void SetBrandChecklistToReadOnly()
        {
            clbBrands.Enabled = false;
        }
    }
}
