using System;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationPrefs;

namespace ZALDETIA.QuoteManagement
{
    /// <summary>Asks whether a line's overridden prices stay when it is edited or copied.</summary>
    public static class FormPriceOverRide
    {
        public static DialogResult DetermineIfKeepOverridePricesLine(clsLineItemMaster line, ApplicationPrefs.ApplicationPrefs preferences, clsApplicationConfiguration appConfig,
            bool canModifyPricing, IWin32Window owner, bool allowCancel, out bool keepPrices, out bool keepCustomerPrices)
        {
            return Ask(line.HasOverRiddenPrice(false), canModifyPricing, owner, allowCancel, out keepPrices, out keepCustomerPrices);
        }

        public static DialogResult DetermineIfKeepOverridePricesLine(clsLineItem line, ApplicationPrefs.ApplicationPrefs preferences, clsApplicationConfiguration appConfig,
            bool canModifyPricing, IWin32Window owner, bool allowCancel, out bool keepPrices, out bool keepCustomerPrices)
        {
            return Ask(line.OverrideDealerPrice || line.OverrideCustomerPrice, canModifyPricing, owner, allowCancel, out keepPrices, out keepCustomerPrices);
        }

        /// <summary>For a quote's copy or alternate: whether its lines' overridden dealer and customer prices stay (Cancel ends it).</summary>
        public static DialogResult DetermineIfKeepOverridePricesQuote(clsQuotation quote, ApplicationPrefs.ApplicationPrefs preferences, clsApplicationConfiguration appConfig,
            bool canModifyPricing, IWin32Window owner, bool upgrade, bool unused, out bool keepPrices, out bool keepCustomerPrices)
        {
            return Ask(quote.LineItemMasters.Exists(line => line.HasOverRiddenPrice(false)), canModifyPricing, owner, true, out keepPrices, out keepCustomerPrices);
        }

        // Prices nobody overrode, or that the user may not change, stay; otherwise the user chooses (Cancel ends the edit when allowed).
        private static DialogResult Ask(bool overridden, bool canModifyPricing, IWin32Window owner, bool allowCancel, out bool keepPrices, out bool keepCustomerPrices)
        {
            keepPrices = true;
            keepCustomerPrices = true;
            if (!overridden || !canModifyPricing)
                return DialogResult.OK;
            DialogResult answer = MessageBox.Show(owner, "This line has overridden prices. Keep them?", "Price Override",
                allowCancel ? MessageBoxButtons.YesNoCancel : MessageBoxButtons.YesNo);
            if (answer == DialogResult.Cancel)
                return DialogResult.Cancel;
            keepPrices = keepCustomerPrices = answer == DialogResult.Yes;
            return DialogResult.OK;
        }
    }

    /// <summary>Edits a service or install line: its description, quantity and customer price.</summary>
    public class EditServiceLine : Form
    {
        private readonly TextBox m_oDescription = new TextBox { Dock = DockStyle.Top };
        private readonly NumericUpDown m_oQuantity = new NumericUpDown { Dock = DockStyle.Top, Maximum = 100000, DecimalPlaces = 2 };
        private readonly NumericUpDown m_oPrice = new NumericUpDown { Dock = DockStyle.Top, Maximum = 10000000, DecimalPlaces = 2 };
        private readonly clsLineItem m_oLine;
        private readonly clsLineItemMaster m_oLineItemMaster;
        private readonly bool m_bKeepCustomerPrices;

        public EditServiceLine(clsLineItem line, clsLineItemMaster lineItemMaster, clsApplicationObject appObject, bool keepPrices, bool keepCustomerPrices, bool readOnly, int licenseID, clsQuotation quote, bool applyTouchTimePrefs)
        {
            m_oLine = line;
            m_oLineItemMaster = lineItemMaster;
            m_bKeepCustomerPrices = keepCustomerPrices;
            Text = "Service Line";
            m_oDescription.Text = line.Description;
            m_oQuantity.Minimum = -100000;
            m_oQuantity.Value = (decimal)line.Quantity;
            m_oPrice.Value = (decimal)Math.Max(0, line.CustomerPrice);
            m_oPrice.Enabled = !keepCustomerPrices || !line.OverrideCustomerPrice;
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, Enabled = !readOnly };
            ok.Click += (sender, e) => { Apply(); DialogResult = DialogResult.OK; };
            Controls.Add(m_oPrice);
            Controls.Add(m_oQuantity);
            Controls.Add(m_oDescription);
            Controls.Add(ok);
            Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom });
        }

        private void Apply()
        {
            m_oLine.Description = m_oDescription.Text;
            m_oLine.Quantity = (float)m_oQuantity.Value;
            m_oLine.CustomerPrice = (double)m_oPrice.Value;
            m_oLine.CustomerExtendedPrice = m_oLine.CustomerPrice * m_oLine.Quantity;
            if (m_oLineItemMaster.LineItems.Count == 1)
                m_oLineItemMaster.Quantity = m_oLine.Quantity;
        }
    }

    /// <summary>The cancellation fee for a line reduced after its last revision date; the suggested amount may be changed.</summary>
    public class CancelFee : Form
    {
        /// <summary>Whether cancelling a line asks for a fee.</summary>
        public static bool ShowCancelFee { get; set; } = true;

        private readonly NumericUpDown m_oAmount = new NumericUpDown { Dock = DockStyle.Top, Maximum = decimal.MaxValue, DecimalPlaces = 2 };

        public double Amount { get { return (double)m_oAmount.Value; } }

        public CancelFee(System.Drawing.Icon icon, double suggestedAmount)
        {
            Text = "Cancellation Fee";
            if (icon != null)
                Icon = icon;
            m_oAmount.Value = (decimal)Math.Max(0, suggestedAmount);
            Controls.Add(m_oAmount);
            Controls.Add(new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom });
            Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom });
        }
    }

    /// <summary>Shows an error's text.</summary>
    public class FormViewError : Form
    {
        public FormViewError(string message)
        {
            Text = "Error";
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, Text = message, ScrollBars = ScrollBars.Vertical });
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }

    /// <summary>Shows the configurator session's performance data.</summary>
    public class PerformanceListViewer : Form
    {
        public PerformanceListViewer(string performanceData)
        {
            Text = "Performance";
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, Text = performanceData, ScrollBars = ScrollBars.Both });
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }
}
