using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationPrefs;
using ZALDETIA.BraberenUI;
using ZALDETIA.BraberenUI.MasterControls;
using TormeVex;
using TormeVex.CallOldParadigm;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using TormeVex.StaticLookups;
using TormeVex.Variances;
using TormeVexCap.Computable;
using TormeVexCap.Conversions;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.DataAccess;
using ZALDETIA.DealerVendor;
using ZALDETIA.ExportManager;
using ZALDETIA.ExportManager.RequestOrderExport;
using ZALDETIA.GeneralUI;
using ZALDETIA.HelperClasses;
using ZALDETIA.HelperClasses.BOMGenerate;
using ZALDETIA.IDataAccess;
using WeltaRia.ClientApplication.CallOldParadigm;
using WeltaRia.ClientApplication.CustomUI;
using WeltaRia.ProgrammingPoints;
using WeltaRia.SpecialOrder;
using WeltaRia.SpecialOrder.SpecialOrderBOM;
using WeltaRia.SpecialOrder.SpecialOrderNumbering;
using ZALDETIA.QuoteManagement;
using ZALDETIA.ResourceSchedulingManagement;
using ZALDETIA.Workflow;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.Windows.Forms;

namespace WeltaRia.ClientApplication
{
    public partial class Form1 : Form
    {
        #region ppCallBacks

        #region OnCreateAlternate

