/*
 * Shows a client's margin percentage and amount, and the tax rates of its tax code, for editing.
 * Initialize takes the caller's preferences object, and SetMarkupType, SetTaxes and
 * GetUpdatedPreferences then write into that same object. Call Initialize first, or their changes
 * go to a default object that Initialize replaces. GetUpdatedPreferences parses both margins and
 * checks them against the limits from SetMargins. Only if both pass are they stored and the
 * preferences handed back.
 */
namespace ZALDETIA.QuotePreferences
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Globalization;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Preferences;
    using TormeVex.Quotation;
    using WeltaRia.ProgrammingPoints;
    using ZALDETIA.ApplicationObject;

    /// <summary>
    /// Written from its callers: a client's quoting preferences on ZALDETIA.AdministrativeUI's client form: the margin (percent and
    /// amount) its quotes start with, bounded by the client's markup limits, its markup type and its tax code's rates.
    /// </summary>
    public class PreferencesDisplay : UserControl
    {
        private readonly TextBox txtMarginPct = new TextBox { Location = new Point(140, 8), Width = 80 };
        private readonly TextBox txtMarginAmt = new TextBox { Location = new Point(140, 36), Width = 80 };
        private readonly Label lblTaxes = new Label { Location = new Point(8, 66), AutoSize = true };
        private QuotingPreferences m_oPreferences = new QuotingPreferences();
        /// <summary>
        /// Every limit starts at the no-limit value, so before SetMargins any number passes.
        /// </summary>
        private float m_fMinAmt = float.MinValue, m_fMaxAmt = float.MinValue, m_fMinPct = float.MinValue, m_fMaxPct = float.MinValue;

        public PreferencesDisplay()
        {
            Controls.Add(new Label { Text = "Margin (%):", Location = new Point(8, 11), AutoSize = true });
            Controls.Add(new Label { Text = "Margin amount:", Location = new Point(8, 39), AutoSize = true });
            Controls.AddRange(new Control[] { txtMarginPct, txtMarginAmt, lblTaxes });
        }

        public void Initialize(clsApplicationObject AppObject, ConfiguratorStruct Configurator, PreferenceTypes Type, clsQuotation Quote,
            bool UseCustomerListPriceCodes, QuotingPreferences Preferences, DiscountCodeList AllDiscounts, Guid ClientID,
            List<int> BrandsAllowed, AProgrammingPoints ProgrammingPoints)
        {
            // Keeps a reference to the caller's object rather than a copy, so later changes show
            // up in it.
            m_oPreferences = Preferences ?? new QuotingPreferences();
            txtMarginPct.Text = m_oPreferences.MarginPct.ToString(CultureInfo.CurrentCulture);
            txtMarginAmt.Text = m_oPreferences.MarginAmt.ToString(CultureInfo.CurrentCulture);
        }

        /// <summary>The client's markup limits; float.MinValue is no limit.</summary>
        public void SetMargins(float MinAmt, float MaxAmt, float MinPct, float MaxPct)
        {
            m_fMinAmt = MinAmt;
            m_fMaxAmt = MaxAmt;
            m_fMinPct = MinPct;
            m_fMaxPct = MaxPct;
        }

        public void SetMarkupType(MarkupTypes MarkupType)
        {
            m_oPreferences.MarkupType = MarkupType;
        }

        /// <summary>The tax code's rates become the preferences' taxes (none: no tax).</summary>
        public void SetTaxes(ClientTaxCode TaxCode)
        {
            // Tax 1 sums the three local rates: state 4, county 1 and city 0.5 give 5.5; another
            // rate of 2 becomes Tax 2, and the label reads "Tax 1: 5.5  Tax 2: 2".
            m_oPreferences.Tax1 = TaxCode == null ? 0 : TaxCode.StateRate + TaxCode.CountyRate + TaxCode.CityRate;
            m_oPreferences.Tax2 = TaxCode == null ? 0 : TaxCode.OtherRate;
            lblTaxes.Text = string.Format(CultureInfo.CurrentCulture, "Tax 1: {0}  Tax 2: {1}", m_oPreferences.Tax1, m_oPreferences.Tax2);
        }

        public void MakeReadOnly()
        {
            txtMarginPct.ReadOnly = true;
            txtMarginAmt.ReadOnly = true;
        }

        /// <summary>The preferences as edited; false with the reason when a margin is not a number or is outside the client's limits.</summary>
        public bool GetUpdatedPreferences(ref QuotingPreferences Preferences, ref string InvalidMessage)
        {
            float fPct, fAmt;
            if (!float.TryParse(txtMarginPct.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out fPct)
                || !float.TryParse(txtMarginAmt.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out fAmt))
            {
                InvalidMessage = "The margin must be a number.";
                return false;
            }
            // Both parses succeeded by now. A limit failure leaves the stored margins and the
            // caller's Preferences unchanged.
            if (OutOfBounds(fPct, m_fMinPct, m_fMaxPct) || OutOfBounds(fAmt, m_fMinAmt, m_fMaxAmt))
            {
                InvalidMessage = "The margin is outside the client's markup limits.";
                return false;
            }
            m_oPreferences.MarginPct = fPct;
            m_oPreferences.MarginAmt = fAmt;
            // Preferences only receives the object on success, and it is the same object given to
            // Initialize.
            Preferences = m_oPreferences;
            return true;
        }

        private static bool OutOfBounds(float value, float min, float max)
        {
            // Each side is checked separately: with min 10 and max float.MinValue, 5 is out of
            // bounds and 500 is within.
            return (min != float.MinValue && value < min) || (max != float.MinValue && value > max);
        }
    }
}
