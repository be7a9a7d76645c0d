/*
 * Copies a saved or open quote into a new quote, and holds the helpers and project-control
 * handlers that surround that copy. OnCopyQuote takes the source quote either from the open-quote
 * map m_oCQ or by loading it. It then runs checks and programming-point hooks, shows the new-quote
 * workflow and the price-override choice, updates line items, and saves the new quote. It may also
 * copy template child quotes, and it always ends by unlocking, recording timings and stopping
 * vendors. The header helpers share the fields m_oQuoteHeaderControl1 and m_oQuoteHeaderControl2,
 * which each helper creates or refreshes through m_oQuoteBusinessLogic before reading them. The
 * remaining handlers check whether the quote is in m_oCQ first, and most ask the user to confirm.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Threading;
using System.Timers;
using System.Windows.Forms;
using Microsoft.Win32;

using ZALDETIA.AdministrativeUI;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationPrefs;
using TormeVex;
using TormeVex.ZALDETIAArrayList3NameSpace;
using TormeVex.NameValue;
using TormeVex.PerformanceData;
using static TormeVex.PerformanceData.AddPerformanceDataStatic;
using TormeVex.Quotation;
using ZALDETIA.ContactManagement.Convert;
using ZALDETIA.HelperClasses;
using ZALDETIA.CommonUI;
using ZALDETIA.IDataAccess;
using WeltaRia.ApplicationConfiguration;
using WeltaRia.DaltaRix;
using WeltaRia.ApplicationObject;
using WeltaRia.APricingOutputData;
using WeltaRia.CallOldConversion;
using WeltaRia.CallOldConversion.AlloFactory;
using WeltaRia.DealerVendor;
using WeltaRia.DealerVendor.ClassProcess;
using WeltaRia.ExtraPricing;
using WeltaRia.ApplicationPrefs;
using WeltaRia.LocalDataAccess;
using WeltaRia.ProgrammingPoints;
using WeltaRia.SpecialOrder;
using WeltaRia.User;
using WeltaRia.VendorRemoteInterface;
using ZALDETIA.QuoteManagement;
using ZALDETIA.QuoteManagement.CopyQuote;
using ZALDETIA.QuoteManagement.OldVersionDecoder;
using ZALDETIA.ResourceScheduling;
using WeltaRia.RemoteDataAccessSQL;
using WeltaRia.ProgrammingPoints.RemoteDataAccessInterface;
using WeltaRia.ProgrammingPoints.VendorRemoteInterface;
using WeltaRia.AutoloaderApp.AutoLoaderClass;

using ZALDETIA.ContactManagement;
using ZALDETIA.ContactManagement.UIFactory;
using WeltaRia.BraberenResources;
using WeltaRia.ExportManager.Quote.QuoteExcel;
using ZALDETIA.GeneralUI;

namespace WeltaRia.ClientApplication
{
	public partial class Form1 : Form
	{

		#region Base Implementation

        #region Copy Quote 

		//
		// Copy Quote
		//
        private Guid OnCopyQuote(Guid gQuoteID, QuoteCopyOptions Options, bool SkipOpenQuoteCheck, string QuoteName)
		{
            // StartTime marks the start of the whole copy and feeds both timed performance records
            // written in the finally block.
            DateTime StartTime = DateTime.Now;
            // These stay at DateTime.MinValue unless the new-quote workflow runs and sets them
            // through its out parameters.
            DateTime NewQuoteFormStartTime = DateTime.MinValue;
            DateTime NewQuoteFormEndTime = DateTime.MinValue;

            ProgrammingPoints.SaveQuoteInfo oSaveQuoteInfo = null;
            // ownclone is true while this method holds a quote it loaded itself, so the finally
            // block knows to unlock it. loaded is true when the source came from the open-quote
            // map instead of from storage.
            bool ownclone = false;
            bool retstatus = true;
            bool loaded = false;
            
            // This early return happens before the try block, so no unlock, timing record or
            // vendor stop takes place for it.
            if (!SkipOpenQuoteCheck && !CanOpenQuote())
            {
                return (Guid.Empty);
            }
            DialogResult eShowPriceOverrideDialogResult;

            // The tag carries the current user and machine IDs into the source quote object. That
            // object is replaced if the quote is already open, and filled by reference if it is
            // loaded.
            PersonalInfoTag tag = new PersonalInfoTag();
            tag.gUserID = AppObject.User.UserID;
            tag.gMachineID = AppObject.User.MachineID;

			clsQuotation oOldQuote = new clsQuotation(tag);
			clsQuotation oNewQuote = null;
			try
			{
                
                // A fresh CurrentQuote is the default. For an open quote it is replaced by the map
                // entry, and it is later passed by reference to the production-key check.
                CurrentQuote oCurrentAdamQuote = new CurrentQuote();
				if (m_oCQ.ContainsKey(gQuoteID))
				{
					// For an already open quote, the quote control's AcquireDirtyData is called
					// for it and its map entry is reused. The copy then works from the in-memory
					// quote instead of reloading it.
					oOldQuote = m_oCQ[gQuoteID].oCurrentOpenQuote;
					if (oOldQuote != null)
					{
						loaded = true;
                        m_oQuoteControl.AcquireDirtyData(gQuoteID);
						oCurrentAdamQuote = m_oCQ[gQuoteID];
					}
				}
				// The || short-circuits, so LoadQuote runs only when the quote was not found open
				// in m_oCQ. It fills oOldQuote by reference.
				if (loaded || oSQO.LoadQuote(gQuoteID, ref oOldQuote, true, false, AppObject.AppConfig.ApplicationName, true))
				{
					// A quote loaded here belongs to this method. From this point every return
					// path reaches the finally block, which unlocks it while ownclone is still
					// set.
					if (!loaded)
						ownclone = true;
                    
                    DealerVendorProcessList oVendorProcessList = (DealerVendorProcessList)AppObject.VendorProcessList;

                    // Vendors needed by the source quote are started here and stopped again in the
                    // finally block. User security is then reset from the vendors' security.
                    oVendorProcessList.StartNeededVendors(oOldQuote, true, AppObject.NetworkIsAvailable);
					AppObject.User.SetUserSecurity(oVendorProcessList.GetVendorSecurity(AppObject.AppConfig));

                    // Apply brand filtering
                    if (!loaded)
                    {
                        // Brand filtering is applied only to a freshly loaded quote; an open quote
                        // is used as it is.
                        QuoteServiceOrderHelper.ApplyBrandFiltering(AppObject, oOldQuote);
                    }
                    
                    // do copy related stuff
                    retstatus = m_oProgrammingPoints.BeforeQuoteCopy(oOldQuote, AppObject);

                    // A false result from the BeforeQuoteCopy programming point cancels the copy
                    // with Guid.Empty.
                    if (!retstatus)
                    {
                        return Guid.Empty;
                    }

                    //CheckForPKDownloadRequired before copying
                    bool bAdamChangedQuoteData = false;

                    // We may change some data, however we do not want to go
                    // through the whole copy process yet
                    if (!CheckForPKDownloadRequired(
                        oOldQuote,
                        true/*Use same Quote for check. This way the quote will contain potentially new production keys*/,
                        ref oCurrentAdamQuote,
                        ref bAdamChangedQuoteData,
                        false/*Assume items have been validated*/,
                        false/*No need to autoload since new items will be added immediately after*/) )
                    {
                        // A failed production-key download check ends the copy.
                        // bAdamChangedQuoteData records whether the check changed the source
                        // quote's data.
                        return Guid.Empty;
                    }

                    // Check for non existent PKs just by verifying if we have the current PK version
                    // for this quote.
                    if (!VerifyLatestPKVersion(oOldQuote, false/*Quote not in memory*/))
                    {
                        // A missing or outdated production-key version also ends the copy.
                        return Guid.Empty;
                    }

                    // Check active vendor quotes after PK has been downloaded or updated. This is important when
                    // a PK does not exists. If we do the check before the PK already downloaded we may
                    // get the inconsistency that the PK was downloaded but user does not know it.
                    string sErrorMsg = CopyQuoteHelper.QuoteCanBeCopiedReactive(oOldQuote, AppObject,
                        bAdamChangedQuoteData   /*To report wrong PK only if data has been modified*/ );

                    // A non-null message means the quote cannot be copied. It is shown with the
                    // copy toolbar button's text as the caption.
                    if (sErrorMsg != null)
                    {
                        ZALDETIABox.Show(sErrorMsg, toolBarButtonCopyQuote.Text);
                        return Guid.Empty;   
                    }

                    // Both special-order flags are decided from the source quote before cloning.
                    // They are passed to the processing after the new-quote form and after the
                    // line update.
                    bool removeSpecialOrderApproval = SpecialOrderShared.RemoveSpecialOrderApprovalOnCopy(oOldQuote, AppObject);
                    bool resetSpecialOrderBOM = SpecialOrderShared.ResetSpecialOrderBOMOnCopy(oOldQuote.HasSpecialOrderLines(), AppObject);
      
					// The wait cursor covers the cloning and the new-quote workflow. It is set
					// back to the default once the before-update programming point has run.
					Cursor.Current = Cursors.WaitCursor;
                    
                    // The clone is made before the new-quote form and handed to the workflow by
                    // reference, so the workflow may replace it.
                    oNewQuote = CopyQuoteHelper.CreateCloneBeforeNewQuoteForm(oOldQuote, AppObject, Options);
                    bool bUseLatestPK = loaded;
                    // The application's default quote name is used unless a non-empty QuoteName
                    // was passed in.
                    string newQuoteName = AppObject.AppConfig.DefaultQuoteName;
                    if (!string.IsNullOrEmpty(QuoteName))
                    {
                        newQuoteName = QuoteName;
                    }
                    
                    // The workflow returns false when the user cancels the new-quote form. It also
                    // sets the form timing values, bUseLatestPK and useExactComponentMasters
                    // through out parameters.
                    if (Current_RunNewQuoteWorkflow(oOldQuote.ProjectName, newQuoteName, ref oNewQuote, oOldQuote, out NewQuoteFormStartTime, out NewQuoteFormEndTime, out bUseLatestPK, out bool useExactComponentMasters, false))
					{
                        CopyQuoteHelper.ProcessCopyAfterNewQuoteForm(
                            oOldQuote,
                            oNewQuote,
                            AppObject,
                            removeSpecialOrderApproval,
                            resetSpecialOrderBOM,
                            useExactComponentMasters,
                            m_oProgrammingPoints);

                        // When the client was changed in the new-quote form and client preferences
                        // are enabled, the new quote is run through the client-change preference
                        // check.
                        if (oNewQuote.ClientID != oOldQuote.ClientID && AppObject.AppConfig.UseClientPreferences)
                        {
                            ChangeClientNewPreferences.ChangeClientAndCheckPreferences(AppObject, ref oNewQuote);
                        }
                        
                        // call preferences programming point before update parameters
                        // Even if QuoteDetailOnly is set this is still applicable
                        ProgrammingPoints.DuringCopyQuoteBeforeUpdateParameters oDuringCopyQuoteBeforeUpdateParameters =
                            new ProgrammingPoints.DuringCopyQuoteBeforeUpdateParameters(oNewQuote,
                                                                                        oOldQuote,
                                                                                        AppObject);
                        // This programming point's results decide three things later on: whether
                        // the production-key update is skipped, whether the latest key is used,
                        // and whether the price-override form is hidden.
                        ProgrammingPoints.DuringCopyQuoteBeforeUpdateResults oDuringCopyQuoteBeforeUpdateResults =
                            m_oProgrammingPoints.DuringCopyQuoteBeforeUpdateWithOutput(
                                oDuringCopyQuoteBeforeUpdateParameters);
                        // get skip update pk from results
                        var skipUpdatePk = oDuringCopyQuoteBeforeUpdateResults.SkipUpdatePK;

                        // A null UseLatestPK in the results keeps the value the workflow returned.
                        // For example, null with a workflow value of true stays true.
                        bUseLatestPK = oDuringCopyQuoteBeforeUpdateResults.UseLatestPK ?? bUseLatestPK;

						Cursor.Current = Cursors.Default;
                        // The result starts as OK, so a hidden price-override form lets the copy
                        // go on with both keep-override flags false.
                        eShowPriceOverrideDialogResult = DialogResult.OK;
                        bool bKeepOverridePricingQuote = false;
                        bool bKeepOverridePricingLine = false;
						// Have to call child forms for pricing override since this is a copy and is only
                        //   a preference for the screens toggle
                        if (oDuringCopyQuoteBeforeUpdateResults.HidePriceOverrideForm)
                        {
                            bKeepOverridePricingQuote = false;
                            bKeepOverridePricingLine = false;
                        }
                        else
                        {
                            // Price override with history is allowed when the user holds either of
                            // the two edit-price security rights.
                            bool priceOverrideWithHistory = AppObject.User.ValidateSecurity("EditDlrPrice") ||
                                                            AppObject.User.ValidateSecurity("EditCustomPriceMods");
                            // The form's dialog result decides whether the copy goes on. It also
                            // sets whether quote-level and line-level override prices are kept.
                            eShowPriceOverrideDialogResult = FormPriceOverRide.DetermineIfKeepOverridePricesQuote(oNewQuote,
																 this.AppObject.User.ApplicationPreferences,
                                                                 AppObject.AppConfig,
                                                                 priceOverrideWithHistory,
																 this,
																 false, // copy would not be an upgrade
																 false,
                                                                 out bKeepOverridePricingQuote,
                                                                 out bKeepOverridePricingLine);

                            // call Programming point prior to update line items
                            var duringCopyQuoteDuringPriceOverrideParameters =
                                new DuringCopyQuoteAfterPriceOverrideParameters(AppObject,
                                                                                oOldQuote,
                                                                                oNewQuote,
                                                                                bKeepOverridePricingQuote,
                                                                                bKeepOverridePricingLine,
                                                                                skipUpdatePk);
                            // get skip update pk from results
                            skipUpdatePk = m_oProgrammingPoints.DuringCopyQuoteAfterPriceOverrideForm(
                                duringCopyQuoteDuringPriceOverrideParameters).SkipUpdatePK;
                        }
						// Any result other than OK from the price-override form turns into No
						// below, which stops the save.
						if (eShowPriceOverrideDialogResult == DialogResult.OK)
                        {
                            // Update quote security based on quote values.
                            //   Was not being done for copy.
                            UpdateUserSecurityWithQuoteHeaderSettings(oNewQuote, true);
                            
                            // If Override Price is checked in the header we need to update security for the control prior to the update line item calls
                            UpdateQuoteHeaderForCopy(oNewQuote);

                            // When the production-key update is skipped, the result stays OK and
                            // line items are not updated.
                            if (!skipUpdatePk)
                            {
                                bool quoteHasOpenOrder = false;
                                // Call the programming point before updating the PK
                                var args =
                                    new BeforeAndAfterQuoteUpdatePKInfo(AppObject,
                                        oNewQuote, oOldQuote, bKeepOverridePricingQuote, quoteHasOpenOrder);
                                // The BeforeQuoteUpdatePK programming point can veto the update,
                                // and a veto gives No, so the copy is not saved. It can also ask
                                // for the quote header to be refreshed again through
                                // args.UpdateQuoteHeader.
                                if (m_oProgrammingPoints.BeforeQuoteUpdatePK(args))
                                {
                                    if (args.UpdateQuoteHeader)
                                    {
                                        UpdateQuoteHeaderForCopy(oNewQuote);
                                    }

                                    // Old data is kept on parameter change when the latest key is
                                    // used or when the key check changed the source data. For
                                    // example, false and true gives true. The same value is passed
                                    // for both keep-old-data parameters.
                                    var keepOldParadigmDataOnParameterChange = bUseLatestPK || bAdamChangedQuoteData;

                                    // The new quote is treated as read-only when the source is
                                    // read-only or inactive.
                                    var newQuoteIsReadOnly = oOldQuote.ReadOnly ||
                                             oOldQuote.Status == QuoteStatus.Inactive;

                                    // Line items are updated with the invariant culture's LCID as
                                    // the language and the current culture's LCID as the last
                                    // argument. The returned dialog result replaces the current
                                    // one.
                                    eShowPriceOverrideDialogResult = PerformUpdateLineItems(
                                        oNewQuote, bKeepOverridePricingQuote, oNewQuote.GetSpecialHeaderDataBool("ScreensRequired"),
                                        bKeepOverridePricingLine, keepOldParadigmDataOnParameterChange, keepOldParadigmDataOnParameterChange,
                                        keepContConfigs: true,
                                        copying:false, 
                                        toBeDeletedItems: null,
                                        language: CultureInfo.InvariantCulture.LCID,
                                        updatePKDuringCopy: true,
                                        isNewReadOnlyQuote : newQuoteIsReadOnly,
                                        CultureInfo.CurrentCulture.LCID);
                                }
                                else
                                {
                                    eShowPriceOverrideDialogResult = DialogResult.No;
                                }
                            }
                            else
                                eShowPriceOverrideDialogResult = DialogResult.OK;
                        }
                        else
                            eShowPriceOverrideDialogResult = DialogResult.No;  // meaning from Cancel on priceoverride form.
                        
						// The AfterQuoteUpdatePK programming point can still turn an OK result
						// into No, which discards the copy.
						if (eShowPriceOverrideDialogResult == DialogResult.OK)
						{
                            // Call the programming point after updating the PK
                            if (m_oProgrammingPoints.AfterQuoteUpdatePK(new BeforeAndAfterQuoteUpdatePKInfo(AppObject, oNewQuote, bKeepOverridePricingQuote)) == false)
                                eShowPriceOverrideDialogResult = DialogResult.No;
						}
						if (eShowPriceOverrideDialogResult == DialogResult.OK)
						{
                            // The header is updated again only when the new quote has header XML.
                            if (oNewQuote.QuoteHeader.QuoteHeaderXML != null)
							    UpdateQuoteHeaderForCopy(oNewQuote);
                            if (retstatus) // reset only if no error
                            {
                                // The extra-pricing processor comes from the source quote, and the
                                // customer discount comes from the new quote's header control. The
                                // discount is -1 when no header control could be created.
                                ExtraPricing.AExtraPricing oExtraPricingProcessor = GetExtraPricingProcessor(oOldQuote);
                                float fCustomerDiscount = this.GetCustomerDiscount(oNewQuote);
                                // The result of ProcessCopyAfterUpdateLines replaces retstatus, so
                                // a false result also stops the save below.
                                retstatus = CopyQuoteHelper.ProcessCopyAfterUpdateLines(
                                    oOldQuote, 
                                    oNewQuote, 
                                    AppObject,
                                    m_oProgrammingPoints,
                                    oExtraPricingProcessor,
                                    fCustomerDiscount,
                                    removeSpecialOrderApproval,
                                    resetSpecialOrderBOM,
                                    bKeepOverridePricingQuote);      
                            }
		
                            // A BeforeQuoteSave that refuses leaves the copy unsaved.
                            retstatus = retstatus && m_oProgrammingPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(AppObject, oNewQuote));
                            if (retstatus) // reset only if no error
                            {
							    // Dealer vendor quotes are copied to the new quote before it is
							    // saved.
							    CopyDealerVendorQuotes(oNewQuote, true);

                                // For a manufacturer user, the new quote takes the server time as
                                // its last server update when remote SQL access exists, and it is
                                // marked open for recent quotes.
                                if (AppObject.User.Manufacturer)
                                {
                                    if (AppObject.RemoteDataAccessSQL != null)
                                    {
                                        oNewQuote.LastServerUpdate = AppObject.RemoteDataAccessSQL.GetServerTime();
                                    }

                                    AppObject.LocalDataAccess.SetManufacturerOpenForRecentQuotes(oNewQuote.QuotationID, AppObject.User.UserID);                                    
                                }
                                // The save info is created before the BeforeQuoteSaveEvent
                                // programming point runs. Its TemporarySave value, read after the
                                // event, is passed to SaveQuote.
                                oSaveQuoteInfo = new ProgrammingPoints.SaveQuoteInfo(AppObject, oNewQuote, false);

                                // Fire "Before Quote Save Event" PP
                                m_oProgrammingPoints.BeforeQuoteSaveEvent(oSaveQuoteInfo);

                                //save created new quote as oparadigm data records only
                                oSQO.SaveQuote(oNewQuote, true, true, false, oSaveQuoteInfo.TemporarySave);
                                

                                // copy template options...
                                if (oOldQuote.Status == QuoteStatus.Open
                                    && oOldQuote.ChildQuotes != null
                                    && AppObject.AppConfig.UseQuoteTemplates
                                    && AppObject.User.ValidateSecurity("CanCreateTemplates"))
                                {
                                    // see if old quote has any childtemplates
                                    foreach (QuoteRelationShip qrs in oOldQuote.ChildQuotes)
                                    {
                                        // Only the first template child is handled, because both
                                        // paths inside this block end with break.
                                        if (qrs.ChildType == ChildQuoteTypes.Template)
                                        {
                                            string sQuoteTemplateSingular = AppObject.AppConfig.SystemNameTemplateSingular;

                                            DialogResult DR;
                                            // When the source quote is itself a template, no
                                            // prompt is shown and Ignore lets the template options
                                            // be copied. Otherwise the user is asked with a Yes/No
                                            // box.
                                            if (oOldQuote.ChildType == ChildQuoteTypes.Template)
                                            {
                                                DR = DialogResult.Ignore;
                                            }
                                            else
                                            {
                                                DR = ZALDETIABox.Show(Strings.WouldYouLikeToCopyAll+ sQuoteTemplateSingular + Strings.OptionsAndCreateANew + sQuoteTemplateSingular + "?", Strings.Copy + sQuoteTemplateSingular, MessageBoxButtons.YesNo);
                                            }
                                            if (DR == DialogResult.Yes)
                                            {
                                                // Offline, no template can be created. The result
                                                // becomes Ignore, so the template options are still
                                                // copied without a new template.
                                                if (!AppObject.NetworkIsAvailable)
                                                {
                                                    ZALDETIABox.Show(Strings.YouAreUnableToCreateAQuoteTemplateWhileWorkingOffline, Strings.Error);
                                                    DR = DialogResult.Ignore;
                                                }
                                                else
                                                {
                                                    // The new template record points at the new quote
                                                    // and its client. Its active state comes from the
                                                    // application configuration, and the dialog's result
                                                    // replaces DR.
                                                    FormCreateTemplate oTemp = new FormCreateTemplate();
                                                    clsTemplate oTemplate = new clsTemplate();
                                                    oTemplate.QuoteID = oNewQuote.QuotationID;
                                                    oTemplate.ClientID = oNewQuote.ClientID;
                                                    oTemplate.Active = AppObject.AppConfig.DefaultNewQuoteTemplatesToActive;
                                                    oTemp.Initialize(AppObject, oTemplate, oNewQuote);
                                                    DR = oTemp.ShowDialog(this);
                                                }
                                            }

                                            // The options are copied on OK or Ignore. Answering No
                                            // to the prompt, or cancelling the create-template
                                            // dialog, stops here without copying them.
                                            if (DR != DialogResult.OK && DR != DialogResult.Ignore)
                                            {
                                                break;  // Copy quote at cancel of Create Template.
                                            }

                                            // copy template options...
                                            oNewQuote.Status = QuoteStatus.Open;
                                            // The new quote is set to Open before its template
                                            // children are copied.
                                            CopyTemplateOptions(oOldQuote, oNewQuote);

                                            break;
                                        }
                                    }
                                }
                            }
                                            
                            // The controls are refreshed for the source quote ID, not the new one.
                            m_oQuoteControl.UpdateControls(gQuoteID);
                            
							// A source quote loaded by this method is unlocked here, and ownclone
							// is cleared so the finally block does not unlock it a second time.
							if (loaded == false)
							{
								ownclone = false;
								AppObject.DataAccess.UnlockQuote(gQuoteID, AppObject.DataAccess.UserID);                                
							}

                            // Only a manufacturer's copy that saved without error is added to the
                            // project control's recent quotes.
                            if (fIsManufacturer & retstatus)  // do not process if error occurred
                            {
								ArrayList alQuotes = new ArrayList();
								alQuotes.Add(oNewQuote.QuotationID);
								projectControl1.AddRecentQuotes(alQuotes);
							}
                            
							projectControl1.UpdateQuote(oNewQuote.QuotationID);
                            
						}
						else // Quote will not be saved to DB
						{
							// A save that was vetoed or cancelled leaves no new quote. oNewQuote
							// is null, and the method returns Guid.Empty below.
							retstatus = false;
							oNewQuote = null;
						}
					}
					else // Cancel on New Quote form
					{
                        // The user cancelled the new-quote form.
                        retstatus = false;
						oNewQuote = null;
					}

				}// end if
				else // Could not load quote for some reason.
				{
                    // The source quote was not open and could not be loaded.
                    retstatus = false;
					oNewQuote = null;
				}


                // The new quote is opened, and its ID returned, only in non-vendor mode and when
                // it has no dealer vendors. Any other case returns Guid.Empty, even when the quote
                // was saved above.
                if (retstatus && oNewQuote != null && !AppObject.VendorMode && oNewQuote.DealerVendors.Count == 0)
                {
                    // The after-save programming points run once the new quote has been opened.
                    Current_OpenQuote(oNewQuote.QuotationID,
                        false, AppObject.User.ApplicationPreferences.DefaultStartTab, true,
                        true, false, SkipOpenQuoteCheck, false, string.Empty, false);

                    m_oProgrammingPoints.AfterQuoteSaveEvent(oSaveQuoteInfo);
                    m_oProgrammingPoints.AfterQuoteSave(oNewQuote, AppObject);

                    // One performance record is written for each line item that has installation
                    // charges, tagged with that line item master's brand.
                    foreach (clsLineItemMaster oLIM in oNewQuote.LineItemMasters)
                    {
                        foreach (clsLineItem oLI in oLIM)
                        {
                            if (oLI.InstallationCharges.Count > 0)
                            {
                                AddPerformanceDataObject.InsertPerformanceRecordOperationTotals
                    (OperationType.WebCreateNewQuote,
                    true, unchecked((ConfiguratorTypes)(-1)), null, false, "", oLIM.BrandID);
                            }
                        }
                    }
					return oNewQuote.QuotationID;
                }
				else
				{
					return Guid.Empty;
				}
			}
			catch (Exception oErr)
			{
                // Any exception is rethrown as a new Exception whose message holds the original
                // message, source and stack trace text on separate lines.
                throw new Exception(oErr.Message + Environment.NewLine + oErr.Source
                    + Environment.NewLine + oErr.StackTrace);
			}
            finally
            {
                // ownclone is still true here only when this method loaded the source quote and
                // did not reach the unlock on the success path.
                if (ownclone)
                {
                    AppObject.DataAccess.UnlockQuote(gQuoteID, AppObject.DataAccess.UserID);
                }

                // When the new-quote form never ran, both times are MinValue and the result is 0.
                int endms = (int)(NewQuoteFormEndTime - NewQuoteFormStartTime).TotalMilliseconds;
                // The form-display record starts StartTime plus the form's duration. For example,
                // a form shown from 10:00:01.000 to 10:00:03.500 gives 2500, so the record starts
                // 2.5 seconds after StartTime.
                AppObject.InsertPerformanceRecordTimed(StartTime.AddMilliseconds(endms),
                    DateTime.Now, TimedInfoOperation.QuoteFormDisplayRefresh, 
                    true, unchecked((ConfiguratorTypes)(-1)));
                // Both the whole copy duration and an operation total are recorded on every exit
                // through the try block, including errors.
                AppObject.InsertPerformanceRecordTimed(StartTime, DateTime.Now, TimedInfoOperation.CopyAndSaveQuote, true, unchecked((ConfiguratorTypes)(-1)));
                AppObject.InsertPerformanceRecordOperationTotals(OperationType.WebCopyQuote,
                                    true, unchecked((ConfiguratorTypes)(-1)), null, false, "");

				// Vendors started for the source quote are stopped on every exit through the try
				// block.
				DealerVendorProcessList oVendorProcessList = (DealerVendorProcessList)AppObject.VendorProcessList;
				oVendorProcessList.StopVendors(true, false);

                // When hosted for a remote vendor call, the host is told the quote is closed, the
                // running flag is cleared and the form is hidden. oNewQuote is null here whenever
                // the copy did not complete.
                if (m_oVendorHost != null)   // The remote Vendor Call does not call openquote 
                {
                    m_oVendorHost.QuoteIsClosed(oNewQuote);
                    AppObject.RunningRemoteVendorFunction = false;
                    this.HideMe();
                }
            }
		}
        /// <summary>
        /// The pricing processor and the customer discount both come from the source quote, and the
        /// helper applies them to the target quote.
        /// </summary>
        private void CopyExtraPricingData(clsQuotation SourceQuote, clsQuotation TargetQuote, bool SourceQuoteIsOpen)
        {
            ExtraPricing.AExtraPricing oExtraPricingProcessor = GetExtraPricingProcessor(SourceQuote);
            float fCustomerDiscount = this.GetCustomerDiscount(SourceQuote);

            CopyQuoteHelper.CopyExtraPricingData(TargetQuote, AppObject, m_oProgrammingPoints, oExtraPricingProcessor, fCustomerDiscount);  
        }

        /// <summary>
        /// An open quote uses the extra-pricing processor held by the quote control. Otherwise a
        /// new processor is created and attached to the quote. The result can be null when none is
        /// created.
        /// </summary>
        private ExtraPricing.AExtraPricing GetExtraPricingProcessor(clsQuotation quote)  
		{
            ExtraPricing.AExtraPricing oExtraPricingProcessor;
            
            if (m_oCQ.ContainsKey(quote.QuotationID))
            {
                oExtraPricingProcessor = m_oQuoteControl.GetExtraPricing(quote.QuotationID);
            }
            else
            {
                oExtraPricingProcessor = AExtraPricing.CreateExtraPricingClass(AppObject);
                if (oExtraPricingProcessor != null)
                {
                    oExtraPricingProcessor.Quote = quote;
                }
            }
            return oExtraPricingProcessor;
		}
        
        private void CopyTemplateOptions(clsQuotation oParentQuote, clsQuotation oCopyQuote)
        {
            // Each template child that is not filtered out is copied, loaded and linked to the
            // copy in turn.
            foreach (QuoteRelationShip qrs in oParentQuote.ChildQuotes)
            {
                if (qrs.ChildType == ChildQuoteTypes.Template && qrs.Status != QuoteStatus.FilteredOut)
                {
                    // The child template is copied through the OnCopyQuote overload that takes
                    // only its ID.
                    Guid CopiedContractID = OnCopyQuote(qrs.ChildID);
                    if (Guid.Empty.Equals(CopiedContractID))
                    {
                        // Cancel Pressed or ERROR
                    }
                    else
                    {
                        clsQuotation oOldTemplate = new clsQuotation();
                        clsQuotation oNewTemplate = new clsQuotation();
                        // Both the old and the copied template must load before the contract
                        // template data is copied. If either load fails, that child is skipped.
                        if (oSQO.LoadQuote(qrs.ChildID, ref oOldTemplate, true, false, AppObject.AppConfig.ApplicationName, false))
                        {
                            if (oSQO.LoadQuote(CopiedContractID, ref oNewTemplate, true, false, AppObject.AppConfig.ApplicationName, false))
                            {
                                // The contract-template copy result is passed to the
                                // before-template-option-save step. The new template is then saved
                                // as a child of the copied quote.
                                QuoteServiceOrderHelper.BeforeTemplateOptionSave(CopyQuoteHelper.CopyContractTemplate(oParentQuote, oCopyQuote, oOldTemplate, oNewTemplate, AppObject, m_oProgrammingPoints), m_oProgrammingPoints);

                                //Need to reset things using oNewContracty which should be actively proceesed now
                                SaveChildQuote(oCopyQuote, oNewTemplate, true);

                                // Both templates are unlocked after the child save.
                                AppObject.DataAccess.UnlockQuote(oOldTemplate.QuotationID, AppObject.DataAccess.UserID);
                                AppObject.DataAccess.UnlockQuote(oNewTemplate.QuotationID, AppObject.DataAccess.UserID);
                            }
                         }
                     }
                 }
             }
         }

        #endregion

        #region Other

        private void UpdateQuotePricing(clsQuotation oQuote)
        {
            // The customer discount is read from the quote's header control before pricing is
            // updated.
            PricingHelper.UpdateQuotePricing(oQuote, this.GetCustomerDiscount(oQuote), AppObject, m_oProgrammingPoints);             
        }
 
        /// <summary>
        /// The two background header controls are disposed only when the second one holds this
        /// quote. Both fields are then set to null so the header helpers create them again.
        /// </summary>
        private void DisposeBackgroundQuoteControls(Guid quoteID)
        {
            // make sure header already set, since background qoute control 2 casing exceptions when copying/updating
            if (m_oQuoteHeaderControl2 != null && m_oQuoteHeaderControl2.Quote != null &&
                m_oQuoteHeaderControl2.Quote.QuotationID == quoteID)
            {
                if (m_oQuoteHeaderControl1 != null)
                {
                    m_oQuoteHeaderControl1.Dispose();
                    m_oQuoteHeaderControl1 = null;
                }
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.Dispose();
                    m_oQuoteHeaderControl2 = null;
                    // Layout runs again after the second header control is disposed.
                    this.PerformLayout();
                }
            }
        }


		#region Client Discount

		private float GetCustomerDiscount(clsQuotation oQuote)
		{
			// The result stays -1 when the header control could not be created.
			float fCustomerDiscount = -1;
            // Creating or updating the shared header controls is a side effect of reading the
            // discount, with ForCopy false.
            m_oQuoteBusinessLogic.CreateAndUpdateQuoteHeaderControl(oQuote, false, ref m_oQuoteHeaderControl1, 
                ref m_oQuoteHeaderControl2, m_oQuoteControl, AppObject, m_oProgrammingPoints, this.ContactsObject, this);
			if (m_oQuoteHeaderControl1 != null)
			{
				fCustomerDiscount = m_oQuoteHeaderControl1.CustomerDiscount; 
			}

            return fCustomerDiscount;
		}
		#endregion

		#region QuoteHeader

		private void UpdateQuoteHeaderForCopy(clsQuotation oQuote)
		{
            // With ForCopy true, the shared header controls are created or refreshed. The second
            // control gets the quote and the user's client count before the first control applies
            // its copy update.
            m_oQuoteBusinessLogic.CreateAndUpdateQuoteHeaderControl(oQuote, true, 
                ref m_oQuoteHeaderControl1, ref m_oQuoteHeaderControl2, 
                m_oQuoteControl, AppObject, m_oProgrammingPoints, this.ContactsObject, this);
            if (m_oQuoteHeaderControl1 != null)
            {
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.UpdateQuoteHeader(oQuote, oDataAccess.GetClientsForUserCount(AppObject.User.UserID, AppObject.User.Manufacturer));
                }
                m_oQuoteHeaderControl1.UpdateQuoteForCopy();
                // Dirty data is then collected from both controls, the second only when it exists.
                m_oQuoteHeaderControl1.AcquireDirtyData();
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.AcquireDirtyData();
                }
            }
		}


        private void UpdateUserSecurityWithQuoteHeaderSettings(clsQuotation oQuote, bool ForCopy)
        {
            // A quote open in a master control uses that control's application object, and any
            // other quote uses the form's AppObject. The chosen user's configurator security XML
            // is reset from the quote's client.
            clsApplicationObject curAppObj = AppObject;
            if (m_oQuoteControl.MasterControls.ContainsKey(oQuote.QuotationID))
            {
                curAppObj = m_oQuoteControl.MasterControls[oQuote.QuotationID].AppObject;
            }
            curAppObj.User.ConfiguratorSecurityXML = oDataAccess.GetUserClientSecurity(oQuote.ClientID);

            this.m_oQuoteBusinessLogic.CreateAndUpdateQuoteHeaderControl(oQuote, ForCopy, ref m_oQuoteHeaderControl1, ref m_oQuoteHeaderControl2, m_oQuoteControl, AppObject, m_oProgrammingPoints, this.ContactsObject, this);
            if (m_oQuoteHeaderControl1 != null)
            {
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.UpdateQuoteHeader(oQuote, oDataAccess.GetClientsForUserCount(AppObject.User.UserID, AppObject.User.Manufacturer));
                }
                // Each configurator name and value in the first header control updates the chosen
                // user's security for that configurator.
                foreach (clsNameValue oNameValue in m_oQuoteHeaderControl1.ConfiguratorValues)
                {
                    curAppObj.User.UpdateUserSecurityForConfigurator(oNameValue.Name, oNameValue.Value);
                }
                m_oQuoteHeaderControl1.AcquireDirtyData();
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.AcquireDirtyData();
                }
            }
        }

		private void UpdateQuoteHeaderForPK(clsQuotation oQuote)
		{
            // This follows the same header refresh as the copy path, but with ForCopy false, and
            // the first control applies its production-key update instead of its copy update.
            this.m_oQuoteBusinessLogic.CreateAndUpdateQuoteHeaderControl(oQuote, false, ref m_oQuoteHeaderControl1, ref m_oQuoteHeaderControl2, m_oQuoteControl, AppObject, m_oProgrammingPoints, this.ContactsObject, this);
            if (m_oQuoteHeaderControl1 != null)
            {
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.UpdateQuoteHeader(oQuote, oDataAccess.GetClientsForUserCount(AppObject.User.UserID, AppObject.User.Manufacturer));
                }
                m_oQuoteHeaderControl1.UpdateQuoteForPK();
                m_oQuoteHeaderControl1.AcquireDirtyData();
                if (m_oQuoteHeaderControl2 != null)
                {
                    m_oQuoteHeaderControl2.AcquireDirtyData();
                }

            }
		}

		#endregion
        #endregion
        #region Star/View/Set Behavior
        /// <summary>
        /// Handle view xml from project control.
        /// </summary>
        /// <param name="gQuoteID">
        /// Quote ID
        /// </param>
        public void OnViewQuoteXML(Guid gQuoteID)
        {
            // Only a quote in the open-quote map can be viewed. Its serialization is shown in a
            // message form.
            if (m_oCQ.ContainsKey(gQuoteID))
            {
                FormViewMessage oFMV = new FormViewMessage(m_oCQ[gQuoteID].oCurrentOpenQuote.GetSerialization(null, true));

                oFMV.ShowDialog(this);
            }
            else
                ZALDETIABox.Show(Strings.CanOnlyViewXMLForCurrentOpenQuote, Strings.Error);
        }
        /// <summary>
        /// Set the Last Update time to minvalue to Force update.
        /// </summary>
        /// <param name="gQuoteID">
        /// QuoteID
        /// </param>
        public void OnResetQuoteLastUpdate(Guid gQuoteID)
        {
            // An open quote is refused. Otherwise the user confirms a message built with the lock
            // details, and the server's last update time is set to DateTime.MinValue.
            if (m_oCQ.ContainsKey(gQuoteID))
            {
                ZALDETIABox.Show(Strings.ThisQuoteIsCurrentlyOpen, Strings.ResetLastUpdate, MessageBoxButtons.OK);
            }
            else
            {
                if (ZALDETIABox.Show(CreateUnlockWarningMessage(gQuoteID, true), Strings.ResetLastUpdate,
                    MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    AppObject.RemoteDataAccessSQL.SetLastUpdateTime(gQuoteID, DateTime.MinValue,true,"Reset ServerLastUpdate");
                    ZALDETIABox.Show(Strings.LastServerUpdateTimestampHasBeenReset, Strings.ResetLastUpdate);
                } 
            }
        }

		/// <summary>
		/// This method is called from ProjectControl
		/// </summary>
		/// <param name="gQuoteID"></param>
		public void OnRenameProject(Guid gQuoteID, string NewName)
		{
            // Renaming is allowed only for a quote open in m_oCQ. The quote must not be read-only
            // without the ModifyReadOnlyQuotes right, and it must not be inactive.
            if (m_oCQ.ContainsKey(gQuoteID))
            {
                CurrentQuote currentQuote = m_oCQ[gQuoteID];
                if (!(currentQuote.oCurrentOpenQuote.ReadOnly && !AppObject.User.ValidateSecurity("ModifyReadOnlyQuotes"))
                    && currentQuote.oCurrentOpenQuote.Status != QuoteStatus.Inactive)
                {
                    // The entry is written back to the map and the form is updated with the
                    // renamed quote.
                    currentQuote.oCurrentOpenQuote.ProjectName = NewName;
                    m_oCQ[gQuoteID] = currentQuote;
                    Form_UpdateTheWorld(currentQuote.oCurrentOpenQuote);
                }
            }
		}
        /// <summary>
        /// Handle Reset Lock from project control.
        /// </summary>
        /// <param name="gQuoteID">
        /// Quoteid to unlock.
        /// </param>
        public void OnResetQuoteLock(Guid gQuoteID)
        {
            // An open quote cannot be unlocked from here.
            if (m_oCQ.ContainsKey(gQuoteID))
            {
                ZALDETIABox.Show(Strings.ThisQuoteIsCurrentlyOpen, Strings.ResetLock, MessageBoxButtons.OK);
            }
            else
            {
                QuoteLimitedInfo quoteinfo = AppObject.DataAccess.GetQuoteLimitedInfo(gQuoteID,false);
                // Any status whose text starts with "pending", in any letter case, blocks the
                // unlock.
                if (quoteinfo.Status.ToString().ToLower().StartsWith("pending"))
                {
                    ZALDETIABox.Show(Strings.ThisQuoteIsCurrently + quoteinfo.Status.ToString() + Strings.AndCannotBeUnlocked, Strings.ResetLock, MessageBoxButtons.OK);
                }
                else
                {
                    if (ZALDETIABox.Show(CreateUnlockWarningMessage(gQuoteID, false), Strings.ResetLock,
                                MessageBoxButtons.YesNo) == DialogResult.Yes)
                    {
                        // The unlock is forced only after the user answers Yes to the warning.
                        AppObject.RemoteDataAccessSQL.ForceUnlockQuote(gQuoteID,true);
                        ZALDETIABox.Show(Strings.QuoteHasBeenUnlocked, Strings.ResetLock);
                    }
                }
            }
        }

        /// <summary>
        /// The message lists the lock holder and lock time when they can be read, and then two
        /// closing lines for either a timestamp reset or an unlock.
        /// </summary>
        private string CreateUnlockWarningMessage(Guid quotationID, bool bResetTimeStamp)
        {
            StringBuilder oSB = new StringBuilder();
            string sEditUser = "";
            DateTime dLockTime= new DateTime();
            try
            {
                // If the lock lookup throws, the error is swallowed and the lines not yet added
                // are left out. For example, a failure in GetLockTime keeps only the editor line.
                sEditUser = AppObject.DataAccess.GetLockUserName(quotationID);
                oSB.AppendLine(string.Format(Strings.QuoteEditedByMsg, sEditUser));
                dLockTime = AppObject.DataAccess.GetLockTime(quotationID);
                oSB.AppendLine(string.Format(Strings.QuoteLockedTimeMsg, dLockTime.ToString()));
            }
            catch
            { 
                // just don't show the user and lock time.
            }

            if (bResetTimeStamp)
            {
                oSB.AppendLine(Strings.IfYouResetTheLastUpdateTimeStampOutOfDateMessage);
                oSB.AppendLine(Strings.DoYouWantToResetTheLastUpdatetimeStampMessage);
            }
            else
            {
                oSB.AppendLine(Strings.IfYouUnlockAQuoteChangesCouldBeLostMessage);
                oSB.AppendLine(Strings.DoYouWantToUnlockThisQuoteMessage);
            }

            return oSB.ToString();
        }

        private void menuItemSetBraberenPassword_Click(object sender, EventArgs e)
        {           
            // Each menu handler opens its own modal dialog, owned by this form.
            FormSetLocalDBPwd oFormSetLocalDBPwd = new FormSetLocalDBPwd(this.AppObject, this.Icon);
            oFormSetLocalDBPwd.ShowDialog(this);
        }
        private void menuItemBraberenViews_Click(object sender, EventArgs e)
        {
            ManageBraberenViews frmViews = new ManageBraberenViews(this.Icon, this.AppObject);
            frmViews.ShowDialog(this);
        }
        private void menuItemFaxQueue_Click(object sender, EventArgs e)
        {
            FormFaxStatus frmFaxStatus = new FormFaxStatus(this.Icon, this.AppObject);
            frmFaxStatus.ShowDialog(this);
        }
        #endregion
        /// <summary>
		/// DeleteQuote - This method is called from ProjectControl
		/// It will take care of deleting all quotes.
		/// </summary>
		/// <param name="gQuoteID"></param>
        public void OnDeleteQuote(Guid gQuoteID)
        {
            // The project control's delete passes false as the second argument of the two-argument
            // overload.
            OnDeleteQuote(gQuoteID, false);
        }
        #endregion
    }
}