        /// <summary>
        /// Creates an alternate of the quote and returns false on any cancel or failure. Passing
        /// null options shows the alternate dialog so the user can choose them.
        /// </summary>
        public Boolean OnCreateAlternateWithOptions(Guid quoteID, CreateAlternateOptions options)
        {
            DateTime dtStart = DateTime.Now;

            // These stay at MinValue unless the matching step runs, so the timing sum later counts
            // only the steps that ran.
            DateTime dtStartChangeForm = DateTime.MinValue;
            DateTime dtEndChangeForm = DateTime.MinValue;
            DateTime dtStartGBChange = DateTime.MinValue;
            DateTime dtEndGBChange = DateTime.MinValue;

            // fOpenedForUs and fStarted are read in the finally block to decide whether to unlock
            // the quote and stop vendors.
            Boolean fOpenedForUs = false, fIsOpen = false, fStarted = false;
            List<Guid> preselectedLIMIDs = null;

            if (!CanOpenQuote())
                return false;

            //determine if quote needs to be opened and whether file was locked by us
            clsQuotation oQuote = null;
            fOpenedForUs = false;
            fIsOpen = m_oCQ.ContainsKey(quoteID);
            if (fIsOpen)
            {
                oQuote = ((CurrentQuote)m_oCQ[quoteID]).oCurrentOpenQuote;
                if (m_oQuoteControl.CurrentQuote.QuotationID == quoteID)
                {
                    // Selections are reused only when this quote is the one on screen. Otherwise
                    // the dialog starts with nothing preselected.
                    preselectedLIMIDs = m_oQuoteControl.MasterControls[quoteID].GetSelectedLIMIDs();
                }
            }
            PersonalInfoTag oUserInfo = new PersonalInfoTag();
            oUserInfo.gUserID = AppObject.User.UserID;
            oUserInfo.gMachineID = AppObject.User.MachineID;
            if (!fIsOpen)
            {
                //run standard file open commands to open the quote into a local quote pointer
                oQuote = new clsQuotation(oUserInfo);
                // CheckLocking locks the quote when it loads. The finally block releases that lock
                // only if fOpenedForUs is true.
                LineLoadingOptions oLLO = new LineLoadingOptions() { CheckLocking = true, LoadUnitConfigurations = true };
                if (!oSQO.LoadQuoteThreaded(quoteID, ref oQuote, oLLO))
                    return false;
                // Set only after a successful load, so a failed load never triggers an unlock.
                fOpenedForUs = true;
            }

            try
            {
                AppObject.GetQuoteDirtyData(oQuote);

                //go off to every vendor and perform a server get update checking to ensure all data is going to be up-to-date
                DealerVendorProcessList oVL = (DealerVendorProcessList)AppObject.VendorProcessList;
                oVL.StartNeededVendors(oQuote, true, AppObject.NetworkIsAvailable);
                // Set right after the vendors start, so the finally block stops them only if this
                // line was reached.
                fStarted = true;

                //Set the UserSecurity object using the DealerVendor list
                AppObject.User.SetUserSecurity(oVL.GetVendorSecurity(AppObject.AppConfig));

                //do calls on all programming point using before create alternate. This call can be used for some low level 
                //changes to the active alternate (passed as oQuote) before it is used for cloning
                BeforeCreateAlternateParameters oBeforeCreateAlternateParams = new BeforeCreateAlternateParameters(oQuote, AppObject);
                BeforeCreateAlternateResults oBeforeCreateAlternateResults = m_oProgrammingPoints.BeforeCreateAlternate(
                    oBeforeCreateAlternateParams);
                // The programming points can stop alternate creation here, before anything is
                // cloned.
                if (!oBeforeCreateAlternateResults.IsSuccess)
                    return false;

                //check for necessity to perform PK Update or other stuff (pinquery all lineitems)
                CurrentQuote cqInfo = new CurrentQuote();
                // An open quote reuses its in-memory CurrentQuote entry. A closed quote gets a
                // fresh one.
                if (fIsOpen)
                    cqInfo = m_oCQ[quoteID];
                bool fPKVersionUpdateRequired = false;
                // This can also set fPKVersionUpdateRequired, which the later line-item updates
                // use.
                if (!CheckForPKDownloadRequired(oQuote, true, ref cqInfo, ref fPKVersionUpdateRequired, true, true))
                    return false;

                //ok now check for errors based on how the alternate is going to be generated
                HelperClasses.CreateAlternateStatic.AlternateCanBeCreatedReactive(oQuote, AppObject, fPKVersionUpdateRequired);

                Boolean removeSpecialOrderApproval = SpecialOrderShared.RemoveSpecialOrderApprovalOnCopy(oQuote, AppObject);
                Boolean removeBOM = SpecialOrderShared.ResetSpecialOrderBOMOnCopy(oQuote.HasSpecialOrderLines(), AppObject);

                if (options == null)
                {
                    // Pop-up the Change options
                    using (FormAlternateQuote frm = new FormAlternateQuote(this.Icon, oQuote, AppObject))
                    {
                        //preselect LIMs if they were previously selected
                        if (preselectedLIMIDs != null)
                        {
                            frm.PreSelectedLIMs = preselectedLIMIDs;
                        }
                        dtStartChangeForm = DateTime.Now;
                        DialogResult resAlternateOptions = frm.ShowDialog(this);
                        dtEndChangeForm = DateTime.Now;
                        if (resAlternateOptions != DialogResult.OK)
                            return false;
                        options = frm.ChosenOptions;
                    }
                }

                Cursor.Current = Cursors.WaitCursor;

                //verify if copylines should also make new line item ids
                Boolean fGenerateNewLineIDs = !AppObject.AppConfig.IntegrateUpdateLineItemsIntoAlternateOptionChanges;
                List<Guid> newLIMIDList = null;
                if (!fGenerateNewLineIDs)
                {
                    //generate new line item ids
                    newLIMIDList = new List<Guid>();
                    oQuote.RetrieveLineIDs(null, newLIMIDList);
                }

                clsQuotation newQuote = HelperClasses.CreateAlternateStatic.CloneQuoteForAlternate(AppObject, oQuote, options,
                    removeSpecialOrderApproval, removeBOM, m_oProgrammingPoints);
                Cursor.Current = Cursors.Default;
                Boolean fKeepDealerPricingCheckBox;
                Boolean fKeepCustomerPricingCheckBox;
                // When the programming points hide the price override form, both dealer and
                // customer override prices are dropped.
                if (oBeforeCreateAlternateResults.HidePriceOverrideForm)
                {
                    fKeepDealerPricingCheckBox = false;
                    fKeepCustomerPricingCheckBox = false;
                }
                else
                {
                    if (FormPriceOverRide.DetermineIfKeepOverridePricesQuote(newQuote, AppObject.User.ApplicationPreferences,
                            AppObject.AppConfig, AppObject.User.ValidateSecurity("EditDlrPrice") ||
                            AppObject.User.ValidateSecurity("EditCustomPriceMods"), this, false, false, out fKeepDealerPricingCheckBox,
                            out fKeepCustomerPricingCheckBox) != DialogResult.OK)
                    {
                        // Cancelling the price override form abandons the alternate. Nothing has
                        // been saved at this point.
                        return false;
                    }
                }

                var keepOverridePricesInfo = new KeepOverridePricesQuoteAnswer();
                keepOverridePricesInfo.KeepDealerPricing = fKeepDealerPricingCheckBox;
                keepOverridePricesInfo.KeepCustomerPricing = fKeepCustomerPricingCheckBox;



                bool continueProcess = m_oProgrammingPoints.DuringCreateAlternateAfterLinesSelected(newQuote, AppObject);

                if (!continueProcess)
                    return false;

                //set new permissions on dealer vendors in header
                UpdateUserSecurityWithQuoteHeaderSettings(newQuote, true);

                //ensure that the qtyscheduled is up to date for copylines
                UpdateQuoteHeaderForCopy(newQuote);

                if (newQuote.LineItemMasterCount() > 0)
                {
                    //update all lineitems to be at the appropriate version, AND DO PK UPDATE
                    //ONLY if Changes are not Global Change or Series Change
                    if (options.ChangeType == CreateAlternateOptions.AlternateChangeTypes.None ||
                        !AppObject.AppConfig.IntegrateUpdateLineItemsIntoAlternateOptionChanges)
                    {
                        bool fAfterQuoteUpdate = false;
                        BeforeAndAfterQuoteUpdatePKInfo oBeforePKUpdateInfo = new BeforeAndAfterQuoteUpdatePKInfo(AppObject, newQuote, oQuote,
                                fKeepDealerPricingCheckBox, fAfterQuoteUpdate);
                        if (!m_oProgrammingPoints.BeforeQuoteUpdatePK(oBeforePKUpdateInfo))
                            return false;

                        // A programming point can ask for the header to be rebuilt after it
                        // changes the quote.
                        if (oBeforePKUpdateInfo.UpdateQuoteHeader)
                            UpdateQuoteHeaderForCopy(newQuote);

                        // The config setting forces a version update even when the earlier check
                        // found none.
                        if (AppObject.AppConfig.ForcePKVersionUpdateOnAlternateCreation)
                            fPKVersionUpdateRequired = true;

                        var beforeWarning = new BeforeAlternateQuoteWarningParam(AppObject, newQuote, ChangeType.UpdateLineItems,
                            fKeepDealerPricingCheckBox, fKeepCustomerPricingCheckBox);
                        // A programming point can skip the line-item update. Creation then
                        // continues without it.
                        if (!m_oProgrammingPoints.BeforeAlternateQuoteWarning(beforeWarning).SkipUpdatePK)
                        {
                            if (PerformUpdateLineItems(newQuote, fKeepDealerPricingCheckBox,
                                newQuote.GetSpecialHeaderDataBool("ScreensRequired"), fKeepCustomerPricingCheckBox, 
                                AppObject.AppConfig.ForcePKVersionUpdateOnAlternateCreation,
                                fPKVersionUpdateRequired, true, false, null, CultureInfo.InvariantCulture.LCID) != DialogResult.OK)
                            {
                                return false;
                            }
                        }
                    }
                }

                // Attributes are treated as changed only when vendor-independent pricing changes
                // are always allowed.
                var changedAttributes = AppObject.AppConfig.AllowVendorIndependentPricingChanges == AllowVendorIndependentPricingChanges.Always;
                newQuote.ResetLIMFieldsForCopy(removeSpecialOrderApproval, AppObject.AppConfig.PKSetsSpecialOrderPrice, changedAttributes, removeBOM);
                UpdateQuotePricing(newQuote);
                // The header is refreshed again only when header XML exists.
                if (newQuote.QuoteHeader.QuoteHeaderXML != null)
                {
                    UpdateQuoteHeaderForCopy(newQuote);
                }

                var changesRunSuccessfully = false;
                List<Guid> changedLIMIDList = null;
                switch (options.ChangeType)
                {
                    case CreateAlternateOptions.AlternateChangeTypes.None:
                        changesRunSuccessfully = true;
                        break;
                    case CreateAlternateOptions.AlternateChangeTypes.GlobalChanges:
                        dtStartGBChange = DateTime.Now;
                        changesRunSuccessfully = GlobalChanges.GlobalChangesStatic.RunGlobalChangesForAlternate(ref changedLIMIDList,
                            m_oProgrammingPoints, newQuote, AppObject, this, keepOverridePricesInfo, options.GlobalChangeOptions);
                        dtEndGBChange = DateTime.Now;
                        break;
                    case CreateAlternateOptions.AlternateChangeTypes.GlobalChangesSeries:
                        dtStartGBChange = DateTime.Now;
                        changesRunSuccessfully = GlobalChanges.SeriesChangesStatic.RunSeriesChangesForAlternate(ref changedLIMIDList,
                            m_oProgrammingPoints, newQuote, AppObject, this, options.SeriesChangeOptions);
                        dtEndGBChange = DateTime.Now;
                        break;
                }

                // A failed or cancelled global or series change abandons the alternate before it
                // is saved.
                if (!changesRunSuccessfully)
                    return false;

                //only if a change operation has been performed
                if (options.ChangeType != CreateAlternateOptions.AlternateChangeTypes.None)
                {
                    // Pricing is recalculated a second time only when a change may have altered
                    // lines.
                    UpdateQuotePricing(newQuote);
                }

                //copy the extra pricing information over if necessary

                CopyExtraPricingData(oQuote, newQuote, fIsOpen);

                if (AppObject.AppConfig.IntegrateUpdateLineItemsIntoAlternateOptionChanges)
                {
                    if (options.ChangeType == CreateAlternateOptions.AlternateChangeTypes.GlobalChanges ||
                            options.ChangeType == CreateAlternateOptions.AlternateChangeTypes.GlobalChangesSeries)
                    {
                        //Get all the line item master ids which were not modified by global changes
                        List<Guid> nonGlobalLIMIDList = new List<Guid>();
                        foreach (clsLineItemMaster oLIM in newQuote.LineItemMasters)
                        {
                            Guid newLIMGUID = oLIM.LineItemMasterID;
                            // A line is included in the later update if no change list came back,
                            // if the change did not touch it, or if it has special order lines.
                            if (changedLIMIDList == null || !changedLIMIDList.Contains(newLIMGUID) ||
                                    oLIM.SpecialOrderLineCount() > 0)
                            {
                                nonGlobalLIMIDList.Add(newLIMGUID);
                            }
                        }

                        //Perform Update Line Items only on lines which were not changed by Global Changes
                        //(GUIDs with newer edt, lp, werks will be stored)
                        //and skip the SO lines since they would have been updated by the spOrder Code
                        Boolean fAfterPKQuoteUpdate = false;
                        BeforeAndAfterQuoteUpdatePKInfo updatePKInfo = new BeforeAndAfterQuoteUpdatePKInfo(AppObject, newQuote, oQuote,
                                fKeepDealerPricingCheckBox, fAfterPKQuoteUpdate);
                        // With no lines to update, the programming point and the update are both
                        // skipped.
                        if (nonGlobalLIMIDList.Count > 0)
                        {
                            if (!m_oProgrammingPoints.BeforeQuoteUpdatePK(updatePKInfo))
                                return false;
                            if (updatePKInfo.UpdateQuoteHeader)
                                UpdateQuoteHeaderForCopy(newQuote);

                            if (AppObject.AppConfig.ForcePKVersionUpdateOnAlternateCreation)
                                fPKVersionUpdateRequired = true;

                            var beforeWarning = new BeforeAlternateQuoteWarningParam(AppObject, newQuote, ChangeType.GlobalChanges,
                                fKeepDealerPricingCheckBox, fKeepCustomerPricingCheckBox);
                            if (!m_oProgrammingPoints.BeforeAlternateQuoteWarning(beforeWarning).SkipUpdatePK)
                            {
                                if (PerformUpdateLineItems(newQuote, fKeepDealerPricingCheckBox,
                                    newQuote.GetSpecialHeaderDataBool("ScreensRequired"),
                                    fKeepCustomerPricingCheckBox, AppObject.AppConfig.ForcePKVersionUpdateOnAlternateCreation,
                                    fPKVersionUpdateRequired, true, false, nonGlobalLIMIDList, CultureInfo.InvariantCulture.LCID) != DialogResult.OK)
                                {
                                    return false;
                                }
                            }
                        }
                    }
                } //end integrateUpdateLIBehavior

                //generate new line item ids
                if (!fGenerateNewLineIDs)
                {
                    foreach (clsLineItemMaster oLIMAdding in newQuote.LineItemMasters)
                    {
                        LineItemMasterHelper.GenerateNewLineItemIDs(oLIMAdding, newLIMIDList);
                    }
                    // Lines queued for deletion also get new IDs, but only when the copy-lines
                    // checkbox is shown.
                    if (AppObject.AppConfig.DisplayCopyLinesCheckBox)
                    {
                        foreach (clsLineItemMaster oLIMToDelete in newQuote.LineItemMasterListToDelete)
                        {
                            LineItemMasterHelper.GenerateNewLineItemIDs(oLIMToDelete, newLIMIDList);
                        }
                    }
                }

                //call after create alternate
                AfterQuoteCopyOrAlternateInfo oAlternateInfo = new AfterQuoteCopyOrAlternateInfo(AppObject, oQuote, newQuote, fKeepDealerPricingCheckBox);
                // Returning false here abandons the alternate before it is saved.
                if (!m_oProgrammingPoints.AfterCreateAlternate(oAlternateInfo))
                    return false;

                //Remove child quote flag from original
                oSQO.UpdateChildQuoteFlag(oQuote);

                // Mark local source quote dirtybit if it's not manufacturer
                if (!AppObject.User.Manufacturer)
                {
                    LocalQuoteDirtyBit dirtyBit = AppObject.LocalDataAccess.GetQuoteDirtyBit(oQuote.QuotationID);
                    // A source quote already marked Changed keeps that state. Otherwise it is
                    // marked ChildChanged.
                    if (dirtyBit != LocalQuoteDirtyBit.Changed)
                        AppObject.LocalDataAccess.UpdateQuoteDirtyBit(oQuote.QuotationID, LocalQuoteDirtyBit.ChildChanged);
                }

                //re-copy child quote info into memory from the original quote's change
                foreach (Guid loopQID in m_oCQ.Keys)
                {
                    // Other open quotes that share this parent get the parent's updated child list
                    // copied in.
                    if (m_oCQ[loopQID].ParentQuote != null &&
                        m_oCQ[loopQID].ParentQuote.QuotationID == oQuote.QuotationID)
                    {
                        CurrentQuote cqLoop = ((CurrentQuote)(m_oCQ[loopQID]));
                        cqLoop.ParentQuote.ChildQuotes.Clear();
                        cqLoop.ParentQuote.ChildQuotes.AddRange(oQuote.ChildQuotes);
                    }
                }

                // Runs before the save below.
                CopyDealerVendorQuotes(newQuote, false);

                //check if user is a manufacturer and reset the server update check time to now.
                if (AppObject.User.Manufacturer)
                {
                    // The server time is recorded only when remote SQL access is present.
                    if (AppObject.RemoteDataAccessSQL != null)
                    {
                        //set the serverupdatecheck to the server/time value when quote created.
                        newQuote.LastServerUpdate = AppObject.RemoteDataAccessSQL.GetServerTime();
                    }

                    //force quote to open since it is sometimes a read-only state.
                    AppObject.LocalDataAccess.SetManufacturerOpenForRecentQuotes(newQuote.QuotationID, AppObject.User.UserID);
                }

                //call before save quote
                if (!m_oProgrammingPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(AppObject, newQuote)))
                    return false;
                SaveQuoteInfo oSaveQuoteInfo = new SaveQuoteInfo(AppObject, newQuote);
                m_oProgrammingPoints.BeforeQuoteSaveEvent(oSaveQuoteInfo);
                // and save
                oSQO.SaveQuote(newQuote, true, true);

                //unlock file if opened
                if (fOpenedForUs)
                {
                    // Unlocks the quote before the display refresh below.
                    AppObject.DataAccess.UnlockQuote(quoteID, AppObject.DataAccess.UserID);
                    // Cleared so the finally block does not unlock the quote a second time.
                    fOpenedForUs = false;
                }

                // Add the new Alternate
                if (this.fIsManufacturer)
                {
                    ArrayList oARQIDs = new ArrayList();
                    oARQIDs.Add(newQuote.QuotationID);
                    projectControl1.AddRecentQuotes(oARQIDs);
                }

                //update the view for this quote.
                if (fIsOpen)
                    m_oQuoteControl.DisplayQuote(oQuote.QuotationID, null);

                // Update the Project control and Add the New Alternate to the Tree
                projectControl1.UpdateMe();

                // If the quote has been sent, MAY need to update WFQ also
                m_oQuoteControl.RefreshWFQ(); //can't just check once. Might have been opened from menu earlier.

                //and open the newest one.
                projectControl1.ForceLoadChildren(quoteID);

                //only open if quote does not have vendor quotes
                if (newQuote.DealerVendors.Count == 0)
                    Current_OpenQuote(newQuote.QuotationID, false, AppObject.User.ApplicationPreferences.DefaultStartTab, true, true, false, false, true, string.Empty, false);

                // The save's hooks end after the open, as the copy's do (CydeTro's AfterQuoteSave ends
                // the saving state its BeforeQuoteSaveEvent began).
                m_oProgrammingPoints.AfterQuoteSaveEvent(oSaveQuoteInfo);
                m_oProgrammingPoints.AfterQuoteSave(newQuote, AppObject);
            }
            finally
            {
                // Runs on every exit, including early returns and exceptions. The performance
                // records below are written only when creation succeeds.
                if (fStarted)
                    ((DealerVendorProcessList)AppObject.VendorProcessList).StopVendors(false, false);
                if (fOpenedForUs)
                    AppObject.DataAccess.UnlockQuote(quoteID, AppObject.DataAccess.UserID);
            }

