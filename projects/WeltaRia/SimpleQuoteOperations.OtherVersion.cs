using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationObject.Properties;
using ZALDETIA.ZALDETIAManager;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.IDataAccess;
using WeltaRia.DaltaRix;
using WeltaRia.WebCommon;
using ZALDETIA.RemoteDataAccess;
using ZALDETIA.RemoteDataAccessSQL;

namespace WeltaRia
{
    /// <summary>
    /// Loads and saves quotes for the UI, choosing between the server repository and the local
    /// cache through cQM.IsRunningLocally. Shared g* fields carry input and output for the
    /// background threads, so one instance runs one threaded load at a time.
    /// </summary>
    public class SimpleQuoteOperations
    {
        private LineItemMasterManager cLIMM;
        private QuoteManager cQM;

        private bool m_bDisablePopUps;
        private string m_sLastErrorMessage;

        private clsApplicationObject m_oAppObject;

        /// <summary>
        /// Used to store the load quote status for quotes loaded in a separate thread.
        /// </summary>
        QuoteManager.LoadQuoteStatus gclq;
        /// <summary>
        /// The input objects for the background thread methods.
        /// </summary>
        clsQuotation gcoQuote;
        LineLoadingOptions gcoLoadingOptions;
        /// <summary>
        /// An out variable that is used to return "File Not Found" status.
        /// </summary>
        bool gcFileNotFound;
        /// <summary>
        /// Holds any exception that occurred while loading a quote within a background thread. Can be checked
        /// for by the code that started the thread after the thread finishes running.
        /// </summary>
        Exception m_oBackgroundException;

        /// <summary>
        /// Enables the immediate "Bulk" save of associated line having <see cref="SpecialOrderApprovalSaved"/>
        /// set to true.
        /// </summary>
        public bool SkipLineItemBasedCalculationsOnSave { get; set; }

        public SimpleQuoteOperations(clsApplicationObject appObject)
        {
            cLIMM = new LineItemMasterManager(appObject.DataAccess);
            cQM = new QuoteManager(appObject.DataAccess);
            m_bDisablePopUps = false;
            m_sLastErrorMessage = "";
            m_oAppObject = appObject;
            SkipLineItemBasedCalculationsOnSave = default;
        }

        /// <summary>
        /// Gets or sets whether pop-up boxes will be displayed if there is an error when the 
        /// quote is loaded.
        /// </summary>
        /// <remarks>
        /// If this value is true pop-up boxes will not be displayed.  
        /// If the <see cref="LoadQuote"/> function is called when this property is true
        /// and there is an error it will return a null and the <see cref="LastErrorMessage"/> 
        /// property may be checked to get a text description of the problem.
        /// </remarks>
        public bool DisablePopUps
        {
            get
            {
                return m_bDisablePopUps;
            }
            set
            {
                m_bDisablePopUps = value;
            }
        }

        /// <summary>
        /// If <see cref="DisablePopUps"/> is true and there is an error loading the quote
        /// this property may be checked to get a text description of the problem.
        /// </summary>
        public string LastErrorMessage
        {
            get
            {
                return m_sLastErrorMessage;
            }
        }

        /// <summary>
        /// The quote load status of the most recent attempt to load a quote.
        /// </summary>
        public QuoteManager.LoadQuoteStatus LoadQuoteStatus { get; private set; }

