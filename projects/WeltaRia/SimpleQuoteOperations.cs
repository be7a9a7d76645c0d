using ZALDETIA.ApplicationObject;
using ZALDETIA.ZALDETIAManager;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.LocalDataAccess;
using WeltaRia.DaltaRix;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using QuoteHashCodeTypeVersion = WeltaRia.WebCommon.QuoteHashCodeTypeVersion;

namespace WeltaRia
{
    /// <summary>
    /// A class for working with quotes.
    /// </summary>
    public partial class SimpleQuoteOperations
    {
        /// <summary>
        /// Line item master saves and deletes on the remote path go through this manager, which
        /// shares the application's data access with the quote manager.
        /// </summary>
        private LineItemMasterManager cLIMM;
        private QuoteManager cQM;
        private bool m_bDisablePopUps;
        private string m_sLastErrorMessage;
        private clsApplicationObject m_oAppObject;

        /// <summary>
        /// In case of a locking failure, provides additional detail why the quote could not be loaded.
        /// </summary>
        public QuoteManager.LoadQuoteStatus LoadQuoteStatus { get; private set; }

        /// <summary>
        /// Tells the quote save routine whether or not to skip updating the quote prices before saving.
        /// </summary>
        public bool SkipLineItemBasedCalculationsOnSave { get; set; }

        /// <summary>
        /// The constructor.
        /// </summary>
        public SimpleQuoteOperations(clsApplicationObject appObject)
        {
            // Both managers are built over the same data access object, so whether the quote
            // manager runs locally also decides which line save path the line manager takes.
            cLIMM = new LineItemMasterManager(appObject.DataAccess);
            cQM = new QuoteManager(appObject.DataAccess);
            m_bDisablePopUps = false;
            m_sLastErrorMessage = "";
            m_oAppObject = appObject;
            SkipLineItemBasedCalculationsOnSave = false;
        }

        /// <summary>
        /// Enable/disable modal message boxes that typically pop up in case of message errors.
        /// </summary>
        public bool DisablePopUps
        {
            get { return m_bDisablePopUps; }
            set { m_bDisablePopUps = value; }
        }

        /// <summary>
        /// The LastErrorMessage property is populated when an error occurs. The contents of the property are related to the
        /// error (such as a lock failure).
        /// </summary>
        public string LastErrorMessage
        {
            get { return m_sLastErrorMessage; }
        }

        ///<inheritdoc cref="LoadQuote(Guid, ref clsQuotation, LineLoadingOptions)" />
        public bool LoadQuote(Guid gQuoteID, ref clsQuotation oQuote, bool CheckLocking, bool UseThread, string AppName, bool LoadUnitConfigurationsForAllLines)
        {
            // Quotes load without lines only for non-manufacturer users working remotely outside
            // the configuration service context; in that context unit drawings are skipped
            // instead.
            var loadingOptions = new LineLoadingOptions()
            {
                CheckLocking = CheckLocking,
                LoadUnitConfigurations = LoadUnitConfigurationsForAllLines,
                LoadQuoteWithoutLines = !m_oAppObject.User.Manufacturer && !cQM.IsRunningLocally && m_oAppObject.RemoteDataAccessSQL != null
                    && m_oAppObject.RemoteDataAccessSQL.Context != RemoteDataAccessSQLContext.ConfigWcf,
                SkipLoadingUnitDrawings = m_oAppObject.RemoteDataAccessSQL != null && m_oAppObject.RemoteDataAccessSQL.Context == RemoteDataAccessSQLContext.ConfigWcf
            };

            // The second false marks a first attempt, which leaves the re-download from the server
            // available if the local file is missing.
            return LoadQuoteP(gQuoteID, ref oQuote, loadingOptions, UseThread, false);
        }

        /// <summary>
        /// Load a quote from the database and store it in the provided quote object.
        /// </summary>
        /// <param name="quoteID">The key for the quote to load.</param>
        /// <param name="quote">The quote object to load the quote into.</param>
        /// <param name="loadingOptions">A set of options that limit or modify how the quote is loaded from the database.</param>
        /// <returns>A value indicating whether or not the quote was successfully loaded.</returns>
        public bool LoadQuote(Guid quoteID, ref clsQuotation quote, LineLoadingOptions loadingOptions)
        {
            return LoadQuoteP(quoteID, ref quote, loadingOptions, false, false);
        }