            // Adds the time the dialog was open to the time the changes ran, e.g. 2000 ms plus
            // 3000 ms gives 5000. The global-changes record then starts 5 s after dtStart. Any
            // step that did not run leaves both of its values at MinValue, so it adds zero.
            int iGlobalChangesMilliseconds = (int)((dtEndChangeForm - dtStartChangeForm).TotalMilliseconds +
                                                (dtEndGBChange - dtStartGBChange).TotalMilliseconds);
            AppObject.InsertPerformanceRecordTimed(dtStart.AddMilliseconds(iGlobalChangesMilliseconds), DateTime.Now,
                TimedInfoOperation.AlternateCreationGlobalChanges);
            AppObject.InsertPerformanceRecordTimed(dtStart, DateTime.Now, TimedInfoOperation.AlternateCreation);
            AppObject.InsertPerformanceRecordOperationTotals(OperationType.CreateAlternate);

            return true;
        }

        private void OnSuggestionTriggeredActionEventFromCustomUI(SuggestionTriggeredActionFromCustomRegionEventArgs args)
        {
            string customResult = string.Empty;
            // The custom result is discarded. Only the success flag goes back to the caller.
            args.Result = RunSuggestionTriggeredAction(args.OriginalQuoteID, args.SuggestionInformation, ref customResult);
        }