        /// <summary>
        /// Loads a quote into our COM++ object from the database.
        /// </summary>
        /// <param name="gQuoteID">The ID of the quote to retrieve.</param>
        /// <param name="CheckLocking">If it is True, Quote Locking is actually checked.  
        /// Quote Locking should only be False if we are exporting to XML or a file, otherwise we should always have True for this.</param>
        /// <param name="UseThread">If it is True, the load proceeds in an asynchronous thread.  
        /// Otherwise, the load proceeds synchronously.  You should use a thread unless the load will be very fast.</param>
        /// <param name="AppName">The name of the calling app, for use as the form that MS messages use as
        /// a parent.  If you pass an empty string, the actual program will show up as the parent.</param>
        /// <param name="LoadUnitConfigurationsForAllLines">Set this to True to load unit configurations for all line items.  Set it to False to load only one unit configuration on demand.
        /// It generally should be set to False for the thin client, and True for the fat client.</param>
        /// <returns>Returns the loaded quote object on success, otherwise null.</returns>
        public clsQuotation LoadQuote(Guid gQuoteID, Boolean CheckLocking, Boolean UseThread, String AppName, Boolean LoadUnitConfigurationsForAllLines)
        {
            LineLoadingOptions loadingOptions = new LineLoadingOptions()
            {
                CheckLocking = CheckLocking,
                LoadUnitConfigurations = LoadUnitConfigurationsForAllLines,
                LoadQuoteWithoutLines = !m_oAppObject.User.Manufacturer && !cQM.IsRunningLocally && m_oAppObject.RemoteDataAccessSQL != null && m_oAppObject.RemoteDataAccessSQL.Context != RemoteDataAccessSQLContext.Online,
                SkipLoadingUnitDrawings = m_oAppObject.RemoteDataAccessSQL != null && m_oAppObject.RemoteDataAccessSQL.Context == RemoteDataAccessSQLContext.Online
            };
            return LoadQuoteP(gQuoteID, loadingOptions, UseThread, false);
        }

        /// <summary>
        /// Loads a quote into our COM++ object from the database synchronously.
        /// </summary>
        /// <param name="quoteID">The ID of the quote to retrieve.</param>
        /// <param name="loadingOptions">Options for loading quote details.</param>
        /// <returns>Returns the loaded quote object on success, otherwise null.</returns>
        public clsQuotation LoadQuote(Guid quoteID, LineLoadingOptions loadingOptions)
        {
            return LoadQuoteP(quoteID, loadingOptions, false, false);
        }

        /// <summary>
        /// Loads a quote into our COM++ object from the database asynchronously.
        /// </summary>
        /// <param name="quoteID">The ID of the quote to retrieve.</param>
        /// <param name="loadingOptions">Options for loading quote details.</param>
        /// <returns>Returns the loaded quote object on success, otherwise null.</returns>
        public clsQuotation LoadQuoteThreaded(Guid quoteID, LineLoadingOptions loadingOptions)
        {
            return LoadQuoteP(quoteID, loadingOptions, true, false);
        }