        /// <summary>
        /// Load a quote from the database and store it in the provided quote object.
        /// This will load the full quote object and lines on a thread, so it can be safely used in Winform applications.
        /// </summary>
        /// <param name="quoteID">The key for the quote to load.</param>
        /// <param name="quote">The quote object to load the quote into.</param>
        /// <param name="loadingOptions">A set of options that limit or modify how the quote is loaded from the database.</param>
        /// <returns>A value indicating whether or not the quote was successfully loaded.</returns>
        public bool LoadQuoteThreaded(Guid quoteID, ref clsQuotation quote, LineLoadingOptions loadingOptions)
        {
            return LoadQuoteP(quoteID, ref quote, loadingOptions, true, false);
        }

        /// <summary>
        /// Load a quote from the database and store it in the provided quote object.
        /// </summary>
        /// <param name="quoteID">The key for the quote to load.</param>
        /// <param name="quote">The quote object to load the quote into.</param>
        /// <param name="loadingOptions">A set of options that limit or modify how the quote is loaded from the database.</param>
        private bool LoadQuoteP(Guid quoteID, ref clsQuotation quote, LineLoadingOptions loadingOptions, bool thread, bool isSecondAttempt)
        {
            // The not-found flag separates a missing local file, which may be re-downloaded, from
            // any other load error.
            bool fileNotFound = false;
            QuoteManager.LoadQuoteStatus stat;
            bool rc = false;
            // The ID is set before loading because the load and the later lock lookups read it
            // from the quote object.
            quote.QuotationID = quoteID;
            // A null options argument is treated as default options, so callers can pass null.
            loadingOptions = loadingOptions ?? new LineLoadingOptions();
            // Pending line deletions from any earlier use of this quote object are dropped so they
            // are not replayed on the next save.
            quote.LineItemMasterListToDelete.Clear();
            var appName = m_oAppObject.AppConfig.ApplicationName;
            // The threaded path passes its inputs and outputs through instance fields because the
            // worker method takes no arguments. Using one instance for two threaded loads at the
            // same time would let them overwrite each other's state.
            if (thread)
            {
                m_oBackgroundException = null;
                gcFileNotFound = false;
                gcoQuote = quote;
                gcoLoadingOptions = loadingOptions;
                // The worker thread runs under this box; the results below are read only after it
                // returns.
                TormeVex.ASITBox.Show(
                    new Thread(LoadQuoteThread) { Name = "LoadQuoteThread" },
                    string.Format(ApplicationObjectResources.Strings.LoadingQuote, m_oAppObject.AppConfig.SystemNameRetailQuoteSingularCaps), appName);
                stat = gclq;
                // The field reference is cleared so the instance does not keep the quote alive
                // after the load.
                gcoQuote = null;
                fileNotFound = gcFileNotFound;
                // An exception caught on the worker is rethrown here as the inner exception, so
                // the caller sees the failure instead of only an Error status.
                if (m_oBackgroundException != null)
                    throw new ApplicationException(ApplicationObjectResources.Strings.ErrorLoadingQuote, m_oBackgroundException);
            }
            else
            {
                stat = cQM.Load(ref quote, loadingOptions, out fileNotFound);
            }

            // The status is published before the switch so callers can inspect lock conflicts even
            // when the method returns false.
            LoadQuoteStatus = stat;

            switch (stat)
            {
                case QuoteManager.LoadQuoteStatus.Error:

                    bool downloadSucceeded = false;
                    // A re-download is tried only once, only when the local file is missing, and
                    // only with a server connection. Otherwise the generic load error is reported.
                    if (!isSecondAttempt && fileNotFound && m_oAppObject.RemoteDataAccess.HaveServerConnection(m_oAppObject.AppConfig.SecureService))
                    {
                        // A processing lock is held for the length of the download and is always
                        // released in the finally block, even if the download or reload throws.
                        var downloadLockID = clsDataAccess.ObtainProcessingLockID(m_oAppObject.LocalDataAccess);
                        try
                        {
                            // The local lock taken by the failed load is released first, so the
                            // retried load does not see its own lock.
                            if (loadingOptions.CheckLocking)
                            {
                                m_oAppObject.LocalDataAccess.UnlockQuote(quoteID, m_oAppObject.LocalDataAccess.UserID);
                            }
                            if (new QuoteDownloadBusinessLogic(m_oAppObject.AppConfig, m_oAppObject.User, m_oAppObject.LocalDataAccess,
                                    downloadLockID).DownloadQuote(quoteID, out bool downloadAsTwoStep, true, false, false, false, true, false))
                            {
                                // The reload passes true as the second-attempt flag, so a second
                                // failure cannot start another download.
                                rc = LoadQuoteP(quoteID, ref quote, loadingOptions, thread, true);
                            }
                            else
                            {
                                if (m_bDisablePopUps)
                                    m_sLastErrorMessage = ApplicationObjectResources.Strings.ErrorLoadingQuoteFromServer;
                                else
                                    TormeVex.ZALDETIABox.Show(ApplicationObjectResources.Strings.ErrorLoadingQuoteFromServer,
                                        ApplicationObjectResources.Strings.ERROR);
                            }
                        }
                        finally
                        {
                            clsDataAccess.RemoveProcessingLockID(downloadLockID, m_oAppObject.LocalDataAccess);
                        }
                    }
                    else
                    {
                        if (m_bDisablePopUps)
                            m_sLastErrorMessage = ApplicationObjectResources.Strings.ErrorLoadingQuote;
                        else
                            TormeVex.ZALDETIABox.Show(ApplicationObjectResources.Strings.ErrorLoadingQuote, ApplicationObjectResources.Strings.ERROR);
                    }
                    
                    break;

                // With pop-ups disabled, every failure branch records a message in
                // LastErrorMessage instead of showing a dialog.
                case QuoteManager.LoadQuoteStatus.LockedForProcessing:
                    if (!m_bDisablePopUps)
                        TormeVex.ZALDETIABox.Show(ApplicationObjectResources.Strings.TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments,
                        ApplicationObjectResources.Strings.Locked, MessageBoxButtons.OK, SystemIcons.Exclamation);
                    else
                        m_sLastErrorMessage = ApplicationObjectResources.Strings.TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments;
                    break;

                case QuoteManager.LoadQuoteStatus.LockedByThisUser:
                    if (!m_bDisablePopUps)
                        TormeVex.ZALDETIABox.Show(string.Format(ApplicationObjectResources.Strings.ThisQuoteIsBeingEditedByCurrentUser,
                            m_oAppObject.AppConfig.SystemNameRetailQuoteSingular), ApplicationObjectResources.Strings.Locked);
                    else
                        m_sLastErrorMessage = string.Format(ApplicationObjectResources.Strings.ThisQuoteIsBeingEditedByCurrentUser, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                    break;

                case QuoteManager.LoadQuoteStatus.LockedByAnotherUser:

                    // The lock owner's name and lock time are looked up by ID to build a more
                    // specific message. An empty name falls back to a generic message remotely, or
                    // to a background-process message locally.
                    string sUserName = cQM.GetLockedUserName(quote.QuotationID);

                    DateTime dtLockTime = cQM.GetLockedTime(quote.QuotationID);
                    string sMessage;
                    if (!string.IsNullOrEmpty(sUserName))
                        sMessage = string.Format(ApplicationObjectResources.Strings.ThisQuoteIsBeingEditedBy, this.m_oAppObject.AppConfig.SystemNameRetailQuoteSingular, sUserName);
                    else if (!cQM.IsRunningLocally)
                        sMessage = string.Format(ApplicationObjectResources.Strings.ThisQuoteIsBeingEdited, this.m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                    else
                        sMessage = string.Format(ApplicationObjectResources.Strings.ThisQuoteIsBeingEditedByABackgroundProcess, this.m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);

                    // A default lock time means no time is known, so the "locked at" line is left
                    // out.
                    if (dtLockTime != default(DateTime))
                        sMessage += Environment.NewLine + string.Format(ApplicationObjectResources.Strings.ItWasLockedAt, dtLockTime.ToString());

                    if (m_bDisablePopUps)
                    {
                        m_sLastErrorMessage = sMessage;
                    }
                    else
                    {
                        // Only manufacturer users without the CannotUnlockQuotes restriction are
                        // offered a forced unlock; everyone else only sees the message.
                        if (this.m_oAppObject.User.Manufacturer && !this.m_oAppObject.User.ValidateSecurity("CannotUnlockQuotes"))
                        {
                            sMessage = sMessage + Environment.NewLine + string.Format(ApplicationObjectResources.Strings.IfYouUnlockAQuoteThatIsBeingEditedChangesCouldBeLost,
                                m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                            sMessage = sMessage + Environment.NewLine + string.Format(ApplicationObjectResources.Strings.DoYouWantToUnlockThisQuote, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);

                            if (TormeVex.ZALDETIABox.Show(sMessage, ApplicationObjectResources.Strings.Locked, MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                            {
                                // After a forced unlock the load is retried as a first attempt. If
                                // the lock reappears, the user is asked again.
                                m_oAppObject.RemoteDataAccessSQL.ForceUnlockQuote(quote.QuotationID, false);
                                rc = LoadQuoteP(quoteID, ref quote, loadingOptions, thread, false);
                            }
                        }
                        else
                        {
							if (!cQM.IsRunningLocally)
                            {
								sMessage = sMessage + Environment.NewLine + ApplicationObjectResources.Strings.IfThisMessagePersistsTryExitingAndReopeningTheApplication;
                            }
                            TormeVex.ZALDETIABox.Show(sMessage, ApplicationObjectResources.Strings.Locked);
                        }
                    }

                    break;

                case QuoteManager.LoadQuoteStatus.Success:

                    // The quote header and lines load separately only when running remotely and
                    // lines were requested; running locally, the first load is relied on for the
                    // lines.
                    if (!loadingOptions.LoadQuoteWithoutLines && !cQM.IsRunningLocally)
                    {
                        if (thread)
                        {
                            m_oBackgroundException = null;
                            gcoQuote = quote;
                            gcoLoadingOptions = loadingOptions;
                            TormeVex.ASITBox.Show(
                                new Thread(LoadQuoteLinesThread) { Name = "LoadQuoteLinesThread" },
                                ApplicationObjectResources.Strings.LoadingLines, appName);
                            gcoQuote = null;
                            if (m_oBackgroundException != null)
                                throw new ApplicationException(ApplicationObjectResources.Strings.ErrorLoadingQuote, m_oBackgroundException);
                        }
                        else
                        {
                            cQM.LoadAllLineItemMasters(ref quote, loadingOptions);
                        }
                    }

                    // Special orders whose process is complete are marked as approval-saved, two
                    // levels deep, both after loading and before saving.
                    foreach (clsLineItemMaster oLIM in quote.LineItemMasters)
                    {
                        foreach (clsLineItem oLJ in oLIM.LineItems)
                        {
                            if (oLJ.SpecialOrderProcessComplete)
                                oLJ.SpecialOrderApprovalSaved = true;

                            foreach (clsLineItem oLi in oLJ.LineItems)
                            {
                                if (oLi.SpecialOrderProcessComplete)
                                {
                                    oLi.SpecialOrderApprovalSaved = true;
                                }
                            }
                        }
                    }

                    rc = true;
                    break;

                default:
                    break;
            }

            if (rc)
            {
                // Client data is synced only after a successful load, only for users with
                // UseClientSearchForExternalUsers, and only when local data access exists.
                if (m_oAppObject != null && m_oAppObject.User.ValidateSecurity("UseClientSearchForExternalUsers"))
                {
                    if (m_oAppObject.LocalDataAccess != null)
                    {
                        m_oAppObject.SyncClientData(quote.ClientID, thread);
                    }
                }
            }

            return rc;
        }

        /// <summary>
        /// These fields hand data between LoadQuoteP and its worker threads; they are valid only
        /// while a threaded load is running.
        /// </summary>
        private QuoteManager.LoadQuoteStatus gclq;
        private clsQuotation gcoQuote;
        private LineLoadingOptions gcoLoadingOptions;
        private bool gcFileNotFound;
        private Exception m_oBackgroundException;

        private void LoadQuoteThread()
        {
            try
            {
                gclq = cQM.Load(ref gcoQuote, gcoLoadingOptions, out gcFileNotFound);
            }
            catch (System.Exception E)
            {
                m_oBackgroundException = E;
                // A thrown load is recorded as Error as well as captured, so the status is never
                // left stale.
                gclq = QuoteManager.LoadQuoteStatus.Error;
            }
        }

        /// <summary>
        /// This worker sets no status; a failure is detected only through the captured exception.
        /// </summary>
        private void LoadQuoteLinesThread()
        {
            try
            {
                cQM.LoadAllLineItemMasters(ref gcoQuote, gcoLoadingOptions);
            }
            catch (System.Exception E)
            {
                m_oBackgroundException = E;
            }

        }

        ///<inheritdoc cref="SaveQuote(clsQuotation, bool, bool, bool, bool, bool, bool, out DateTime)"/>
        public bool SaveQuote(clsQuotation quote, bool dirty, bool deleteMissingLines)
        { 
            return SaveQuote(quote, dirty, deleteMissingLines, false);
        }

        public bool SaveQuote(clsQuotation quote, bool dirty, bool deleteMissingLines, bool suppressUI)
        {
            return SaveQuote(quote, dirty, deleteMissingLines, suppressUI, false);
        }

        public bool SaveQuote(clsQuotation quote, bool dirty, bool deleteMissingLines, bool suppressUI, bool temporarySave)
        {
            return SaveQuote(quote, dirty, deleteMissingLines, suppressUI, temporarySave, true);
        }

        public bool SaveQuote(clsQuotation quote, bool dirty, bool deleteMissingLines, bool suppressUI, bool temporarySave, bool saveLineItems)
        {
            return SaveQuote(quote, dirty, deleteMissingLines, suppressUI, temporarySave, saveLineItems, false, out DateTime unusedQuoteLastModifed);
        }

        /// <summary>
        /// Saves the specified quote.
        /// </summary>
        /// <param name="quote">The quote to save.</param>
        /// <param name="dirty">Whether or not the quote is considered to be &ldquo;dirty&rdquo; i.e., if the quote needs to be included in synchronization processes.
        /// This is used by the local quote save and is ignored in SQL-based quote saves.</param>
        /// <param name="deleteMissingLines">Whether or not to perform deletes on lines that are not present in the quote for local saves (ignored for remote).</param>
        /// <param name="suppressUI">Whether or not to suppress UI messages specifically.</param>
        /// <param name="temporarySave">Whether or not the save is a &ldquo;temporary save&rdquo; (only used with local quote saves).</param>
        /// <param name="saveLineItems">Whether or not to save line items.</param>
        /// <param name="saveLineItemsInParallel">Whether the line items are saved in parallel.</param>
        /// <param name="quoteLastModified">Returns the quote last modified.</param>
        public bool SaveQuote(clsQuotation quote, bool dirty, bool deleteMissingLines, bool suppressUI, bool temporarySave, bool saveLineItems, bool saveLineItemsInParallel, out DateTime quoteLastModified)
        {
            // On the remote path rc becomes true once the header is saved and is then set to false
            // by any failed line master save.
            bool rc = false;
            Guid gQuoteHistoryID;
            // Totals are recalculated before saving unless the caller opted out, so the saved
            // header totals match the lines.
            if (!SkipLineItemBasedCalculationsOnSave)
            {
                UpdatePricesBeforeSave(quote, m_oAppObject);
            }

            quoteLastModified = DateTime.MinValue;
            DateTime qlmVer = DateTime.MinValue;
            DateTime? qlm = null;
            if (!cQM.IsRunningLocally)
            {
                bool firstSave;
                // The header is saved first, because its history ID and last-modified time are
                // passed to every line master save below.
                m_oAppObject.RemoteDataAccessSQL.AddSmartQuote(quote, out gQuoteHistoryID, out firstSave, out quoteLastModified, out qlmVer);
                if (quoteLastModified != DateTime.MinValue)
                    qlm = quoteLastModified;
                rc = true;
                QuoteManager.HandleOutputErrorsAfterSave(quote, m_oAppObject.RemoteDataAccessSQL, suppressUI);

                if (quote.LineItemMasterToDeleteCount() > 0)
                {
                    foreach (clsLineItemMaster oLIM in quote.LineItemMasterListToDelete)
                    {
                        // With DisplayCopyLinesCheckBox on, deleted masters are saved with a
                        // deleted flag and the pending list is cleared once all succeed. Otherwise they are deleted
                        // outright and the list is kept.
                        if (m_oAppObject.AppConfig.DisplayCopyLinesCheckBox)
                        {
                            oLIM.Deleted = true;
                            rc = cLIMM.AddSmart(quote.QuotationID, oLIM, gQuoteHistoryID, qlm, quote.HashCodeTypeVersion);
                            if (!rc)
                                break;
                        }
                        else
                        {
                            cLIMM.Delete(oLIM.LineItemMasterID, quote.QuotationID);
                        }
                    }

                    if (m_oAppObject.AppConfig.DisplayCopyLinesCheckBox && rc)
                    {
                        quote.LineItemMasterListToDelete.Clear();
                    }
                }

                if (saveLineItems)
                {
                    foreach (clsLineItemMaster oLIM in quote.LineItemMasters)
                    {
                        foreach (clsLineItem oLJ in oLIM.LineItems)
                        {
                            if (oLJ.SpecialOrderProcessComplete)
                                oLJ.SpecialOrderApprovalSaved = true;

                            foreach (clsLineItem oLi in oLJ.LineItems)
                            {
                                if (oLi.SpecialOrderProcessComplete)
                                {
                                    oLi.SpecialOrderApprovalSaved = true;
                                }
                            }
                        }
                    }

                    if (quote.LineItemMasterCount() > 0)
                    {
                        if (saveLineItemsInParallel)
                        {
                            var list = new List<clsLineItemMaster>();
                            foreach (var oLIM in quote)
                            {
                                list.Add((clsLineItemMaster)oLIM);
                            }
                            // Parallel saves can only set rc to false, so a successful save by
                            // another iteration cannot hide a failure. Break only stops iterations
                            // that have not started yet.
                            System.Threading.Tasks.Parallel.ForEach(list, (oLIM, oState) =>
                            {
                                if (!cLIMM.AddSmart(quote.QuotationID, oLIM, gQuoteHistoryID, qlm, quote.HashCodeTypeVersion))
                                {
                                    rc = false;
                                    oState.Break();
                                }
                            });
                        }
                        else
                        {
                            // Sequential saves stop at the first failed line master and leave rc
                            // false.
                            foreach (clsLineItemMaster oLIM in quote)
                            {
                                if (!cLIMM.AddSmart(quote.QuotationID, oLIM, gQuoteHistoryID, qlm, quote.HashCodeTypeVersion))
                                {
                                    rc = false;
                                    break;
                                }
                            }
                        }
                    }
                }

                if (m_oAppObject.AppConfig.ShowContractAndPendingProjectTreeFolders)
                {
                    cQM.QuoteHasNoManufacturerLines(quote.QuotationID);
                }

                cQM.SetQuoteChangedFlag(quote.QuotationID, true);

                // The last-modified time is written again only when a save other than the first
                // returns a date that differs from the version date.
                if (qlmVer.Date != quoteLastModified.Date && !firstSave)
                {
                    m_oAppObject.RemoteDataAccessSQL.UpdateQuoteLastModified(quote.QuotationID, quoteLastModified);
                }

                // Attachment dirty bits are cleared only when every save succeeded, so attachments
                // are retried after a failure.
                if (rc)
                {
                    // in remote saves, on an immediate save, the attachments are saved as part of the quote; we just need to clear the dirty bits
                    quote.QuoteAttachments.ClearDirtyBits();
                }
            }
            else
            {
                LocalQuoteDirtyBit? localQuoteDirtyBit = null;
                // A temporary save passes -1 as the dirty value, and it wins over the dirty
                // argument. When neither applies, null is passed.
                if (temporarySave)
                {
                    localQuoteDirtyBit = (LocalQuoteDirtyBit)(-1);
                }
                else if (dirty)
                {
                    localQuoteDirtyBit = LocalQuoteDirtyBit.Entire;
                }
                rc = m_oAppObject.LocalDataAccess.AddSmartQuote(quote, quote.PIT.gUserID, deleteMissingLines, localQuoteDirtyBit);
                QuoteManager.HandleOutputErrorsAfterSave(quote, m_oAppObject.LocalDataAccess, suppressUI);
            }
            return rc;
        }

        /// <summary>
        /// This procedure updates the ChildQuoteFlag of a quote in the Quote table
        /// </summary>
        /// <param name="quote"></param>
        public void UpdateChildQuoteFlag(clsQuotation quote)
        {
            cQM.UpdateChildQuoteFlag(quote);
        }

        /// <summary>
        /// Calculates quote totals for both the dealer and the customer price and sets those quote value properties appropriately.
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="appObject"></param>
        public static void UpdatePricesBeforeSave(clsQuotation quote, clsApplicationObject appObject)
        {
            // The parameter object is reused for both passes. The flags set before each pass
            // select dealer or two-step customer pricing.
            var pricingParams = appObject.GetQuotePricingParams(quote);

            // dealer pricing
            pricingParams.UseTwoStepPrice = false;
            pricingParams.TwoStep = false;
            pricingParams.TwoStepUser = false;

            QuotePricingTotals oTotals = Pricing.GetQuoteTotals(quote, pricingParams);

            quote.TotalDealerPrice = oTotals.DealerGrandTotal;
            quote.TotalDealerPriceWithoutDiscount = oTotals.DealerGrandTotalWithoutDiscount;
            // The discount amount and percent are derived from the dealer totals just assigned, so
            // they must follow those assignments.
            quote.CalculateDiscountAmount();
            quote.CalculateDiscountPercent();

            // uses values left in oTotals from Dealer Pricing above
            Pricing.UpdateDealerTaxAndChargeTotalsOnQuote(quote, oTotals);

            // Only dealer quotes get a second, two-step pricing pass. Other quotes take the
            // customer and two-step totals from the dealer pass.
            if (quote.QuoteType == QuoteTypes.Dealer)
            {
                // customer pricing
                pricingParams.UseTwoStepPrice = false;
                pricingParams.TwoStep = true;
                pricingParams.TwoStepUser = true;

                oTotals = Pricing.GetQuoteTotals(quote, pricingParams);

                quote.TotalTwoStepPrice = oTotals.DealerGrandTotal;  // P+ without P/A
                quote.TotalCustomerPrice = oTotals.CustomerGrandTotal;  // P+ with P/A
                quote.TotalCustomerPriceWithoutDiscount = oTotals.CustomerGrandTotalWithoutDiscount;
            }
            else
            {
                quote.TotalTwoStepPrice = oTotals.DealerGrandTotal;
                quote.TotalCustomerPrice = oTotals.CustomerGrandTotal;  // P/A
                quote.TotalCustomerPriceWithoutDiscount = oTotals.CustomerGrandTotalWithoutDiscount;
            }
        }

        /// <summary>
        /// Performs calculations and sets attribute display data on the passed in quote
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="appObject"></param>
        /// <param name="processPreferences">If true, receive filtered attribute display data</param>
        public static AttributeDisplayData GetAttributeDisplayData(clsQuotation quote, clsApplicationObject appObject, bool processPreferences)
        {
            var oCT = appObject.DataAccess.GetConfiguratorID(ConfiguratorTypes.Unitary);

            // Company pricing categories are included only when attribute PK filtering is off.
            var includeCompanyPricingCategories = !appObject.AppConfig.UseAttributesPKFiltering;
            var includeHiddenAnswers = appObject.AppConfig.ShowNonVisibleAnswersInAttributeDisplay;
            var includeAllConfigurators = appObject.AppConfig.IncludeAllConfiguratorsInAttributeDisplay;
            var hideAccessoryAttributes = appObject.AppConfig.HideAccessoryAttributes;
            var hideParentAttributes = appObject.AppConfig.HideParentAttributes;

            return new AttributeDisplayData(quote, oCT, includeCompanyPricingCategories, includeAllConfigurators, includeHiddenAnswers,
                appObject.User.ValidateSecurity("HideLinesForInaccessibleBrands"), processPreferences, appObject.AppConfig.HideAdditionalLinesInAttributeDisplay,
                hideParentAttributes, hideAccessoryAttributes);
        }
    }
}