        #endregion

        /// <summary>
        /// Assumes a current quote is shown and has master controls. Redisplays it on its current
        /// tab and marks it dirty.
        /// </summary>
        private void OnRefreshQuoteDisplayFromProgrammingPoints(RefreshQuoteDisplayFromCustomRegionEventArgs args)
        {
            m_oQuoteControl.UpdateQuoteTabName(m_oQuoteControl.CurrentQuote.QuotationID);
            m_oQuoteControl.DisplayQuote(m_oQuoteControl.CurrentQuote.QuotationID, m_oQuoteControl.MasterControls[m_oQuoteControl.CurrentQuote.QuotationID].CurrentDisplayedTab);
            m_oQuoteControl.CurrentQuote.OnSetQuoteDirty(true, m_oQuoteControl.CurrentQuote);
        }

        /// <summary>
        /// Does the same as the programming-point refresh: keeps the current tab and marks the
        /// quote dirty.
        /// </summary>
        private void OnRefreshQuoteDisplayFromCustomUI(RefreshQuoteDisplayFromCustomRegionEventArgs args)
        {
            m_oQuoteControl.UpdateQuoteTabName(m_oQuoteControl.CurrentQuote.QuotationID);
            m_oQuoteControl.DisplayQuote(m_oQuoteControl.CurrentQuote.QuotationID, m_oQuoteControl.MasterControls[m_oQuoteControl.CurrentQuote.QuotationID].CurrentDisplayedTab);
            m_oQuoteControl.CurrentQuote.OnSetQuoteDirty(true, m_oQuoteControl.CurrentQuote);
        }

