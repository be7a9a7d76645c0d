/*
 * Lets the user list, add, edit and delete profile categories and profile series for a brand
 * chosen in a combo box. Each change goes to the database through the shared app object's data
 * access, together with a matching discount-code generate or delete call. The constructor fills
 * the brand combo with a loading flag set, so that selecting the starting brand does not trigger a
 * reload. Initialize then fetches both lists and fills the list boxes from them. A later brand
 * change runs version validation and updates the app object's brand information before reloading.
 * Closing the form puts the app object's brand information back to the brand that was current when
 * the form opened.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using WeltaRiaEditor.Properties;

namespace WeltaRiaEditor
{
    public partial class FormPricingProfileManagement : Form
    {
        #region private variables
        /// <summary>
        /// Shared application object. This form changes its brand information while open and resets
        /// it in FormClosing.
        /// </summary>
        private EditorAppObject m_AO;
        /// <summary>
        /// Brand that was current on the app object at construction, kept so FormClosing can
        /// restore it.
        /// </summary>
        private Brand m_oOriginalSelectedBrand;
        /// <summary>
        /// Brand selected in the combo, or null when nothing is selected. It supplies the brand ID
        /// for discount-code calls (0 when null) and decides whether the two group boxes are
        /// enabled.
        /// </summary>
        private Brand m_oCurrentBrand;
        /// <summary>
        /// Combo index of the last brand that passed version validation or was accepted under a
        /// soft warning. It stays -1 until ProcessBrandSelection first runs, because the
        /// constructor never calls it.
        /// </summary>
        private int m_iPreviousBrand = -1;
        /// <summary>
        /// True only while the constructor fills the combo. Setting SelectedIndex in LoadBrands
        /// raises SelectedIndexChanged, and this flag stops that event from reloading before
        /// Initialize has run.
        /// </summary>
        bool m_bLoading;
        /// <summary>
        /// In-memory lists that back the list boxes. They are replaced by Initialize on every brand
        /// change and are kept in step by the add, edit and delete handlers.
        /// </summary>
        private ProfileCategoryList m_oProfileCategoryList;
        private ProfileSeriesList m_oProfileSeriesList;
        #endregion

        #region Constructors
        /// <summary>
        /// InitializeComponent must run first, because LoadBrands fills controls it creates.
        /// </summary>
        public FormPricingProfileManagement(EditorAppObject appObject)
        {
            InitializeComponent();

            m_AO = appObject;
            m_oOriginalSelectedBrand = m_AO.CurrentBrand;

            m_bLoading = true;
            LoadBrands();
            Initialize();
            m_bLoading = false;
        }

        #endregion

        #region Event handlers
        /// <summary>
        /// Creates an empty category and lets the modal editor fill it. Only on OK is it stored,
        /// given a discount code, added to the list, re-sorted into the list box and selected. Any
        /// other result stores nothing.
        /// </summary>
        private void tsbtnAddProfileCategory_Click(object sender, EventArgs e)
        {
            // A null brand maps to ID 0 for the discount-code call.
            int iBrandID = (m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID);
            ProfileCategory oProfile = new ProfileCategory();

            DialogResult oDR;
            using (FormPricingProfileEditor frm = new FormPricingProfileEditor())
            {
                frm.Icon = this.Icon;
                frm.InitializeProfileCategory(m_oProfileCategoryList, oProfile);
                oDR = frm.ShowDialog(this);
            }
            if (oDR == DialogResult.OK)
            {
                m_AO.DataAccess.AddProfileCategory(oProfile);
                // A new item has no earlier backend name, so an empty original name and no removal
                // are passed.
                m_AO.DataAccess.GenerateDiscountCodeForProfileCategory(m_AO.Config.SyncDiscountsAndChargesDataToERP, oProfile, iBrandID, String.Empty, false);
                m_oProfileCategoryList.Add(oProfile);
                RebindProfileCategories();
                SetCategoryButtonStatus();
                lstProfileCategories.SelectedItem = oProfile;
            }
        }

        private void tsbtnEditProfileCategory_Click(object sender, EventArgs e)
        {
            EditProfileCategory();
        }

        private void lstProfileCategories_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            EditProfileCategory();
        }

        /// <summary>
        /// Shared by the toolbar button and a double-click on the list, and needs a selected item.
        /// The editor changes the selected object in place, so the original names are saved first.
        /// This lets a cancelled link prompt undo the edit and lets the save know the old backend
        /// name.
        /// </summary>
        private void EditProfileCategory()
        {
            if (lstProfileCategories.SelectedIndex < 0)
            {
                MessageBox.Show(this, Strings.YouMustSelectAtLeastOneItem, this.Text, MessageBoxButtons.OK);
                return;
            }
            int iBrandID = (m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID);
            int iIndex = lstProfileCategories.SelectedIndex;
            ProfileCategory oProfile = (ProfileCategory)lstProfileCategories.SelectedItem;
            String strOriginalBackendName = oProfile.BackendName;
            String strOriginalDisplayName = oProfile.DisplayName;

            DialogResult oDR;
            using (FormPricingProfileEditor frm = new FormPricingProfileEditor())
            {
                frm.Icon = this.Icon;
                frm.InitializeProfileCategory(m_oProfileCategoryList, oProfile);
                oDR = frm.ShowDialog(this);
            }
            if (oDR == DialogResult.OK)
            {
                bool bRemove = false;
                // The Remove/Update/Cancel prompt appears only when the backend name changed. A
                // change to the display name alone saves directly with bRemove false.
                if (!strOriginalBackendName.Equals(oProfile.BackendName))
                {
                    string result = ConfirmDeleteOrUpdateLink(Strings.ProfileCategory.ToTitleCase(), Strings.PriceMod);
                    if (result == Strings.Cancel)
                    {
                        // The object is the same instance held by the list and the list box, so
                        // both names must be put back before returning without saving.
                        oProfile.DisplayName = strOriginalDisplayName;
                        oProfile.BackendName = strOriginalBackendName;
                        return;
                    }
                    // Any result other than Cancel or Remove is treated as Update.
                    if (result == Strings.Remove)
                    {
                        // Remove the link.
                        bRemove = true;
                    }
                    else
                    {
                        // Update the link do nothing
                        bRemove = false;
                    }
                }
                // Discount code and save both get the original backend name, so the stored record
                // can be matched under its old name. For example, renaming "A" to "B" and choosing
                // Remove passes "A" with bRemove true.
                m_AO.DataAccess.GenerateDiscountCodeForProfileCategory(m_AO.Config.SyncDiscountsAndChargesDataToERP, oProfile, iBrandID, strOriginalBackendName, bRemove);
                m_AO.DataAccess.SaveProfileCategory(oProfile, strOriginalBackendName, bRemove);
                // The edited object is removed by its current backend name and added again, then
                // RebindProfileCategories re-sorts by display name and refills the list box.
                m_oProfileCategoryList.RemoveByBackendName(oProfile.BackendName);
                m_oProfileCategoryList.Add(oProfile);
                RebindProfileCategories();
                lstProfileCategories.SelectedItem = oProfile;
            }
        }

        /// <summary>
        /// Needs a selection and a Yes to the confirmation. It deletes the category, then its
        /// discount code by backend name for the current brand. It removes the item from the list
        /// and the list box directly, so the sort order is kept. Edit and Delete become disabled
        /// when the last item goes.
        /// </summary>
        private void tsbtnDeleteProfileCategory_Click(object sender, EventArgs e)
        {
            if (lstProfileCategories.SelectedIndex < 0)
            {
                MessageBox.Show(this, Strings.YouMustSelectAtLeastOneItem, this.Text, MessageBoxButtons.OK);
                return;
            }

            if (DialogResult.No == MessageBox.Show(this, Strings.DeleteProfileCategoryConfirm, this.Text, MessageBoxButtons.YesNo))
            {
                return;
            }

            int iBrandID = (m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID);
            ProfileCategory oProfile = (ProfileCategory)lstProfileCategories.SelectedItem;
            m_AO.DataAccess.DeleteProfileCategory(oProfile);
            // remove discount
            m_AO.DataAccess.DeleteDiscountCodeForProfileItem(m_AO.Config.SyncDiscountsAndChargesDataToERP, iBrandID, DiscountCode.AutoGeneratedTypes.ProfileCategory, oProfile.BackendName);
            m_oProfileCategoryList.RemoveByBackendName(oProfile.BackendName);
            lstProfileCategories.Items.Remove(oProfile);
            SetCategoryButtonStatus();
        }

        /// <summary>
        /// Works like the category add: the editor fills a new series, and only OK stores it,
        /// generates its discount code, re-sorts the list and selects the item.
        /// </summary>
        private void tsbtnAddProfileSeries_Click(object sender, EventArgs e)
        {
            int iBrandID = (m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID);
            ProfileSeries oProfile = new ProfileSeries();

            DialogResult oDR;
            using (FormPricingProfileEditor frm = new FormPricingProfileEditor())
            {
                frm.Icon = this.Icon;
                frm.InitializeProfileSeries(m_oProfileSeriesList, oProfile);
                oDR = frm.ShowDialog(this);
            }
            if (oDR == DialogResult.OK)
            {
                m_AO.DataAccess.AddProfileSeries(oProfile);
                m_AO.DataAccess.GenerateDiscountCodeForProfileSeries(m_AO.Config.SyncDiscountsAndChargesDataToERP, oProfile, iBrandID, String.Empty, false);
                m_oProfileSeriesList.Add(oProfile);
                RebindProfileSeries();
                SetSeriesButtonStatus();
                lstProfileSeries.SelectedItem = oProfile;
            }
        }

        private void tsbtnEditProfileSeries_Click(object sender, EventArgs e)
        {
            EditProfileSeries();
        }

        private void lstProfileSeries_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            EditProfileSeries();
        }

        /// <summary>
        /// Works like EditProfileCategory, but the link prompt names Template as the linked item
        /// and the series save and discount-code methods are used.
        /// </summary>
        private void EditProfileSeries()
        {
            if (lstProfileSeries.SelectedIndex < 0)
            {
                MessageBox.Show(this, Strings.YouMustSelectAtLeastOneItem, this.Text, MessageBoxButtons.OK);
                return;
            }
            int iBrandID = (m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID);
            int iIndex = lstProfileSeries.SelectedIndex;
            ProfileSeries oProfile = (ProfileSeries)lstProfileSeries.SelectedItem;
            String strOriginalBackendName = oProfile.BackendName;
            String strOriginalDisplayName = oProfile.DisplayName;

            DialogResult oDR;
            using (FormPricingProfileEditor frm = new FormPricingProfileEditor())
            {
                frm.Icon = this.Icon;
                frm.InitializeProfileSeries(m_oProfileSeriesList, oProfile);
                oDR = frm.ShowDialog(this);
            }
            if (oDR == DialogResult.OK)
            {
                bool bRemove = false;
                // As for categories, only a changed backend name triggers the link prompt. Cancel
                // restores both names on the shared instance.
                if (!strOriginalBackendName.Equals(oProfile.BackendName))
                {
                    string result = ConfirmDeleteOrUpdateLink(Strings.ProfileSeries.ToTitleCase(), Strings.Template);
                    if (result == Strings.Cancel)
                    {
                        oProfile.DisplayName = strOriginalDisplayName;
                        oProfile.BackendName = strOriginalBackendName;
                        return;
                    }
                    if (result == Strings.Remove)
                    {
                        // Remove the link.
                        bRemove = true;
                    }
                    else
                    {
                        // Update the link do nothing
                        bRemove = false;
                    }
                }
                // Discount-code generation and the save both receive the pre-edit backend name and
                // the remove choice.
                m_AO.DataAccess.GenerateDiscountCodeForProfileSeries(m_AO.Config.SyncDiscountsAndChargesDataToERP, oProfile, iBrandID, strOriginalBackendName, bRemove);
                m_AO.DataAccess.SaveProfileSeries(oProfile, strOriginalBackendName, bRemove);
                m_oProfileSeriesList.RemoveByBackendName(oProfile.BackendName);
                m_oProfileSeriesList.Add(oProfile);
                RebindProfileSeries();
                lstProfileSeries.SelectedItem = oProfile;
            }
        }

        /// <summary>
        /// Deletes only on an explicit Yes. It removes the series record, then its discount code,
        /// then the in-memory and list-box entries.
        /// </summary>
        private void tsbtnDeleteProfileSeries_Click(object sender, EventArgs e)
        {
            if (lstProfileSeries.SelectedIndex < 0)
            {
                MessageBox.Show(this, Strings.YouMustSelectAtLeastOneItem, this.Text, MessageBoxButtons.OK);
                return;
            }

            if (MessageBox.Show(this, Strings.DeleteProfileSeriesConfirm, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                int iBrandID = (m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID);
                ProfileSeries oProfile = (ProfileSeries)lstProfileSeries.SelectedItem;
                m_AO.DataAccess.DeleteProfileSeries(oProfile);
                // remove discount
                m_AO.DataAccess.DeleteDiscountCodeForProfileItem(m_AO.Config.SyncDiscountsAndChargesDataToERP, iBrandID, DiscountCode.AutoGeneratedTypes.ProfileSeries, oProfile.BackendName);
                m_oProfileSeriesList.RemoveByBackendName(oProfile.BackendName);
                lstProfileSeries.Items.Remove(oProfile);
                SetSeriesButtonStatus();
            }

        }
        #endregion

        #region UI methods

        /// <summary>
        /// Shows a three-button question box and returns the chosen button's Value. Each Value is
        /// set to the same localized string as its Text, so callers compare the result against
        /// Strings.Cancel and Strings.Remove.
        /// </summary>
        string ConfirmDeleteOrUpdateLink(string caption, string linkedItemName)
         {
             FENMEROMessageBox msg = new FENMEROMessageBox();
             msg.FormIcon = this.Icon;
             msg.Icon = StandardMessageBoxIcons.Question;
             msg.Caption = caption;
             // The first line names the linked item type, formatted into
             // Strings.BackendNameAltered. The second line asks whether to remove the links.
             msg.Text = String.Format(Strings.BackendNameAltered, linkedItemName) + System.Environment.NewLine
                        + Strings.DoYouWantToRemoveLinks;

             FENMEROMessageBoxButton removeButton = new FENMEROMessageBoxButton();
             removeButton.IsCancelButton = false;
             removeButton.Text = Strings.Remove;
             removeButton.Value = Strings.Remove; // we have to do this because the control doesn't handle localization correctly...
             msg.AddButton(removeButton);
             
             FENMEROMessageBoxButton updateButton = new FENMEROMessageBoxButton();
             updateButton.IsCancelButton = false;
             updateButton.Text = Strings.Update;
             updateButton.Value = Strings.Update; // we have to do this because the control doesn't handle localization correctly...
             msg.AddButton(updateButton);

             FENMEROMessageBoxButton cancelButton = new FENMEROMessageBoxButton();
             cancelButton.IsCancelButton = false;
             cancelButton.Text = Strings.Cancel;
             cancelButton.Value = Strings.Cancel; // we have to do this because the control doesn't handle localization correctly...
             msg.AddButton(cancelButton);

             return msg.Show();
         }

        /// <summary>
        /// Closing raises FormClosing, which restores the original brand information.
        /// </summary>
        private void butDone_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Ignored while the constructor is loading. The finally block resets the cursor even if
        /// validation or reloading throws.
        /// </summary>
        private void cboBrandFilter_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_bLoading)
            {
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    ProcessBrandSelection();
                    Initialize();
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Records the selected brand and passes it to the app object, with null standing for no
        /// selection or the main database. When the index differs from the last accepted one, it
        /// validates the connection. A pass records the new index. A failure shows an error, and
        /// then either reverts to the last accepted brand under a hard warning or accepts the new
        /// one.
        /// </summary>
        private void ProcessBrandSelection()
        {
            m_oCurrentBrand = null;
            if (cboBrandFilter.SelectedIndex >= 0)
            {
                m_oCurrentBrand = (Brand)cboBrandFilter.SelectedItem;
            }
            // No selection and the main-database brand both clear the brand information by passing
            // null. Only other brands are passed through.
            m_AO.SetBrandInformation(m_oCurrentBrand == null || m_oCurrentBrand.IsMainDB ? null : m_oCurrentBrand);

            // Skipped when the index equals the last accepted one. This also covers the nested
            // SelectedIndexChanged raised when a hard warning resets the combo, so validation does
            // not run twice.
            if (m_iPreviousBrand != cboBrandFilter.SelectedIndex)
            {
                if (PKToolsVersionValidation.Validate(m_AO.DataAccess.PPConnectionString))
                {
                    m_iPreviousBrand = cboBrandFilter.SelectedIndex;
                }
                else
                {
                    // With no accepted brand yet, the first brand in combo order that passes
                    // validation becomes the fallback.
                    if (m_iPreviousBrand == -1)
                    {
                        // going back, so find a brand that works
                        for (int i = 0; i < cboBrandFilter.Items.Count; i++)
                        {
                            if (PKToolsVersionValidation.Validate((Brand)cboBrandFilter.Items[i]))
                            {
                                m_iPreviousBrand = i;
                                break;
                            }
                        }
                    }
                    if (m_iPreviousBrand > -1)
                    {
                        PKToolsVersionValidation.DisplayBrandErrorMessage(m_oCurrentBrand,
                            Strings.ApplicationName,
                            Strings.VersionMismatchMessageWithBothVersions,
                            Strings.VersionMismatchMessageWithoutCatalogVersion);
                        // Example: the accepted index is 2, the user picks 4 and validation fails.
                        // A hard warning sets the combo back to 2 and reapplies that brand. A soft
                        // warning keeps 4 and records it as accepted.
                        if (m_AO.Config.VersionValidationIsHardWarning)
                        {
                            cboBrandFilter.SelectedIndex = m_iPreviousBrand;
                            m_AO.SetBrandInformation(((Brand)cboBrandFilter.SelectedItem).IsMainDB ? null : (Brand)cboBrandFilter.SelectedItem);
                        }
                        else
                        {
                            m_iPreviousBrand = cboBrandFilter.SelectedIndex;
                        }
                    }
                    else
                    {
                        // No brand passed validation. Under a hard warning the whole application
                        // exits.
                        MessageBox.Show(this, Strings.NoneOfTheBrandVersionsMatchesThePKToolsVersion, Strings.ApplicationName);
                        if (m_AO.Config.VersionValidationIsHardWarning)
                        {
                            Application.Exit();
                        }
                    }
                }
            }
        }

        #endregion

        #region UI initialization method
        /// <summary>
        /// Regular brands are added first and hot-fix brands after them, so combo indexes follow
        /// that order. The event this raises is suppressed by m_bLoading.
        /// </summary>
        private void LoadBrands()
        {
            cboBrandFilter.Items.Clear();

            foreach (Brand oBrand in m_AO.Brands)
            {
                cboBrandFilter.Items.Add(oBrand);
            }

            foreach (Brand oBrand in m_AO.HFBrands)
            {
                cboBrandFilter.Items.Add(oBrand);
            }

            m_oCurrentBrand = m_AO.CurrentBrand;

            if(m_oCurrentBrand != null)
            {
                // If the current brand is not among the items, IndexOf returns -1 and the
                // selection is cleared, leaving m_oCurrentBrand set.
                cboBrandFilter.SelectedIndex = cboBrandFilter.Items.IndexOf(m_oCurrentBrand);
            }
            else
            {
                // Index 0 holds the first regular brand.
                cboBrandFilter.SelectedIndex = 0;
            }

        }

        /// <summary>
        /// Runs at construction and after every processed brand change. It refetches both lists,
        /// refills the list boxes and refreshes the button and group-box states.
        /// </summary>
        private void Initialize()
        {
            m_oProfileCategoryList = m_AO.DataAccess.GetAllProfileCategories();
            m_oProfileSeriesList = m_AO.DataAccess.GetAllProfileSeries();

            InitializeProfileCategories();
            InitializeProfileSeries();

            SetCategoryButtonStatus();
            SetSeriesButtonStatus();
        }

        #region ProfileCategories
        private void InitializeProfileCategories()
        {
            // BeginUpdate and EndUpdate stop the list box from repainting for each added item.
            lstProfileCategories.BeginUpdate();
            lstProfileCategories.Items.Clear();
            // The list box holds the same object references as the list, so casts of SelectedItem
            // return objects shared with the list.
            lstProfileCategories.Items.AddRange(m_oProfileCategoryList.ToArray());
            lstProfileCategories.EndUpdate();
        }

        private void RebindProfileCategories()
        {
            // Sorts by display name with the culture-sensitive String.Compare, where null display
            // names sort first. It then refills the list box from the sorted list.
            this.m_oProfileCategoryList.Sort(delegate(ProfileCategory x, ProfileCategory y) { return String.Compare(x.DisplayName, y.DisplayName); });
            InitializeProfileCategories();
        }

        #endregion
        #region ProfileSeries
        private void InitializeProfileSeries()
        {
            lstProfileSeries.BeginUpdate();
            lstProfileSeries.Items.Clear();
            lstProfileSeries.Items.AddRange(m_oProfileSeriesList.ToArray());
            lstProfileSeries.EndUpdate();
        }

        /// <summary>
        /// Same as RebindProfileCategories for the series list and list box.
        /// </summary>
        private void RebindProfileSeries()
        {
            this.m_oProfileSeriesList.Sort(delegate(ProfileSeries x, ProfileSeries y) { return String.Compare(x.DisplayName, y.DisplayName); });
            InitializeProfileSeries();
        }

        #endregion
        #endregion

        #region Button Status Setter Methods

        /// <summary>
        /// Edit and Delete are enabled only when the list box has items. The whole group box is
        /// disabled when the current brand defines nomenclature; with no brand selected it stays
        /// enabled.
        /// </summary>
        private void SetCategoryButtonStatus()
        {
            if (lstProfileCategories.Items.Count > 0)
            {
                tsbtnEditProfileCategory.Enabled = true;
                tsbtnDeleteProfileCategory.Enabled = true;
            }
            else
            {
                tsbtnEditProfileCategory.Enabled = false;
                tsbtnDeleteProfileCategory.Enabled = false;
            }

            gbxProfileCategories.Enabled = (m_oCurrentBrand == null || !m_oCurrentBrand.DefinesNomenclature);
            
        }

        /// <summary>
        /// Same rules as SetCategoryButtonStatus, applied to the series controls.
        /// </summary>
        private void SetSeriesButtonStatus()
        {
            if (lstProfileSeries.Items.Count > 0)
            {
                tsbtnEditProfileSeries.Enabled = true;
                tsbtnDeleteProfileSeries.Enabled = true;
            }
            else
            {
                tsbtnEditProfileSeries.Enabled = false;
                tsbtnDeleteProfileSeries.Enabled = false;
            }

            gbxProfileSeries.Enabled = (m_oCurrentBrand == null || !m_oCurrentBrand.DefinesNomenclature);

        }

        #endregion

        #region Form closure event handler

        /// <summary>
        /// Uses the same null-for-main-database rule as ProcessBrandSelection, so the app object
        /// ends up as it was before the form opened.
        /// </summary>
        private void FormPricingProfileManagement_FormClosing(object sender, FormClosingEventArgs e)
        {
            m_AO.SetBrandInformation(m_oOriginalSelectedBrand == null || m_oOriginalSelectedBrand.IsMainDB ? null : m_oOriginalSelectedBrand);
        }
        #endregion
    }
}
