using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.ClientApplication.GlobalChanges;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.QuoteManagement;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>
    /// The global change windows of the test harness: a brand of the quote, the answers to change on its lines (question,
    /// new answer; the find and replace window also the answers to find) and whether overridden prices stay.
    /// </summary>
    public abstract class AGlobalChangesForm : Form
    {
        private readonly ComboBox m_oBrand = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        private readonly DataGridView m_oChanges = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = true };
        private readonly CheckBox m_oKeepDealer = new CheckBox { Text = "Keep overridden dealer prices", Dock = DockStyle.Bottom, Checked = true };
        private readonly CheckBox m_oKeepCustomer = new CheckBox { Text = "Keep overridden customer prices", Dock = DockStyle.Bottom, Checked = true };
        private readonly bool m_bFind;

        protected AGlobalChangesForm(string title, clsQuotation quote, bool find)
        {
            m_bFind = find;
            Text = title;
            ClientSize = new Size(520, 360);
            StartPosition = FormStartPosition.CenterParent;
            m_oChanges.Columns.Add("Name", "Question");
            if (find)
                m_oChanges.Columns.Add("Find", "Find answer");
            m_oChanges.Columns.Add("Replacement", "New answer");
            foreach (int brandID in quote.BrandIDs)
                m_oBrand.Items.Add(brandID);
            if (m_oBrand.Items.Count > 0)
                m_oBrand.SelectedIndex = 0;
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.Add(m_oChanges);
            Controls.Add(m_oBrand);
            Controls.Add(m_oKeepDealer);
            Controls.Add(m_oKeepCustomer);
            Controls.Add(buttons);
        }

        /// <summary>Whether the lines' overridden dealer and customer prices stay, as chosen.</summary>
        public KeepOverridePricesQuoteAnswer KeepOverridePricesQuoteAnswer
        {
            get { return new KeepOverridePricesQuoteAnswer { KeepDealerPricing = m_oKeepDealer.Checked, KeepCustomerPricing = m_oKeepCustomer.Checked }; }
        }

        /// <summary>The changes entered for the chosen brand (rows with a question and a new answer), on all its lines.</summary>
        public GlobalChangeOptions GetChosenOptions()
        {
            GlobalChangeOptions options = new GlobalChangeOptions();
            if (m_oBrand.SelectedItem == null)
                return options;
            int brandID = (int)m_oBrand.SelectedItem;
            GlobalChangeList changes = new GlobalChangeList();
            foreach (DataGridViewRow row in m_oChanges.Rows)
            {
                string name = Convert.ToString(row.Cells["Name"].Value);
                string replacement = Convert.ToString(row.Cells["Replacement"].Value);
                if (row.IsNewRow || string.IsNullOrEmpty(name) || string.IsNullOrEmpty(replacement))
                    continue;
                GlobalChange change = new GlobalChange { Name = name, ReplacementValue = replacement, BrandID = brandID };
                if (m_bFind)
                    change.MatchValues = new List<string> { Convert.ToString(row.Cells["Find"].Value) };
                changes.Add(change);
            }
            options.Changes.Add(brandID, changes);
            return options;
        }
    }

    /// <summary>The global changes window: new answers for the questions of a brand's lines.</summary>
    public class GlobalChanges : AGlobalChangesForm
    {
        public GlobalChanges(clsApplicationObject appObject, clsQuotation quote, ConfiguratorStruct configurator, bool fromAlternate, bool productChange, AProgrammingPoints programmingPoints)
            : base("Global Changes", quote, false)
        {
        }
    }

    /// <summary>The find and replace window: an answer to find and the answer that replaces it, for a brand's lines.</summary>
    public class GlobalChangesFindAndReplace : AGlobalChangesForm
    {
        public GlobalChangesFindAndReplace(clsApplicationObject appObject, clsQuotation quote, ConfiguratorStruct configurator, AProgrammingPoints programmingPoints)
            : base("Find and Replace", quote, true)
        {
        }
    }

    /// <summary>
    /// Runs the chosen global changes on the quote when shown (the quote's preferences of each brand, and its lines again
    /// through their configurators, as an alternate's changes run) and closes; Success tells whether every line went through.
    /// </summary>
    public class GlobalChangeStatusWPF : System.Windows.Window
    {
        private readonly GlobalChangeOptions m_oOptions;
        private readonly clsQuotation m_oQuote;
        private readonly clsApplicationObject m_oAppObject;
        private readonly KeepOverridePricesQuoteAnswer m_oKeepPrices;
        private readonly AProgrammingPoints m_oProgrammingPoints;

        public GlobalChangeStatusWPF(GlobalChangeOptions options, clsQuotation quote, clsApplicationObject appObject, bool keepDealerPricing, bool keepCustomerPricing,
            ConfiguratorStruct configurator, CultureInfo culture, GlobalChangesContext context, bool fromAlternate, Icon icon, AProgrammingPoints programmingPoints, bool productChange)
        {
            m_oOptions = options;
            m_oQuote = quote;
            m_oAppObject = appObject;
            m_oKeepPrices = new KeepOverridePricesQuoteAnswer { KeepDealerPricing = keepDealerPricing, KeepCustomerPricing = keepCustomerPricing };
            m_oProgrammingPoints = programmingPoints;
            Title = "Global Changes";
            Width = 360;
            Height = 120;
            Content = new System.Windows.Controls.TextBlock { Text = "Applying global changes...", Margin = new System.Windows.Thickness(12) };
            ContentRendered += (sender, e) =>
            {
                List<Guid> changed = null;
                Success = GlobalChangesStatic.RunGlobalChangesForAlternate(ref changed, m_oProgrammingPoints, m_oQuote, m_oAppObject, null, m_oKeepPrices, m_oOptions);
                Close();
            };
        }

        public bool Success { get; private set; }

        /// <summary>How the test harness makes a configurator for a line; the lines run through UpdatePK, which makes its own.</summary>
        public Func<clsLineItemMaster, bool, WeltaRia.IConfigurator> CreateConfiguratorFromTestHarness { get; set; }
    }

    /// <summary>The series change window: a brand of the quote and the series its lines move to.</summary>
    public class GlobalChangesSeries : Form
    {
        private readonly ComboBox m_oBrand = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        private readonly TextBox m_oSeries = new TextBox { Dock = DockStyle.Top };

        public GlobalChangesSeries(clsQuotation quote, bool fromAlternate, clsApplicationObject appObject, ConfiguratorStruct configurator, GlobalChangesContext context,
            object alternateOptions, Dictionary<int, WeltaRia.IConfigurator> configuratorsByBrand, AProgrammingPoints programmingPoints)
        {
            Text = "Series Change";
            ClientSize = new Size(360, 110);
            StartPosition = FormStartPosition.CenterParent;
            foreach (int brandID in quote.BrandIDs)
                m_oBrand.Items.Add(brandID);
            if (m_oBrand.Items.Count > 0)
                m_oBrand.SelectedIndex = 0;
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.Add(m_oSeries);
            Controls.Add(new Label { Text = "New series", Dock = DockStyle.Top });
            Controls.Add(m_oBrand);
            Controls.Add(buttons);
        }

        /// <summary>The chosen brand's lines (all of them) and the series entered.</summary>
        public GlobalSeriesChangeOptions GetChosenOptions()
        {
            return new GlobalSeriesChangeOptions { BrandID = m_oBrand.SelectedItem == null ? 0 : (int)m_oBrand.SelectedItem, NewSeries = m_oSeries.Text };
        }
    }

    /// <summary>Moves the chosen brand's lines to the new series when shown (a global change of their Series answer) and closes; Success tells whether every line went through.</summary>
    public class GlobalChangesSeriesStatus : Form
    {
        public GlobalChangesSeriesStatus(GlobalSeriesChangeOptions options, clsQuotation quote, clsApplicationObject appObject, bool keepDealerPricing, bool keepCustomerPricing,
            ConfiguratorStruct configurator, CultureInfo culture, GlobalChangesContext context, bool fromAlternate, Icon icon, AProgrammingPoints programmingPoints)
        {
            Icon = icon;
            Text = "Series Change";
            ClientSize = new Size(360, 80);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(new Label { Text = "Changing the series...", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
            Shown += (sender, e) =>
            {
                List<Guid> changed = null;
                Success = SeriesChangesStatic.RunSeriesChangesForAlternate(ref changed, programmingPoints, quote, appObject, this, options);
                Close();
            };
        }

        public bool Success { get; private set; }

        /// <summary>The configurators the harness made for the quote's brands; the lines run through UpdatePK, which makes its own.</summary>
        public Dictionary<int, WeltaRia.IConfigurator> ConfiguratorsByBrand { get; set; }
    }
}