        /// <summary>
        /// Runs the suggestion programming point on the quote, loading and locking it first if it
        /// is not open. The lock is released in finally.
        /// </summary>
        private Boolean RunSuggestionTriggeredAction(Guid quoteID, SuggestionInformation suggestionInformation,
            ref string customResult)
        {
            clsQuotation oQuote = null;
            PersonalInfoTag oUserInfo = new PersonalInfoTag();
            oUserInfo.gUserID = AppObject.User.UserID;
            oUserInfo.gMachineID = AppObject.User.MachineID;

            Boolean fClose = false;
            Boolean fIsOpen = m_oCQ.ContainsKey(quoteID);
            Boolean fResult = true;

            try
            {
                if (fIsOpen)
                {
                    oQuote = ((CurrentQuote)m_oCQ[quoteID]).oCurrentOpenQuote;
                }
                else
                {                    
                    //runstandard file open commands to open the quote into a local quote pointer
                    oQuote = new clsQuotation(oUserInfo);
                    if (!oSQO.LoadQuote(quoteID, ref oQuote, true, true, AppObject.AppConfig.ApplicationName, true))
                        return false;
                    // Set only after a successful load, so a quote that is already open is never
                    // unlocked here.
                    fClose = true;
                }

                var parameters = new SuggestionTriggeredActionParameters(AppObject, oQuote);
                parameters.SuggestionInformation = suggestionInformation;
                if (!m_oProgrammingPoints.SuggestionTriggeredAction(parameters))
                {
                    // A failed action does not stop the new-line processing below. It only changes
                    // the return value.
                    fResult = false;
                }
                // AfterNewLineItemForReal fires only when the action created a line item master.
                if (parameters.NewLineItemMasterCreated != null)
                {
                    NewLineItemInfo oNewLineItemInfo = new NewLineItemInfo(AppObject, oQuote);
                    m_oProgrammingPoints.AfterNewLineItemForReal(oNewLineItemInfo);
                }
            }
            finally
            {
                if (fClose)
                    AppObject.DataAccess.UnlockQuote(quoteID, AppObject.DataAccess.UserID);
            }

            return fResult;
        }

