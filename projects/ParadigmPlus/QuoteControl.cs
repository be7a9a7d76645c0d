using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework;
using ZALDETIA.CustomUIFramework.Regions;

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

        /// <summary>Brings the quote's page to the front, on the given tab (null keeps its tab), its lines listed again
        /// (Form1 shows the quote again so after the programming points, a custom region or an alternate changed it).</summary>
        public void DisplayQuote(Guid QuoteID, string Tab)
        {
            MasterControl oMasterControl = MasterControls[QuoteID];
            if (Tab != null)
                oMasterControl.CurrentDisplayedTab = Tab;
            oMasterControl.ShowLines();
            SelectedTab = oMasterControl;
        }

        /// <summary>
        /// Adds a page for the quote, opened in the window, with the customer's custom UI (null for
        /// none), and brings it to the front on the given tab.
        /// </summary>
        public void AddQuote(clsQuotation Quote, clsApplicationObject AppObject, ABootstrapper CustomUI, string Tab)
        {
            MasterControl oMasterControl = new MasterControl(Quote, AppObject, CustomUI);
            MasterControls[Quote.QuotationID] = oMasterControl;
            TabPages.Add(oMasterControl);
            UpdateQuoteTabName(Quote.QuotationID);
            DisplayQuote(Quote.QuotationID, Tab);
        }

        /// <summary>Takes the quote's page out of the tabs.</summary>
        public void RemoveQuote(Guid QuoteID)
        {
            MasterControl oMasterControl = MasterControls[QuoteID];
            MasterControls.Remove(QuoteID);
            TabPages.Remove(oMasterControl);
            oMasterControl.Dispose();
        }

        /// <summary>The page's edits are in its quote already (the lines are not edited on the page).</summary>
        public void AcquireDirtyData(Guid QuoteID)
        {
        }

        /// <summary>Shows the open quote's lines again (after a copy, which may have changed it).</summary>
        public void UpdateControls(Guid QuoteID)
        {
            if (MasterControls.ContainsKey(QuoteID))
                MasterControls[QuoteID].ShowLines();
        }

        /// <summary>The open quote's extra pricing: nothing makes one (AExtraPricing).</summary>
        public WeltaRia.ExtraPricing.AExtraPricing GetExtraPricing(Guid QuoteID)
        {
            return null;
        }

        /// <summary>The work flow queue's view: nothing shows one in the client.</summary>
        public void RefreshWFQ()
        {
        }

        /// <summary>The page shows the quote's project and quote name.</summary>
        public void UpdateQuoteTabName(Guid QuoteID)
        {
            MasterControl oMasterControl = MasterControls[QuoteID];
            oMasterControl.Text = oMasterControl.Quote.ProjectName + " - " + oMasterControl.Quote.QuotationName;
        }
    }

    /// <summary>
    /// The page of one quote, its lines listed, and the tab of it on screen. The customer's custom
    /// UI puts its toolstrip (region MasterControlQuoteToolstrip) above the lines and acts on the
    /// lines selected: the page tells it each selection, and turns it off when none is.
    /// </summary>
    public class MasterControl : TabPage
    {
        private readonly ListView m_oLines = new ListView { Name = "Lines", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false };
        private readonly IRegionWrapper m_oToolstripRegion;

        public MasterControl(clsQuotation Quote, clsApplicationObject AppObject, ABootstrapper CustomUI)
        {
            this.Quote = Quote;
            this.AppObject = AppObject;
            m_oLines.Columns.Add("Line", 60);
            m_oLines.Columns.Add("Description", 400);
            m_oLines.Columns.Add("Quantity", 80);
            m_oLines.Columns.Add("Price", 100);
            ShowLines();
            m_oLines.SelectedIndexChanged += Lines_SelectedIndexChanged;
            Controls.Add(m_oLines);
            if (CustomUI != null)
            {
                CustomToolStripParameters oParameters = new CustomToolStripParameters { AppObject = AppObject };
                m_oToolstripRegion = CustomUI.LoadCustomRegion(this, "MasterControlQuoteToolstrip", oParameters);
                if (oParameters.CustomToolstrip != null)
                {
                    oParameters.CustomToolstrip.Dock = DockStyle.Top;
                    Controls.Add(oParameters.CustomToolstrip);
                    m_oToolstripRegion.RegionEventAggregator.GetEvent<DisableCustomToolstripEvent>().Publish(null);
                }
            }
        }

        public clsQuotation Quote { get; set; }
        public string CurrentDisplayedTab { get; set; }
        public clsApplicationObject AppObject { get; }

        /// <summary>Lists the quote's lines, none selected: the toolstrip is told so (the list's clear raises no selection change under Mono).</summary>
        public void ShowLines()
        {
            m_oLines.Items.Clear();
            foreach (clsLineItemMaster oLIM in Quote.LineItemMasters)
                m_oLines.Items.Add(new ListViewItem(new[] { oLIM.Number.ToString(), oLIM.Description, oLIM.Quantity.ToString(), oLIM.Price.ToString("N2") }) { Tag = oLIM });
            Lines_SelectedIndexChanged(m_oLines, EventArgs.Empty);
        }

        /// <summary>The IDs of the lines selected; null when none is, so that Form1's alternate keeps its dialog's every line ticked.</summary>
        public List<Guid> GetSelectedLIMIDs()
        {
            List<Guid> oIDs = m_oLines.SelectedItems.Cast<ListViewItem>().Select(i => ((clsLineItemMaster)i.Tag).LineItemMasterID).ToList();
            return oIDs.Count == 0 ? null : oIDs;
        }

        private void Lines_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_oToolstripRegion == null)
                return;
            List<clsLineItemMaster> oSelected = m_oLines.SelectedItems.Cast<ListViewItem>().Select(i => (clsLineItemMaster)i.Tag).ToList();
            if (oSelected.Count == 0)
            {
                m_oToolstripRegion.RegionEventAggregator.GetEvent<DisableCustomToolstripEvent>().Publish(null);
                return;
            }
            m_oToolstripRegion.RegionEventAggregator.GetEvent<CustomToolstripEvent>().Publish(new CustomToolstripEventParameters { Quote = Quote, SelectedLIMs = oSelected });
            m_oToolstripRegion.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Publish(
                new UpdateCustomToolstripButtonsEventParameters { Quote = Quote, SelectedLIMs = oSelected, AppObject = AppObject });
        }
    }
}
