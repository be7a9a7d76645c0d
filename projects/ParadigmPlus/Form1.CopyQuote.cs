using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BraberenResources;
using WeltaRia.ClientApplication.CustomUI;
using ZALDETIA.ApplicationObject;
using ZALDETIA.HelperClasses;
using ZALDETIA.UpdatePK;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// Form1's members its copy and alternate call (written from their calls): the
    /// lines updated through the configurator, the PK checks, the child quotes and the background
    /// quote header controls.
    /// </summary>
    public partial class Form1
    {
        private ToolBar toolBar1;
        private ToolBarButton toolBarButtonCopyQuote;
        private QuoteHeaderControl m_oQuoteHeaderControl1;
        private QuoteHeaderControl m_oQuoteHeaderControl2;
        private readonly QuoteBusinessLogic m_oQuoteBusinessLogic = new QuoteBusinessLogic();

        /// <summary>The local store's data access.</summary>
        private ZALDETIA.LocalDataAccess.clsDataAccess oDataAccess
        {
            get { return AppObject.LocalDataAccess; }
        }

        /// <summary>The client's contacts: the local store's clients.</summary>
        private ZALDETIA.LocalDataAccess.clsDataAccess ContactsObject
        {
            get { return AppObject.LocalDataAccess; }
        }

        private bool fIsManufacturer
        {
            get { return AppObject.User.Manufacturer; }
        }

        /// <summary>The toolbar's Copy Quote copies the quote on screen.</summary>
        private void InitializeCopyQuote()
        {
            toolBar1 = new ToolBar { Name = "toolBar1", Appearance = ToolBarAppearance.Flat, ShowToolTips = true };
            toolBarButtonCopyQuote = new ToolBarButton { Text = Strings.CopyQuote, Name = "toolBarButtonCopyQuote" };
            toolBar1.Buttons.Add(toolBarButtonCopyQuote);
            toolBar1.ButtonClick += (sender, e) =>
            {
                if (e.Button == toolBarButtonCopyQuote && m_oQuoteControl.CurrentQuote != null)
                    OnCopyQuote(m_oQuoteControl.CurrentQuote.QuotationID);
            };
            Controls.Add(toolBar1);
        }

        /// <summary>
        /// Runs the quote's lines (those listed, null: all) that have a configurator through it
        /// again with the product knowledge installed (ZALDETIA.UpdatePK's update PK); OK when each was updated,
        /// Cancel when one failed (its error shown). The other arguments are not read: nothing in
        /// the code shows what they choose.
        /// </summary>
        private DialogResult PerformUpdateLineItems(clsQuotation quote, bool keepPrices, bool screensRequired, bool keepCustomerPrices,
            bool keepOldDataOnParameterChange, bool pkVersionUpdateRequired, bool keepContConfigs, bool copying, List<Guid> toBeDeletedItems,
            int language, bool updatePKDuringCopy = false, bool isNewReadOnlyQuote = false, int uiLanguage = 0)
        {
            List<Guid> lineIDs = new List<Guid>();
            foreach (clsLineItemMaster line in quote.LineItemMasters)
                if (line.ConfiguratorID != Guid.Empty && (toBeDeletedItems == null || toBeDeletedItems.Contains(line.LineItemMasterID)))
                    lineIDs.Add(line.LineItemMasterID);
            if (lineIDs.Count == 0)
                return DialogResult.OK;
            return UpdatePKStatic.RunUpdatePK(quote, lineIDs, AppObject, m_oProgrammingPoints, keepPrices, keepCustomerPrices, false, false, this)
                ? DialogResult.OK : DialogResult.Cancel;
        }

        /// <summary>
        /// Marks the quote's lines whose PK version (ProductKnowledgeVer, as ZALDETIA.UpdatePK checks it) is not on this machine (MissingPK); the flag
        /// is set when a line's PK version is missing or older than the newest installed of its
        /// configurator. Nothing is downloaded here (the autoloader does that), so the check goes on.
        /// </summary>
        private bool CheckForPKDownloadRequired(clsQuotation quote, bool useSameQuote, ref CurrentQuote currentQuote, ref bool pkVersionUpdateRequired,
            bool validateItems, bool autoload)
        {
            foreach (clsLineItemMaster line in quote.LineItemMasters)
            {
                if (line.ConfiguratorID == Guid.Empty)
                    continue;
                ConfiguratorStruct newest = AppObject.LocalDataAccess.GetNewestVersion(line.ConfiguratorID);
                line.MissingPK = !AppObject.LocalDataAccess.CheckForPKVersion(line.ConfiguratorID, line.ProductKnowledgeVer, false, false, null);
                if (line.MissingPK || newest.PKVersion > line.ProductKnowledgeVer)
                    pkVersionUpdateRequired = true;
            }
            return true;
        }

        /// <summary>Each line's configurator has a PK version on this machine; else the user is told and false.</summary>
        private bool VerifyLatestPKVersion(clsQuotation quote, bool quoteInMemory)
        {
            foreach (clsLineItemMaster line in quote.LineItemMasters)
            {
                if (line.ConfiguratorID != Guid.Empty && AppObject.LocalDataAccess.GetNewestVersion(line.ConfiguratorID) == null)
                {
                    ZALDETIABox.Show(Strings.ThePKOfThisQuoteIsNotOnThisMachine, Strings.Error);
                    return false;
                }
            }
            return true;
        }

        /// <summary>Each dealer vendor's quote of the new quote is a new one: a new ID, no quote number yet, the source's content.</summary>
        private void CopyDealerVendorQuotes(clsQuotation quote, bool forCopy)
        {
            foreach (LineItemMasterDealerVendor vendor in quote.DealerVendors)
            {
                vendor.QuoteID = Guid.NewGuid();
                vendor.QuoteNumber = string.Empty;
            }
        }

        /// <summary>Saves the child quote and records it among the parent's (both saved).</summary>
        private bool SaveChildQuote(clsQuotation parentQuote, clsQuotation childQuote, bool unused)
        {
            return QuoteHelper.SaveChildQuote(parentQuote, childQuote, AppObject, oSQO, m_oProgrammingPoints);
        }

        /// <summary>Saves the quote (a line it no longer holds is deleted, as GarvaFen's save after a line's delete) and sends it to the server (the quote service's upload); false, with the reason shown, when it is refused.</summary>
        private bool SendQuote(clsQuotation quote)
        {
            if (!oSQO.SaveQuote(quote, true, true))
                return false;
            using (WeltaRia.ZALDETIAMessageManager.UploadQuoteThread oUpload = new WeltaRia.ZALDETIAMessageManager.UploadQuoteThread(AppObject, m_oProgrammingPoints))
            {
                if (oUpload.DoProcessQuote(quote.QuotationID, true))
                    return true;
                ZALDETIABox.Show(string.Join(Environment.NewLine, oUpload.ErrorMessages), Strings.Error);
                return false;
            }
        }

        /// <summary>A vendor's system's request is done: the client goes back out of sight in vendor mode.</summary>
        private void HideMe()
        {
            if (AppObject.VendorMode)
                Hide();
        }

        /// <summary>A custom region asks for a copy of a quote (Result: the copy's ID) or for the quote to be sent.</summary>
        private void SubscribeCopyAndSendFromCustomUI(ZALDETIA.CustomUIFramework.ABootstrapper oCustomUI)
        {
            oCustomUI.GlobalEventAggregator.GetEvent<CopyQuoteFromCustomRegionEvent>().Subscribe(OnCopyQuoteFromCustomUI);
            oCustomUI.GlobalEventAggregator.GetEvent<SendQuoteFromCustomRegionEvent>().Subscribe(OnSendQuoteFromCustomUI);
        }
    }
}