        /// <summary>
        /// A callback to the mastercontrol to do any necessary work after the programming points are run.
        /// </summary>
        private void RefreshQuoteAfterProgrammingPoints()
        {
            if (m_oProgrammingPoints.RefreshQuote)
            {
                // Cleared before the redisplay, so the same request does not trigger a second
                // refresh.
                m_oProgrammingPoints.RefreshQuote = false;
                m_oQuoteControl.UpdateQuoteTabName(m_oQuoteControl.CurrentQuote.QuotationID);
                // A null tab is passed here, unlike the custom UI refreshes, which keep the
                // current tab.
                m_oQuoteControl.DisplayQuote(m_oQuoteControl.CurrentQuote.QuotationID, null);

                m_oQuoteControl.CurrentQuote.OnSetQuoteDirty(true, m_oQuoteControl.CurrentQuote);
            }
            
        }
        #endregion

        #region RemoteVendorCallBacks

        /// <summary>
        /// Opens a quote for use by a remote vendor process
        /// </summary>
        /// <param name="QuoteID">quoteID of quote to open</param>
        /// <returns></returns>
        private Boolean LoadQuoteNoUI(Guid QuoteID)
        {
            Boolean foundqt = true;
            clsQuotation qt = new clsQuotation();
            AppObject.RunningRemoteVendorFunction = true;
            try
            {
                // This local instance with pop-ups disabled shadows the form's oSQO, so no dialog
                // appears during a remote call.
                SimpleQuoteOperations oSQO = new SimpleQuoteOperations(AppObject);
                oSQO.DisablePopUps = true;
                if (!oSQO.LoadQuote(QuoteID, ref qt, true, false, "hidden", false))
                {
                    // Set to null so the host is told a null quote closed when the load fails.
                    qt = null;
                    foundqt = false;
                    if (m_oVendorHost != null)
                    {
                        m_oVendorHost.AddMessage(oSQO.LastErrorMessage);
                    }
                }
            }
            catch (Exception ex)
            {
                foundqt = false;
                if (m_oVendorHost != null)
                {
                    m_oVendorHost.AddMessage(ex.Message + Environment.NewLine + ex.Source + Environment.NewLine + ex.StackTrace);
                }
                else
                    throw new Exception(ex.Message + Environment.NewLine + ex.Source + Environment.NewLine + ex.StackTrace);
            }
            finally
            {
                ((DealerVendorProcessList)AppObject.VendorProcessList).StopVendors(false, false);
                if (m_oVendorHost != null)
                {
                    m_oVendorHost.QuoteIsClosed(qt);
                }
                AppObject.RunningRemoteVendorFunction = false;
            }
            return foundqt;
        }


