/*
 * Lists the preferences of a pricing profile in a grid, one row per preference, with the
 * preference object kept in the row's Tag. Initialize fills the grid with the allowed brands'
 * preferences and, if asked, those with brand 0. CellValidating holds brand 0 answers to the
 * percentage bounds from SetGeneralMargins. GetProfilePreferenceGroups writes each edited answer
 * back into the tagged objects and returns them regrouped. ValueChanged fires for user edits only,
 * not while Initialize fills the grid.
 */
namespace ZALDETIA.QuotePreferences
{
    using System;
    using System.Globalization;
    using System.Windows.Forms;
    using TormeVex.Brands;
    using TormeVex.Preferences;
    using TormeVex.Quotation;
    using ZALDETIA.ApplicationObject;
    using ZALDETIA.User;

    /// <summary>
    /// A pricing profile's preferences of the allowed brands (and of no brand), one row each, with
    /// their answers editable unless read-only; the general margins bound the General group's answers.
    /// </summary>
    public class PricingProfileGroupsControl : UserControl
    {
        public event EventHandler ValueChanged;

        private readonly DataGridView grdPreferences = new DataGridView { Name = "grdPreferences", Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false };
        private readonly Label lblMarkupType = new Label { Name = "lblMarkupType", Dock = DockStyle.Top };
        private bool m_bLoading;
        /// <summary>
        /// Unbounded until SetGeneralMargins, so any number is accepted for brand 0 answers.
        /// </summary>
        private float m_fMinPct = float.MinValue, m_fMaxPct = float.MaxValue;

        public PricingProfileGroupsControl()
        {
            grdPreferences.Columns.Add("Group", "Group");
            grdPreferences.Columns.Add("Name", "Preference");
            grdPreferences.Columns.Add("Answer", "Value");
            // Group and name are fixed; only the Answer column, index 2, can be edited, and
            // SetReadOnlyState switches that.
            grdPreferences.Columns[0].ReadOnly = grdPreferences.Columns[1].ReadOnly = true;
            grdPreferences.CellValidating += grdPreferences_CellValidating;
            // Row adds during Initialize are skipped by the m_bLoading guard, and header cells
            // (row -1) are skipped too.
            grdPreferences.CellValueChanged += (s, e) => { if (!m_bLoading && e.RowIndex >= 0 && ValueChanged != null) ValueChanged(this, EventArgs.Empty); };
            Controls.Add(grdPreferences);
            Controls.Add(lblMarkupType);
        }

        public void Initialize(clsApplicationObject AppObject, clsUser User, CPBrandList AllowedBrands, PricingProfilePreferenceGroups Groups, bool IncludeGeneral)
        {
            m_bLoading = true;
            grdPreferences.Rows.Clear();
            // Null groups give an empty grid.
            foreach (clsPreferences oPreference in Groups ?? new PricingProfilePreferenceGroups())
            {
                // Brand 0 rows are shown only when IncludeGeneral is set; branded rows only when
                // their brand is in AllowedBrands. Rows not shown are absent from
                // GetProfilePreferenceGroups' result.
                if (oPreference.BrandID == 0 ? IncludeGeneral : AllowedBrands.Exists(b => b.BrandID == oPreference.BrandID))
                {
                    int row = grdPreferences.Rows.Add(oPreference.GroupName, oPreference.Name, oPreference.AnswerValue);
                    // The tag holds the caller's own preference object, which
                    // GetProfilePreferenceGroups later changes in place.
                    grdPreferences.Rows[row].Tag = oPreference;
                }
            }
            m_bLoading = false;
        }

        public void SetMarkupType(MarkupTypes MarkupType)
        {
            lblMarkupType.Text = MarkupType.ToString();
        }

        public void SetReadOnlyState(bool ReadOnly)
        {
            grdPreferences.Columns[2].ReadOnly = ReadOnly;
        }

        /// <summary>The bounds of the General group's percentages (the amounts are not edited here).</summary>
        public void SetGeneralMargins(float MinAmt, float MaxAmt, float MinPct, float MaxPct)
        {
            // The amounts are ignored; only the percentages bound the brand 0 answers.
            m_fMinPct = MinPct;
            m_fMaxPct = MaxPct;
        }

        private void grdPreferences_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            clsPreferences oPreference = grdPreferences.Rows[e.RowIndex].Tag as clsPreferences;
            float value;
            // Only answers of brand 0 rows are checked; branded answers accept any text. Empty
            // text fails the parse, so a brand 0 answer can't be cleared. With bounds 5 to 40,
            // "45" is rejected and "20" accepted.
            if (e.ColumnIndex == 2 && oPreference != null && oPreference.BrandID == 0
                && (!float.TryParse(Convert.ToString(e.FormattedValue), NumberStyles.Float, CultureInfo.CurrentCulture, out value) || value < m_fMinPct || value > m_fMaxPct))
            {
                // Cancelling keeps the user in the cell until the value is valid.
                e.Cancel = true;
            }
        }

        /// <summary>The preferences with the answers as edited; the general preferences are those of no brand.</summary>
        public PricingProfilePreferenceGroups GetProfilePreferenceGroups()
        {
            // Commits the cell being edited so its typed value is read below.
            grdPreferences.EndEdit();
            PricingProfilePreferenceGroups oGroups = new PricingProfilePreferenceGroups();
            foreach (DataGridViewRow oRow in grdPreferences.Rows)
            {
                clsPreferences oPreference = (clsPreferences)oRow.Tag;
                // An empty cell becomes "" rather than null.
                oPreference.AnswerValue = Convert.ToString(oRow.Cells[2].Value);
                oGroups.Add(oPreference);
                if (oPreference.BrandID == 0)
                    oGroups.GeneralPreferences.Add(oPreference);
            }
            return oGroups;
        }
    }
}
