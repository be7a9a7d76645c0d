/*
 * Shows eight of a quote's pricing preferences as rows of a two-column grid and writes them back
 * when the window closes with OK. The constructor reads each preference into a row through Add, in
 * a fixed order, and Save reads them back by row index through Value, so the two lists must stay
 * in the same order. Values are shown and parsed in the current culture, so a value that is not
 * edited goes back unchanged.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace ZALDETIA.QuotePreferences
{
    /// <summary>
    /// The quote's pricing preferences (margin, taxes, freight and labor), edited in place: OK writes the values entered
    /// back to the quote (the harness's preferences button).
    /// </summary>
    public class QuotePrefs : Form
    {
        private readonly clsQuotation m_oQuote;
        /// <summary>
        /// AllowUserToAddRows off keeps the grid at exactly the eight rows the constructor adds,
        /// which Save's row indexes 0 to 7 rely on.
        /// </summary>
        private readonly DataGridView m_oValues = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, RowHeadersVisible = false };

        public QuotePrefs(clsDataAccess dataAccess, ConfiguratorStruct configurator, PreferenceTypes type, clsQuotation quote, clsUser user, bool discountCodesVisible,
            bool useCustomerListPriceCodes, bool enableGCCustomerTaxes, bool useProductGroupDates, bool showPricingTab, clsApplicationConfiguration appConfig,
            clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            m_oQuote = quote;
            Text = "Quote Preferences";
            ClientSize = new Size(360, 280);
            StartPosition = FormStartPosition.CenterParent;
            m_oValues.Columns.Add("Name", "Preference");
            m_oValues.Columns.Add("Value", "Value");
            m_oValues.Columns[0].ReadOnly = true;
            Add("Margin %", quote.MarginPctPreference);
            Add("Margin amount", quote.MarginAmtPreference);
            Add("Tax 1", quote.Tax1Preference);
            Add("Tax 2", quote.Tax2Preference);
            Add("Freight %", quote.FreightPctPreference);
            Add("Freight amount", quote.FreightAmtPreference);
            Add("Labor %", quote.LaborPctPreference);
            Add("Labor amount", quote.LaborAmtPreference);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.Add(m_oValues);
            Controls.Add(buttons);
            // Runs on every close attempt; Cancel, Escape or closing the window leave DialogResult
            // other than OK, so the quote keeps its values.
            FormClosing += (sender, e) =>
            {
                if (DialogResult == DialogResult.OK)
                    Save();
            };
        }

        /// <summary>
        /// Stores the value as text formatted in the current culture, so each cell starts as a
        /// string that Value parses back with the same culture.
        /// </summary>
        private void Add(string name, double value)
        {
            m_oValues.Rows.Add(name, value.ToString(CultureInfo.CurrentCulture));
        }

        /// <summary>
        /// Parses the row's Value cell in the current culture: with a comma decimal separator,
        /// "12,5" reads as 12.5.
        /// </summary>
        private float Value(int row)
        {
            return Convert.ToSingle(m_oValues.Rows[row].Cells[1].Value, CultureInfo.CurrentCulture);
        }

        /// <summary>The values entered become the quote's preferences (a value that is not a number throws, as the text boxes of a form would not take it).</summary>
        private void Save()
        {
            m_oQuote.MarginPctPreference = Value(0);
            m_oQuote.MarginAmtPreference = Value(1);
            m_oQuote.Tax1Preference = Value(2);
            m_oQuote.Tax2Preference = Value(3);
            m_oQuote.FreightPctPreference = Value(4);
            m_oQuote.FreightAmtPreference = Value(5);
            m_oQuote.LaborPctPreference = Value(6);
            m_oQuote.LaborAmtPreference = Value(7);
        }
    }
}