        #endregion

        #region ProgrammingCallBacks
        /// <overloads>
        /// <summary>
        /// Copies a quote
        /// </summary>
        /// </overloads>
        /// <summary>
        /// Copies a quote
        /// </summary>
        /// <param name="gQuoteID">ID of quote to pull up for copy</param>
        /// <returns>ID of new quote</returns>
        public Guid OnCopyQuote(Guid gQuoteID)
        {
            // Null options means the default copy options are used.
            return OnCopyQuote(gQuoteID, null);
        }

        private void OnCopyQuoteFromCustomUI(CopyQuoteFromCustomRegionEventArgs args)
        {
            args.Result = OnCopyQuote(args.OriginalQuoteID, args.Options);
        }

        /// <summary>
        /// Sends a quote from control after a send from PP was triggered
        /// </summary>
        /// <remarks>
        /// To send from an external source, use the overload of the QuoteSend method that takes a QuoteID as its parameter.
        /// </remarks>
        private void OnSendQuoteFromCustomUI(SendQuoteFromCustomRegionEventArgs args)
        {
            // Assumes the options are BaseQuoteProgrammingPointParams. Any other type throws
            // InvalidCastException.
            args.WasSendSuccessful = SendQuote(((BaseQuoteProgrammingPointParams)args.Options).Quote);
        }

        /// <summary>
        /// Copies a quote
        /// </summary>
        /// <param name="gQuoteID">ID of quote to pull up and copy</param>
        /// <param name="Options">Advanced copy options</param>
        /// <returns>ID of new quote</returns>
        /// <remarks>
        /// This method will use the default options for copying, and then overwrite the specified values with those from the <code>options</code> parameter
        /// </remarks>
        private Guid OnCopyQuote(Guid gQuoteID, QuoteCopyOptions Options)
        {
            // Passes false and an empty string as the defaults for the remaining parameters.
            return OnCopyQuote(gQuoteID, Options, false, string.Empty);
        }
        #endregion
    }
}
