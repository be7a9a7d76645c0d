using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Quotation;

namespace WeltaRia.ClientApplication
{
    /// <summary>The main window's quote tabs: a page (master control) for each quote on screen.</summary>
    public class QuoteControl : TabControl
    {
        public Dictionary<Guid, MasterControl> MasterControls { get; } = new Dictionary<Guid, MasterControl>();

        /// <summary>The quote of the selected page; null when none is shown.</summary>
        public clsQuotation CurrentQuote
        {
            get { return SelectedTab is MasterControl ? ((MasterControl)SelectedTab).Quote : null; }
        }

        /// <summary>Brings the quote's page to the front, on the given tab (null keeps its tab).</summary>
        public void DisplayQuote(Guid QuoteID, string Tab)
        {
            MasterControl oMasterControl = MasterControls[QuoteID];
            if (Tab != null)
                oMasterControl.CurrentDisplayedTab = Tab;
            SelectedTab = oMasterControl;
        }

        /// <summary>Adds a page for the quote, opened in the window, and brings it to the front on the given tab.</summary>
        public void AddQuote(clsQuotation Quote, string Tab)
        {
            MasterControl oMasterControl = new MasterControl(Quote);
            MasterControls[Quote.QuotationID] = oMasterControl;
            TabPages.Add(oMasterControl);
            UpdateQuoteTabName(Quote.QuotationID);
            DisplayQuote(Quote.QuotationID, Tab);
        }

        /// <summary>The page shows the quote's project and quote name.</summary>
        public void UpdateQuoteTabName(Guid QuoteID)
        {
            MasterControl oMasterControl = MasterControls[QuoteID];
            oMasterControl.Text = oMasterControl.Quote.ProjectName + " - " + oMasterControl.Quote.QuotationName;
        }
    }

    /// <summary>The page of one quote, its lines listed, and the tab of it on screen.</summary>
    public class MasterControl : TabPage
    {
        public MasterControl(clsQuotation Quote)
        {
            this.Quote = Quote;
            ListView oLines = new ListView { Name = "Lines", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
            oLines.Columns.Add("Line", 60);
            oLines.Columns.Add("Description", 400);
            oLines.Columns.Add("Quantity", 80);
            oLines.Columns.Add("Price", 100);
            foreach (clsLineItemMaster oLIM in Quote.LineItemMasters)
                oLines.Items.Add(new ListViewItem(new[] { oLIM.Number.ToString(), oLIM.Description, oLIM.Quantity.ToString(), oLIM.Price.ToString("N2") }) { Tag = oLIM.LineItemMasterID });
            Controls.Add(oLines);
        }

        public clsQuotation Quote { get; set; }
        public string CurrentDisplayedTab { get; set; }
    }
}