        /// <summary>
        /// Provides base handling for loading a quote asynchronously or synchronously.
        /// </summary>
        /// <param name="quoteID">The ID of the quote to retrieve.</param>
        /// <param name="loadingOptions">Options for loading quote details.</param>
        /// <param name="useThread">If it is True, the load proceeds in an asynchronous thread.  
        /// Otherwise, the load proceeds synchronously.  You should use a thread unless the load will be very fast.</param>
        /// <param name="isSecondAttempt">True to preform subsequent quote load attempts to take quote source into account.</param>
        /// <returns>Returns the loaded quote object on success, otherwise null.</returns>
        private clsQuotation LoadQuoteP(Guid quoteID, LineLoadingOptions loadingOptions, bool useThread, bool isSecondAttempt)
        {
            Boolean FileNotFound = false;
            loadingOptions = loadingOptions ?? new LineLoadingOptions();
            QuoteManager.LoadQuoteStatus lqs;
            clsQuotation coQuote;
            // Saves the thread name for exception reporting.
            String sThreadName = m_oAppObject.AppConfig.ApplicationName;

            if (useThread)
            {
                // Set up objects for the background method to use.
                m_oBackgroundException = null;
                gcFileNotFound = false;
                // The thread reads only QuotationID from this seed. The seed is returned as-is if
                // Load yields no quote.
                gcoQuote = new clsQuotation() { QuotationID = quoteID };
                gcoLoadingOptions = loadingOptions;
                // Show message box while thread is still running.
                TormeVex.ASITBox.Show(new System.Threading.Thread(LoadQuoteThread) { Name = "LoadQuoteThread" },
                    String.Format(ApplicationObject.Properties.Resources.Strings.LoadingQuote, m_oAppObject.AppConfig.SystemNameRetailQuoteSingularCaps), sThreadName);
                // Results come back through the shared fields the thread filled.
                lqs = gclq;
                coQuote = gcoQuote;
                // Cleared so the instance keeps no reference to the loaded quote between loads.
                gcoQuote = null;
                FileNotFound = gcFileNotFound;
                if (m_oBackgroundException != null)
                {
                    // A background failure is rethrown here, wrapped, instead of being reported
                    // through the status switch.
                    throw new ApplicationException(Resources.Strings.ErrorLoadingQuote, m_oBackgroundException);
                }
            }
            else
            {
                lqs = cQM.Load(quoteID, out coQuote, loadingOptions, ref FileNotFound);
            }

            // A missing quote always counts as Error, whatever status Load gave. This keeps the
            // later branches from dereferencing a null coQuote.
            if (coQuote == null)
            {
                lqs = QuoteManager.LoadQuoteStatus.Error;
            }
            LoadQuoteStatus = lqs;
            switch (lqs)
            {
                case QuoteManager.LoadQuoteStatus.Error:
                    // Re-downloads from the server only on the first attempt, only when the cache
                    // file was missing, and only with a server connection. The retry passes
                    // isSecondAttempt = true so a failed reload cannot loop.
                    if (!isSecondAttempt && FileNotFound && m_oAppObject.RemoteDataAccess.HaveServerConnection(m_oAppObject.AppConfig.SecureService))
                    {

                        // can't load quote from cache. Get a new copy from the server
                        Guid quoteLock = LocalDataAccess.clsDataAccess.ObtainProcessingLockID(m_oAppObject.LocalDataAccess);
                        try
                        {
                            // The stale local lock is cleared before the download, so the reloaded
                            // copy does not come back as locked by this user.
                            if (loadingOptions.CheckLocking)
                            {
                                // Reported that a registry locked a modified/pending quote can already be locked when opening it in 2024.1.
                                // Ultimately it should be safe to unlock even if the local cache doesn't know about a lock.
                                m_oAppObject.LocalDataAccess.UnlockQuote(quoteID, m_oAppObject.LocalDataAccess.UserID);
                            }

                            Boolean bSpecialOrderStatusChanged;
                            QuoteDownloadBusinessLogic qdbl = new QuoteDownloadBusinessLogic(m_oAppObject.AppConfig, m_oAppObject.User, m_oAppObject.LocalDataAccess, quoteLock);
                            if (qdbl.DownloadQuote(quoteID, out bSpecialOrderStatusChanged, true, false, false, false, true, false))
                            {
                                // The result of the retry replaces coQuote. LoadQuoteStatus is
                                // also overwritten by the inner call.
                                coQuote = LoadQuoteP(quoteID, loadingOptions, useThread, true);
                            }
                            else
                            {
                                if (m_bDisablePopUps)
                                {
                                    m_sLastErrorMessage = Resources.Strings.ErrorLoadingQuoteFromServer;
                                }
                                else
                                {
                                    TormeVex.ZALDETIABox.Show(Resources.Strings.ErrorLoadingQuoteFromServer, Resources.Strings.ERROR);
                                }
                            }
                        }
                        finally
                        {
                            LocalDataAccess.clsDataAccess.RemoveProcessingLockID(quoteLock, m_oAppObject.LocalDataAccess);
                        }
                    }
                    else
                    if (m_bDisablePopUps)
                    {
                        m_sLastErrorMessage = Resources.Strings.ErrorLoadingQuote;
                    }
                    else
                    {
                        TormeVex.ZALDETIABox.Show(Resources.Strings.ErrorLoadingQuote, Resources.Strings.ERROR);
                    }
                    break;

                case QuoteManager.LoadQuoteStatus.LockedForProcessing:
                    if (!m_bDisablePopUps)
                    {
                        TormeVex.ZALDETIABox.Show(Resources.Strings.TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments,
                            Resources.Strings.Locked, System.Windows.Forms.MessageBoxButtons.OK, System.Drawing.SystemIcons.Exclamation);
                    }
                    else
                    {
                        m_sLastErrorMessage = Resources.Strings.TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments;
                    }
                    break;

                case QuoteManager.LoadQuoteStatus.LockedByThisUser:
                    if (!m_bDisablePopUps)
                    {
                        TormeVex.ZALDETIABox.Show(string.Format(Resources.Strings.ThisQuoteIsBeingEditedByCurrentUser, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular), Resources.Strings.Locked);
                    }
                    else
                    {
                        m_sLastErrorMessage = string.Format(Resources.Strings.ThisQuoteIsBeingEditedByCurrentUser, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                    }
                    break;

                case QuoteManager.LoadQuoteStatus.LockedByAnotherUser:
                    // coQuote is non-null here, because a null quote was turned into Error above.
                    string sLockedUserName = cQM.GetLockedUserName(coQuote.QuotationID);
                    DateTime dtLockedTime = cQM.GetLockedTime(coQuote.QuotationID);

                    string sMsg;
                    if (!string.IsNullOrEmpty(sLockedUserName))
                    {
                        sMsg = string.Format(Resources.Strings.ThisQuoteIsBeingEditedBy, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular, sLockedUserName);
                    }
                    else
                    {
                        if (!cQM.IsRunningLocally)
                        {
                            sMsg = string.Format(Resources.Strings.ThisQuoteIsBeingEdited, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                        }
                        else
                        {
                            sMsg = string.Format(Resources.Strings.ThisQuoteIsBeingEditedByABackgroundProcess, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                        }
                    }

                    // DateTime.MinValue stands for "no lock time known", so the time line is left
                    // out.
                    if (dtLockedTime != DateTime.MinValue)
                    {
                        sMsg += Environment.NewLine + String.Format(Resources.Strings.ItWasLockedAt, dtLockedTime.ToString());
                    }

                    if (m_bDisablePopUps)
                    {
                        m_sLastErrorMessage = sMsg;
                    }
                    else
                    {
                        // Only manufacturer users without the CannotUnlockQuotes right are offered
                        // a forced unlock. Everyone else just sees the message.
                        if (m_oAppObject.User.Manufacturer && !m_oAppObject.User.ValidateSecurity("CannotUnlockQuotes"))
                        {
                            sMsg += Environment.NewLine + String.Format(Resources.Strings.IfYouUnlockAQuoteThatIsBeingEditedChangesCouldBeLost, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                            sMsg += Environment.NewLine + String.Format(Resources.Strings.DoYouWantToUnlockThisQuote, m_oAppObject.AppConfig.SystemNameRetailQuoteSingular);
                            if (TormeVex.ZALDETIABox.Show(sMsg, Resources.Strings.Locked, System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                            {
                                m_oAppObject.RemoteDataAccessSQL.ForceUnlockQuote(coQuote.QuotationID, false);
                                // Reloads with isSecondAttempt = false, so a quote that is still
                                // locked asks again each time the user answers Yes.
                                coQuote = LoadQuoteP(quoteID, loadingOptions, useThread, false);
                            }
                        }
                        else
                        {
                            if (!cQM.IsRunningLocally)
                                sMsg += Environment.NewLine + Resources.Strings.IfThisMessagePersistsTryExitingAndReopeningTheApplication;
                            TormeVex.ZALDETIABox.Show(sMsg, Resources.Strings.Locked);
                        }
                    }
                    break;

                case QuoteManager.LoadQuoteStatus.Success:
                    // Lines are loaded in a second step only for a server repository with full
                    // loading. The local cache path is expected to have loaded them already.
                    if (!loadingOptions.LoadQuoteWithoutLines && !cQM.IsRunningLocally)
                    {
                        if (useThread)
                        {
                            // Set up objects for the background method to use.
                            m_oBackgroundException = null;
                            // The thread loads the lines in place into gcoQuote through ref, so
                            // the same object is read back afterwards.
                            gcoQuote = coQuote;
                            gcoLoadingOptions = loadingOptions;
                            // Show message box while thread is still running.
                            TormeVex.ASITBox.Show(new System.Threading.Thread(LoadQuoteLinesThread) { Name = "LoadQuoteLinesThread" },
                                ApplicationObject.Properties.Resources.Strings.LoadingLines, sThreadName);
                            coQuote = gcoQuote;
                            gcoQuote = null;
                            if (m_oBackgroundException != null)
                            {
                                throw new ApplicationException(Resources.Strings.ErrorLoadingQuote, m_oBackgroundException);
                            }
                        }
                        else
                        {
                            cQM.LoadAllLineItemMasters(ref coQuote, loadingOptions);
                        }
                    }

                    // Bug 28246: Initialize the Saved flag on these attributes if the process is already complete
                    foreach (clsLineItemMaster parent in coQuote.LineItemMasters)
                    {
                        foreach (clsLineItem lineItem in parent.LineItems)
                        {
                            if (lineItem.SpecialOrderProcessComplete)
                                lineItem.SpecialOrderApprovalSaved = true;
                            foreach (clsLineItem accessory in lineItem.LineItems)
                            {
                                if (accessory.SpecialOrderProcessComplete)
                                    accessory.SpecialOrderApprovalSaved = true;
                            }
                        }
                    }
                    break;
            }

            if (coQuote != null && m_oAppObject != null)
            {
                // Client data is synced only for users with UseClientSearchForExternalUsers and
                // only when a local repository exists. The sync is threaded if the load was.
                if (m_oAppObject.User.ValidateSecurity("UseClientSearchForExternalUsers"))
                {
                    if (m_oAppObject.LocalDataAccess != null) // Client sync only happens on local repository.
                    {                        
                        m_oAppObject.SyncClientData(coQuote.ClientID, useThread);
                    }
                }
            }           

            return coQuote;
        }

        /// <summary>
        /// This function loads a quote from the database BACKGROUND THREAD SAFE.
        /// </summary>
        private void LoadQuoteThread()
        {
            try
            {
                clsQuotation coQuoteForOutput = new clsQuotation();
                gclq = cQM.Load(gcoQuote.QuotationID, out coQuoteForOutput, gcoLoadingOptions, ref gcFileNotFound);

                // A null result keeps the seed quote, so the caller still gets a non-null object.
                // Failure then shows only in gclq.
                if (coQuoteForOutput != null)
                {
                    gcoQuote = coQuoteForOutput;
                }
            }
            catch (Exception ex)
            {
                m_oBackgroundException = ex;
                // Sets Error so the caller's switch still sees a failed status, even though the
                // exception is rethrown first.
                gclq = QuoteManager.LoadQuoteStatus.Error;
            }
        }

        /// <summary>
        /// Load the line item masters (and all underlying line items) BACKGROUND THREAD SAFE.
        /// </summary>
        private void LoadQuoteLinesThread()
        {
            try
            {
                cQM.LoadAllLineItemMasters(ref gcoQuote, gcoLoadingOptions);
            }
            catch (Exception ex)
            {
                // Only records the exception; the caller rethrows it after the thread ends.
                m_oBackgroundException = ex;
            }
        }

        /// <summary>
        /// Save a quote to the database, or under certain conditions to a quote XML file.
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="dirty"></param>
        /// <param name="deleteMissingLines"></param>
        /// <returns></returns>
        public bool SaveQuote(clsQuotation quote, Boolean dirty, Boolean deleteMissingLines)
        {
            return SaveQuote(quote, dirty, deleteMissingLines, false);
        }

        /// <summary>
        /// Save a quote to the database, or under certain conditions to a quote XML file.
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="dirty"></param>
        /// <param name="deleteMissingLines"></param>
        /// <param name="suppressUI">If is true then no user interface errors are shown to the user.</param>
        /// <returns></returns>
        public bool SaveQuote(clsQuotation quote, Boolean dirty, Boolean deleteMissingLines, bool suppressUI)
        {
            return SaveQuote(quote, dirty, deleteMissingLines, suppressUI, false);
        }

        /// <summary>
        /// Save a quote to the database, or under certain conditions to a quote XML file.
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="dirty"></param>
        /// <param name="deleteMissingLines"></param>
        /// <param name="suppressUI">If is true then no user interface errors are shown to the user.</param>
        /// <param name="temporarySave">A save that should not be tracked in quote history.</param>
        /// <returns></returns>
        public bool SaveQuote(clsQuotation quote, Boolean dirty, Boolean deleteMissingLines, bool suppressUI, bool temporarySave)
        {
            return SaveQuote(quote, dirty, deleteMissingLines, suppressUI, temporarySave, true);
        }

        /// <summary>
        /// Save a quote to the database, or under certain conditions to a quote XML file.
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="dirty"></param>
        /// <param name="deleteMissingLines"></param>
        /// <param name="suppressUI">If is true then no user interface errors are shown to the user.</param>
        /// <param name="temporarySave">A save that should not be tracked in quote history.</param>
        /// <param name="saveLineItems">Should the line items also be saved?</param>
        /// <returns></returns>
        public bool SaveQuote(clsQuotation quote, Boolean dirty, Boolean deleteMissingLines, bool suppressUI, bool temporarySave, bool saveLineItems)
        {
            ///No quote last modified date.
            DateTime qlmRead;
            return SaveQuote(quote, dirty, deleteMissingLines, suppressUI, temporarySave, saveLineItems, false, out qlmRead);
        }

        /// <summary>
        /// Saves to the server repository or to the local cache, depending on cQM.IsRunningLocally.
        /// quoteLastModified stays DateTime.MinValue on the local path.
        /// </summary>
        public bool SaveQuote(clsQuotation quote, bool dirty, bool deleteMissingLines, bool suppressUI, bool temporarySave, bool saveLineItems, bool saveLineItemsInParallel, out DateTime quoteLastModified)
        {
            Guid guidQuoteHistoryID;
            var rc = false;
            quoteLastModified = DateTime.MinValue;
            DateTime qlmRead = DateTime.MinValue;
            DateTime? quoteLastModifiedInput = null; //default.

            // Totals are recalculated before any write, so the saved header matches the lines
            // unless this is switched off.
            if (!SkipLineItemBasedCalculationsOnSave)
                UpdatePricesBeforeSave(quote, m_oAppObject);

            if (!cQM.IsRunningLocally) ///If it is the REPO
            {
                var dirtyErrorFromQuoteNoLongerExistsOnServer = false; //Will be true if this dirty save actually saved a quote to Server by just creating the basic quote record for update with LMT null
                m_oAppObject.RemoteDataAccessSQL.AddSmartQuote(quote, null, out guidQuoteHistoryID, out dirtyErrorFromQuoteNoLongerExistsOnServer, out quoteLastModified, out qlmRead);
                // DateTime.MinValue means the server returned no modified time. In that case each
                // line save gets null.
                if (quoteLastModified != DateTime.MinValue)
                {
                    quoteLastModifiedInput = quoteLastModified; ///Inherit the date returned in first AOP operation as to save a read later.
                }
                rc = true;

                /// Handle output errors after .AddSmartQuote because 
                /// otherwise the errors would not be shown until a user attempts another
                /// action which would promote the errors. In this sproc the errors are
                /// promoted from the root object at THIS time which may result in their being
                /// promoted next time a placeholder creates a new branch.
                QuoteManager.HandleOutputErrorsAfterSave(quote, m_oAppObject.RemoteDataAccessSQL, suppressUI);

                // Save line item masters to keep calculation engine consistent.
                if (quote.LineItemMasterToDeleteCount() > 0)
                {
                    // When DisplayCopyLinesCheckBox is on, deleted masters are sent with Deleted =
                    // true instead of being removed. The first failure stops the loop.
                    foreach (clsLineItemMaster LIMIter in quote.LineItemMasterListToDelete)
                    {
                        // Copy situation, add the deleted copy
                        if (m_oAppObject.AppConfig.DisplayCopyLinesCheckBox == true)
                        {
                            LIMIter.Deleted = true;
                            rc = cLIMM.AddSmart(quote.QuotationID, LIMIter, guidQuoteHistoryID, quoteLastModifiedInput, quote.HashCodeTypeVersion);
                            if (!rc)
                                break;
                        }

                        else
                        // Standard deletion of the line item master from the database
                        {
                            cLIMM.Delete(LIMIter.LineItemMasterID, quote.QuotationID);
                        }
                    }
                    // The pending-delete list is cleared only in copy mode. With standard
                    // deletion, the masters stay in the list.
                    if (m_oAppObject.AppConfig.DisplayCopyLinesCheckBox == true)
                    {
                        quote.LineItemMasterListToDelete.Clear();
                    }
                }

                if (saveLineItems)
                {
                    foreach(clsLineItemMaster oLIM in quote.LineItemMasters)
                    {
                        foreach (clsLineItem oLine in oLIM.LineItems) 
                        {
                            // The saved flag is set before the line saves, so the flags are
                            // written with the lines.
                            if (oLine.SpecialOrderProcessComplete)
                                oLine.SpecialOrderApprovalSaved = true;
                            foreach (clsLineItem oAccessory in oLine.LineItems)
                            {
                                if (oAccessory.SpecialOrderProcessComplete)
                                    oAccessory.SpecialOrderApprovalSaved = true;
                            }
                        }
                    }

                    if (quote.LineItemMasterCount() > 0)
                    {
                        if (saveLineItemsInParallel)
                        {
                            var lineItems = new List<clsLineItemMaster>();
                            // Enumerating the quote yields its line item masters. They are copied
                            // into a list for Parallel.ForEach.
                            foreach(clsLineItemMaster oLineItemMaster in quote)
                            {
                                lineItems.Add(oLineItemMaster);
                            }

                            // Iterations only ever write false to rc, so concurrent writes can
                            // only turn a success into a failure. Break stops new iterations, but
                            // ones already running still finish.
                            Parallel.ForEach(lineItems, (oLIM, oState) =>
                            {
                                if (!cLIMM.AddSmart(quote.QuotationID, oLIM, guidQuoteHistoryID, quoteLastModifiedInput, quote.HashCodeTypeVersion))
                                {
                                    rc = false;
                                    oState.Break(); //need to stop because all DB items are removed right before these line item master adds.
                                }
                            });
                        }
                        else
                        {
                            // Then add all the line item masters.
                            foreach (clsLineItemMaster oLineItemMaster in quote)
                            {
                                // rc ends as the result of the last master sent. Any earlier
                                // failure stops the loop, so that result is false.
                                rc = cLIMM.AddSmart(quote.QuotationID, oLineItemMaster, guidQuoteHistoryID, quoteLastModifiedInput, quote.HashCodeTypeVersion);
                                if (!rc)
                                    break; //need to stop because all DB items are removed right before these line item master adds.
                            }
                        }
                    }
                }

                if (m_oAppObject.AppConfig.ShowContractAndPendingProjectTreeFolders)
                {
                    cQM.QuoteHasNoManufacturerLines(quote.QuotationID);
                }

                cQM.SetQuoteChangedFlag(quote.QuotationID, true);

                ///Update the LMT date own only once if the date was not changing in process by different queries.
                if (quoteLastModified.Date != qlmRead.Date)
                {
                    // Skipped when the save recreated a quote missing from the server, since that
                    // path returned the dirty error flag.
                    if (!dirtyErrorFromQuoteNoLongerExistsOnServer)
                    {
                        m_oAppObject.RemoteDataAccessSQL.UpdateQuoteLastModified(quote.QuotationID, quoteLastModified); //One time only, unless date has been changed between 2 AOP writes in AddSmartQuote.
                    }
                }
                
                // reset dirty flags in possibility another thread is loading quote attachments
                if (rc)
                {
                    quote.QuoteAttachments.ClearDirtyBits();
                }
            
            }
            else ///If it is the Local Cache Repository
            {
                // A temporary save marks every part dirty and wins over dirty. A plain dirty save
                // marks only ManualSave. With neither, null is passed.
                LocalQuoteDirtyBit? partialDirtyBitForRepositoryCorruptionProtection = null; /// default.
                if (temporarySave)
                    partialDirtyBitForRepositoryCorruptionProtection = LocalQuoteDirtyBit.All;
                else if (dirty)
                    partialDirtyBitForRepositoryCorruptionProtection = LocalQuoteDirtyBit.ManualSave;

                rc = m_oAppObject.LocalDataAccess.AddSmartQuote(quote, quote.PIT.gUserID, deleteMissingLines, partialDirtyBitForRepositoryCorruptionProtection);

                /// Handle output errors after .AddSmartQuote because 
                /// otherwise the errors would not be shown until a user attempts another
                /// action which would promote the errors. In this sproc the errors are
                /// promoted from the root object at THIS time which may result in their being
                /// promoted next time a placeholder creates a new branch.
                QuoteManager.HandleOutputErrorsAfterSave(quote, m_oAppObject.LocalDataAccess, suppressUI);
            }

            return rc;
        }

        public void UpdateChildQuoteFlag(clsQuotation quote)
        {
            cQM.UpdateChildQuoteFlag(quote);
        }

        /// <summary>
        /// Recalculates quote totals and updates them on the quote per the client's pricing preferences.
        /// This is the only proper way to update the quote totals!!!
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="appObject"></param>
        public static void UpdatePricesBeforeSave(clsQuotation quote, clsApplicationObject appObject)
        {
            // Two pricing passes are made. The first is without two-step pricing and gives the
            // dealer totals for every quote. The second, for retail quotes only, uses two-step
            // pricing and gives the two-step and customer totals.
            QuotePricingParams paramsStandard = appObject.GetQuotePricingParams(quote);
            paramsStandard.UseTwoStepPrice = false;
            paramsStandard.TwoStep = false;
            paramsStandard.TwoStepUser = false;

            QuotePricingTotals totalsStandard = Pricing.GetQuoteTotals(quote, paramsStandard);
            quote.TotalDealerPrice = totalsStandard.DealerGrandTotal;
            quote.TotalDealerPriceWithoutDiscount = totalsStandard.DealerGrandTotalWithoutDiscount;
            // Discount amount and percent are computed only after both dealer totals are set on
            // the quote.
            quote.CalculateDiscountAmount();
            quote.CalculateDiscountPercent();

            // Tax and charge totals always come from the standard pass, even for retail quotes.
            Pricing.UpdateDealerTaxAndChargeTotalsOnQuote(quote, totalsStandard);

            if (quote.QuoteType == QuoteTypes.Retail)
            {
                // The same params object is reused, so only the two-step flags differ from the
                // first pass.
                paramsStandard.UseTwoStepPrice = false;
                paramsStandard.TwoStep = true;
                paramsStandard.TwoStepUser = true;

                QuotePricingTotals totalsCustomer = Pricing.GetQuoteTotals(quote, paramsStandard);
                quote.TotalTwoStepPrice = totalsCustomer.DealerGrandTotal;
                quote.TotalCustomerPrice = totalsCustomer.CustomerGrandTotal;
                quote.TotalCustomerPriceWithoutDiscount = totalsCustomer.CustomerGrandTotalWithoutDiscount;
            }
            else
            {
                // For non-retail quotes, the two-step total equals the dealer total from the
                // standard pass.
                quote.TotalTwoStepPrice = totalsStandard.DealerGrandTotal;
                quote.TotalCustomerPrice = totalsStandard.CustomerGrandTotal;
                quote.TotalCustomerPriceWithoutDiscount = totalsStandard.CustomerGrandTotalWithoutDiscount;
            }
        }

        /// <summary>
        /// Gets attribute display data from the application preferences and the current quote.
        /// </summary>
        /// <param name="quote">The current quote.</param>
        /// <param name="appObject">The application object containing application preferences.</param>
        /// <param name="processPreferences">Indicating whether it should process the application preferences.</param>
        /// <returns></returns>
        /// <remarks>Creates a new AttributeDisplayData object.  No caching is (or should be) involved in this process.</remarks>
        public static AttributeDisplayData GetAttributeDisplayData(clsQuotation quote, clsApplicationObject appObject, bool processPreferences)
        {
            // A new object is built on each call from the current preferences and the user's
            // HideLinesForInaccessibleBrands right.
            Guid menuConfiguratorID = appObject.DataAccess.GetConfiguratorID(ConfiguratorTypes.Menu);
            bool hideProgress = !appObject.AppConfig.UseAttributesPKFiltering;
            bool showInvisibleAnswers = appObject.AppConfig.ShowNonVisibleAnswersInAttributeDisplay;
            bool includeAllConfigurators = appObject.AppConfig.IncludeAllConfiguratorsInAttributeDisplay;
            bool hideAccessoryAttributes = appObject.AppConfig.HideAccessoryAttributes;
            bool hideParentAttributes = appObject.AppConfig.HideParentAttributes;

            var attributeDisplayData = new AttributeDisplayData(quote, menuConfiguratorID,
                hideProgress, includeAllConfigurators, showInvisibleAnswers,
                appObject.User.ValidateSecurity("HideLinesForInaccessibleBrands"),
                processPreferences, appObject.AppConfig.HideAdditionalLinesInAttributeDisplay, hideParentAttributes, hideAccessoryAttributes);
            return attributeDisplayData;
        }
    }
}
