/*
 * Lets a user pick a pricing profile for a contact from a bound combo box, shows that profile's
 * preference groups in an embedded groups control, and returns the chosen or edited profile for
 * saving. Initialize must run first: it stores the application object, filters brands, binds the
 * list and applies security, with m_bLoading set so handlers ignore the events that setup raises.
 * Choosing a list entry loads the full profile and refreshes the groups control, while editing
 * values there marks the profile overridden and clears the selection. Both paths raise
 * PricingPreferenceChanged.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Preferences;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using ZALDETIA.IDataAccess;
using TormeVex.Brands;
using ZALDETIA.QuotePreferences;

namespace ZALDETIA.Contacts
{
    public partial class ContactPricingProfileControl : UserControl
    {
        /// <summary>
        /// Null means no profile is selected. Its Overridden flag decides whether GetPricingProfile
        /// returns the edited groups or the list profile's identity.
        /// </summary>
        private PricingProfile m_oCurrentPricingProfile = null; //selected higher pricing preferences/pricing profile to be overridden
        private PricingProfiles m_oPricingProfiles = null;
        private clsUser m_oUser = null;
        private IDataAccess.IDataAccess m_oDataAccess = null;
        private bool m_bCanOverridePricingProfileValues = false;
        private bool m_bCanAssignPricingProfiles = false;
        /// <summary>
        /// True while code changes controls itself, so the combo and checkbox handlers skip the
        /// events those changes raise.
        /// </summary>
        private bool m_bLoading = false;
        private CPBrandList m_lsAllowedBrands = null;
        private clsApplicationObject m_oAppObj = null;
        public event EventHandler PricingPreferenceChanged;

        public ContactPricingProfileControl()
        {
            this.InitializeComponent();
        }

        public void Initialize(clsApplicationObject appObj, PricingProfiles profiles, List<int> allowedBrands, PricingProfile profile)
        {
            m_bLoading = true;

            m_oAppObj = appObj;
            m_oUser = appObj.User;
            m_oDataAccess = m_oAppObj.DataAccess;
            m_oCurrentPricingProfile = profile;
            this.m_oPricingProfiles = profiles;

            //get brands
            if (allowedBrands == null)
            {
                m_lsAllowedBrands = m_oAppObj.DataAccess.GetAllBrands(true);
            }
            else
            {
                // A non-null list keeps only brands whose BrandID it contains: with allowedBrands
                // {2, 5} and brands 1 to 5, only 2 and 5 remain; an empty list keeps none.
                m_lsAllowedBrands = new CPBrandList();
                foreach (CPBrand brand in m_oAppObj.DataAccess.GetAllBrands(true))
                {
                    if (allowedBrands.Contains(brand.BrandID) == true)
                    {
                        m_lsAllowedBrands.Add(brand);
                    }
                }
            }

            //bind pricing profile combobox
            cmbPricingProfile.DataSource = this.m_oPricingProfiles;
            cmbPricingProfile.DisplayMember = "Name";
            cmbPricingProfile.ValueMember = "ProfileID";
            // A profile with ID 0 or absent from the list leaves the combo with no selection,
            // though m_oCurrentPricingProfile is still kept.
            if (m_oCurrentPricingProfile != null && m_oCurrentPricingProfile.ProfileID != 0 && this.m_oPricingProfiles.Exists(x => x.ProfileID == m_oCurrentPricingProfile.ProfileID))
            {
                cmbPricingProfile.SelectedValue = m_oCurrentPricingProfile.ProfileID;
            }
            else
            {
                cmbPricingProfile.SelectedIndex = -1;
            }

            //set security
            //if we are a manufacturer, we can't ASSIGN basically, but we can view it.
            m_bCanAssignPricingProfiles = m_oUser.ValidateSecurity("CanAssignPricingProfiles") && !m_oUser.Manufacturer;
            m_bCanOverridePricingProfileValues = m_oUser.ValidateSecurity("CanOverridePricingProfileValues");
            // Manufacturers fail the assign check, but the combo still enables for them if they
            // may override values; with no profiles it stays disabled.
            cmbPricingProfile.Enabled = this.m_oPricingProfiles.Count > 0 && (m_bCanAssignPricingProfiles || m_bCanOverridePricingProfileValues);
            ckbOverriddenPricingProfile.Visible = m_bCanOverridePricingProfileValues;
            ckbOverriddenPricingProfile.Enabled = m_bCanOverridePricingProfileValues;

            // The panel shows when there is a list to choose from, or when an existing profile can
            // be overridden even with an empty list.
            pnlProfileSelection.Visible = this.m_oPricingProfiles.Count > 0 || (this.m_oCurrentPricingProfile != null && m_bCanOverridePricingProfileValues);

            ctlPricingProfileGroup.ValueChanged += ctlPricingProfileGroup_ValueChanged;

            // The groups control is filled, and the checkbox set from the profile, only when the
            // profile is active today; otherwise both keep their prior state.
            if (m_oCurrentPricingProfile != null && m_oCurrentPricingProfile.IsActiveToday())
            {
                ctlPricingProfileGroup.Initialize(m_oAppObj, m_oUser, m_lsAllowedBrands, m_oCurrentPricingProfile.ProfilePreferenceGroups, true);
                ctlPricingProfileGroup.SetMarkupType(m_oCurrentPricingProfile.MarkupType);
                ckbOverriddenPricingProfile.Checked = m_oCurrentPricingProfile.Overridden;
            }

            // Values are editable only when the user may override and the override box is checked.
            ctlPricingProfileGroup.SetReadOnlyState(!m_bCanOverridePricingProfileValues || !ckbOverriddenPricingProfile.Checked);
            
            m_bLoading = false;
        }

        public void SetMargins(float MinAmt,float MaxAmt,float MinPct,float MaxPct)
        {
            ctlPricingProfileGroup.SetGeneralMargins(MinAmt, MaxAmt, MinPct, MaxPct);
        }

        private void cmbPricingProfile_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index -1 comes from clearing the selection, including the reset after a declined
            // prompt below, so it is ignored.
            if (this.m_bLoading == false && this.cmbPricingProfile.SelectedIndex > -1)
            {
                //check if we are overriding the pricing profile
                if (m_oCurrentPricingProfile != null && (m_oCurrentPricingProfile.Overridden == true || !this.m_oPricingProfiles.Exists(x => x.ProfileID == m_oCurrentPricingProfile.ProfileID)))
                {
                    //changing to another profile in the list will cause any changes in the ui to be gone (before we are done with the save)
                    //so prompt the user just in case they (or we accidentally) change it to something that reverts ALL the prefs.
                    if (MessageBox.Show(this, ContactsResources.Strings.SelectingNewPricingProfileWillOverrideCurrentPricingPreferenceValues, this.ParentForm.Text, MessageBoxButtons.YesNo) == DialogResult.No)
                    {
                        // Declining clears the selection but leaves m_oCurrentPricingProfile and
                        // its edited values as they were.
                        this.cmbPricingProfile.SelectedIndex = -1;
                        return;
                    }
                }

                // Unchecking runs the checkbox handler, which makes the groups control read-only
                // again for the newly loaded list profile.
                ckbOverriddenPricingProfile.Checked = false;
                var profile = this.cmbPricingProfile.SelectedItem as PricingProfile;

                if (profile != null && profile.ProfileID != 0)
                {
                    // The combo item supplies only the ID; the full profile with its preference
                    // groups comes from data access.
                    m_oCurrentPricingProfile = m_oAppObj.DataAccess.GetPricingProfile(profile.ProfileID);
                    this.ctlPricingProfileGroup.Show();
                    ctlPricingProfileGroup.Initialize(m_oAppObj, m_oUser, m_lsAllowedBrands, m_oCurrentPricingProfile.ProfilePreferenceGroups, true);
                    ctlPricingProfileGroup.SetMarkupType(m_oCurrentPricingProfile.MarkupType);
                    OnPricingPreferenceChanged();
                }
                else
                {
                    // An item with ID 0 counts as no profile, so the groups control is hidden.
                    m_oCurrentPricingProfile = null;
                    this.ctlPricingProfileGroup.Hide();
                }
            }
        }

        private void ckbOverriddenPricingProfile_CheckedChanged(object sender, EventArgs e)
        {
            if (m_bLoading)
            {
                return;
            }

            if (ckbOverriddenPricingProfile.Checked == true)
            {
                ctlPricingProfileGroup.SetReadOnlyState(false);
            }
            else
            {
                ctlPricingProfileGroup.SetReadOnlyState(true);
            }
        }

        /// <summary>
        /// Any edit in the groups control turns the current selection into a custom override.
        /// </summary>
        void ctlPricingProfileGroup_ValueChanged(object sender, EventArgs e)
        {
            this.ClearPricingProfile();
        }

        private void ClearPricingProfile()
        {
            // m_bLoading stops the selection reset below from re-entering
            // cmbPricingProfile_SelectedIndexChanged and its prompt.
            this.m_bLoading = true;
            // Overridden makes GetPricingProfile return all edited groups and makes a later combo
            // selection ask for confirmation.
            this.m_oCurrentPricingProfile.Overridden = true;
            this.cmbPricingProfile.SelectedIndex = -1;
            this.cmbPricingProfile.SelectedItem = null;
            this.OnPricingPreferenceChanged();
            this.m_bLoading = false;
        }

        /// <summary>
        /// Builds a new profile for saving rather than returning the stored one, and returns null
        /// when nothing is selected.
        /// </summary>
        public PricingProfile GetPricingProfile()
        {
            if (this.m_oCurrentPricingProfile != null)
            {
                PricingProfile p = new PricingProfile();
                PricingProfilePreferenceGroups groups = ctlPricingProfileGroup.GetProfilePreferenceGroups();

                // An override carries every edited group but no ID or name; a list profile carries
                // its ID, name and only the general preferences read from the UI.
                if (m_oCurrentPricingProfile.Overridden)
                {
                    p.ProfilePreferenceGroups = groups;
                }
                else
                {
                    p.ProfileID = m_oCurrentPricingProfile.ProfileID;
                    p.Name = m_oCurrentPricingProfile.Name;
                    p.ProfilePreferenceGroups.GeneralPreferences = groups.GeneralPreferences;
                }

                p.MarkupType = m_oCurrentPricingProfile.MarkupType;
                p.StartDate = m_oCurrentPricingProfile.StartDate;
                p.EndDate = m_oCurrentPricingProfile.EndDate;
                p.Overridden = m_oCurrentPricingProfile.Overridden;

                return p;
            }

            return null;
        }

        /// <summary>
        /// A missing profile is reported by a message box and, when errorList is given, as an Other
        /// error; any selected or overridden profile passes.
        /// </summary>
        public bool ValidateSave(QuoteHeaderErrorList errorList)
        {
            var isValid = true;
            var profile = this.GetPricingProfile();

            if (profile == null)
            {
                isValid = false;
                var msg = ContactsResources.Strings.YouDidNotSelectAnyPricingProfile;
                MessageBox.Show(msg, this.ParentForm.Text, MessageBoxButtons.OK);
                
                if (errorList != null)
                {
                    errorList.Add(QuoteHeaderError.CreateQuoteHeaderError(msg, ErrorTypes.Other));
                }
            }

            return isValid;
        }
       
        private void OnPricingPreferenceChanged()
        {
            if (this.PricingPreferenceChanged != null)
            {
                // Event args are passed as null, so subscribers must not read them.
                this.PricingPreferenceChanged(this, null);
            }
        }
    }
}
