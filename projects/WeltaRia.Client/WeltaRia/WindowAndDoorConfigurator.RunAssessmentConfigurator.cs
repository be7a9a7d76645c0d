/*
 * Handles the create-and-update half of the window and door configurator: running the assessment
 * configurator, creating new line item masters through product selection and the DEC form (or the
 * stained glass form), and reconverting existing lines for product knowledge edits and copies. New
 * lines start in NewLineItemMasterMulti, which either delegates to the combined UX/step flow or
 * calls CreateNewLIM repeatedly. It keeps going while the user picks Accept New or Memo, and
 * collects every kept line into one list. CreateNewLIM and the memo branch turn a window group
 * into a clsLineItemMaster through the ConvertWGToLIM helpers. Results reach callers through
 * shared fields: m_iReturnCode and m_sReturnCodeSupplement, plus the current oDA, brand ID and
 * token, which the multi loop restores between lines.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Security;
using System.Windows.Threading;
using System.Windows.Input;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationMessages;
using TormeVex;
using TormeVex.ApplicationFontManagement;
using TormeVex.DesignCenter.Display;
using TormeVex.NameValue;
using TormeVex.Preferences;
using TormeVex.PurchaseView;
using TormeVex.PurchaseViewContainers;
using TormeVex.Quotation;
using TormeVex.UnitTabUserControl;
using ZALDETIA.Data;
using ZALDETIA.DataAccess.VersionTracking;
using ZALDETIA.DataAccess.VersionTracking.SQLQueries;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.ZALRAZO;
using WeltaRia.DECGraphic;
using WeltaRia.Events;
using WeltaRia.Exceptions;
using WeltaRia.ProgrammingPoints;
using WeltaRia.RC;
using WeltaRia.StockUnitDataAccess;
using WeltaRia.UI;
using WeltaRia.VistaServices;
using ZALDETIA.User;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TormeVex.ABTesting;
using TormeVex.Dealer;
using TormeVex.IntegrationSubscriptions;
using TormeVex.MemoryManagement;
using ZALDETIA.CommonUI;
using ZALDETIA.Graphics.Controls;
using ZALDETIA.PartsClassLibrary;
using ZALDETIA.TraceTool;
using CannedPlant = WeltaRia.Data.CannedPlant;
using Integration = TormeVex.Quotation.Integration;

namespace WeltaRia
{
	public partial class WindowAndDoorConfigurator : MarshalByRefObject, IConfigurator, IWindowAndDoorConfigurator, IABTestConsumer, IABTestConsumerInAppDomain, IConfiguratorNoDomain
	{

		#region "Create"
		/// <summary>
		/// Returns true only when the assessment form ends accepted, and then replaces
		/// LineItemMaster with the form's AcceptedLine; in every other case the ref argument is
		/// left as passed in.
		/// </summary>
		private bool RunAssessmentConfigurator(AWindowGroup oAssessmentWG, AWindowset oAssessmentWS, ref clsLineItemMaster LineItemMaster, bool ForEdit, Guid SelectedSectionID, string SelectedSectionName, AssessmentTQSpecialColumnType SelectedSectionSpecialType, AWindowGroup ConfiguredWindowGroup,AssessmentModes assessmentMode)
		{
			DateTime oStartDT = DateTime.Now;
			clsLineItemMaster limStatic;
			clsLineItemMaster limActive;

			// When editing, the incoming line goes to the configuration as the active line; when
			// creating, it goes as the static line. The other slot is null.
			if (ForEdit) {
				limStatic = null;
				limActive = LineItemMaster;
			} else {
				limStatic = LineItemMaster;
				limActive = null;
			}

		    IAppDataAccess oAppDAForAssessmentBrand = null;
            // The assessment window group's own data access decides the brand for the form title
            // and configuration; without a group the entry at All[0] of the data access collection
            // is used.
            if (oAssessmentWG != null)
            {
                oAppDAForAssessmentBrand = (IAppDataAccess)oAssessmentWG.DataAccess;
            }
            else
            {
                oAppDAForAssessmentBrand = this.m_dctDataAccess.All[0];
            }

			CombinedProductSelectionAndDECConfiguration oProductConfiguratorConfiguration = new CombinedProductSelectionAndDECConfiguration(limStatic, limActive, this.m_ConfigAppObject, m_oQuote, AllowMultiSelect, bScreensRequired, oAppDAForAssessmentBrand, this.m_dctDataAccess, this.m_sToken, this.iconAppIcon, BusinessLogicDEC.GetDECFormTitle(oAppDAForAssessmentBrand.SeldaVexAppConfig, oClientInfo), NumericDisplayParameters.DisplayMeasurementType, NumericDisplayParameters.FractionTolerance, KeepOverRidePricing, KeepOverriddenCustomerPricing, this.GetConfiguratorVersion(), m_bIsDealerQuoteLine,this.m_iNextMinorLineNumber, this.m_NoClientStockUnits,false , false, this.bReadOnly,this.ApplicationObject,this.ProgrammingPoints,PreferenceGroupsConfiguration,PreferenceGroupsConfigurationXML,m_oAppConfigCP,null, this.ConfigurationSessionPerformanceData,bRemote, ParentWindowHandle, this.oClientInfo, bSpecialOrderUnit,null,m_oUserConfigurationChanges,ProdNodeImageOverlayRepository);

            AssessmentConfigurator frmConfigurator = null;
            try
            {
                // The form must be built on the dispatcher thread of the controller window, so
                // construction and siting run inside Invoke while this thread waits for the
                // delegate to return the form.
                frmConfigurator = ((WPFWindowWrapper)AssessmentConfiguratorController).Dispatcher.Invoke(() =>
                {
                    try
                    {

                        AssessmentConfigurator frm = new AssessmentConfigurator(oAssessmentWG, oAssessmentWS, oProductConfiguratorConfiguration, SelectedSectionID, SelectedSectionName,SelectedSectionSpecialType, ForEdit, ConfiguredWindowGroup, AssessmentConfiguratorController,assessmentMode);

                        this.AssessmentConfiguratorController.Site(frm);

                        //HACK - Jira 11083 - Record performance, but the UX AssessmentConfigurator doesn't update the oActivePerformanceRecords of m_ConfigAppObject as it can't access it
                        if (oAssessmentWG != null && m_ConfigAppObject != null && (m_ConfigAppObject.RecordPerformanceData && PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject != null))
                        {
                            // The timed record covers only the span from method entry to the form
                            // being created and sited, not the time the user spends in the form.
                            PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(oStartDT, DateTime.Now, PerformanceData.TimedInfoOperation.AssessmentConfigurator, true, ConfiguratorTypes.WinDoor, Windowset.GetIdentifierForWindowSetList(oAssessmentWG.WindowSets), m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), oAssessmentWG.DataAccess.CurrentBrandID);
                        }
                        
                        return frm;


                    }
                    catch (Exception ex)
                    {
                        // A construction failure is shown to the user on the dispatcher thread and
                        // then rethrown, so Invoke passes it back to the outer catch.
                        ZALDETIA.Errorhandler.ErrorHandler er = new ZALDETIA.Errorhandler.ErrorHandler(ex);

                        er.ShowDialog();
                        throw;
                    }
                });
               
            

                // Blocks the calling thread until the form signals FinishedResetEvent, and only
                // then runs Cleanup, so the caller never reads the result of a form still open.
                frmConfigurator.FinishedResetEvent.WaitOne();
                frmConfigurator.Cleanup();
                
            }
            catch (Exception)
            {

            }
           
				// The outer catch swallows every exception. If the form was never created,
				// frmConfigurator is still null and the result is false.
				bool Accepted = frmConfigurator != null && frmConfigurator.FormIsAccepted;
			if (Accepted) {
				LineItemMaster = frmConfigurator.AcceptedLine;
				
			}

			return Accepted;
		}

		/// <summary>
		/// Adds a stained-glass-only window set to the group, runs the StainedGlassConfigurator on
		/// its first window, and on OK copies the result into every window. Both ref arguments are
		/// changed only on that OK path, so the caller's defaults survive a cancel.
		/// </summary>
		private void CreateNewLIMStainedGlass(AWindowGroup oWG, ref ConfigurationStatus TempStainedGlassStatus, ref DecDialogResults eResult)
		{
			oWG.MullingWorkflow = MullingWorkflows.StainedGlass;
			AWindowset oWS = (AWindowset)this.oDA.GetWindowSet(oWG.SeldaVexAppConfig.RunStainedGlassOnlyUnit, false);
			// For each basic layout question, the first answer whose FloatValue is exactly 1
			// becomes the current answer; questions with no such answer keep their existing
			// answer.
			foreach (Question q in oWS.LayoutQuestions) {
				if (q.LayoutQuestionType == LayoutQuestionTypes.Basic) {
					foreach (Answer a in q.Answers) {
						if ((a.FloatValue == 1f)) {
							q.SetCurrentAnswerAndAnsweredBy(a, q.AnsweredBy);
							break;
						}
					}
				}
			}
			oWG.WindowSets.Add(oWS);
            // Layout must be applied and windows filled before Windows[0] is read below; the
            // dialog is opened on that first window's ID.
            oWS.ApplyLayoutChangesWrap();
            oWS.FillWindowsWrap();
			using (StainedGlassConfigurator dec = new StainedGlassConfigurator(oWS.Windows[0].ID, this.oDA, null, this.iconAppIcon,oWG.LineItemMasterID)) {
				// The stained glass handlers wired up here are instance methods, and windowgroup
				// is set first so that they can reach the group while the dialog is open.
				this.windowgroup = oWG;
				dec.ShowBOM += this.DisplaySGBOM;
				dec.ChooseNewShape += this.OnChooseNewShapeForSG;
                dec.RequestNewDataAccess += this.OnNewDataAccessRequested;
                dec.ReleaseDataAccess += this.OnDataAccessReleased;
				dec.ShowDialog();

				if (oWG !=null && dec.DialogResult == System.Windows.Forms.DialogResult.OK && dec.StainedGlassObj != null) {
					for (int iWindowSet = 0; iWindowSet < oWG.WindowSets.Count; iWindowSet++) {
						AWindowset ws = oWG.WindowSets[iWindowSet];
						for (int iWindow = 0; iWindow < ws.Windows.Count; iWindow++) {
							// The same StainedGlassObj instance is assigned to every window of
							// every window set in the group.
							ws.Windows[iWindow].StainedGlassObj = (AStainedGlass)dec.StainedGlassObj;
						}
					}
					oWG.DrawMe();
					TempStainedGlassStatus = dec.StainedGlassObj.Status;
					eResult = DecDialogResults.Accept;
				}
			}

		}

		/// <summary>
		/// Creates one new line: a fresh session ID, then either the stained glass path or product
		/// selection followed by the DEC form, then conversion into lom. Returns the dialog result
		/// and sets m_iReturnCode to Switch, Accept or UserClosed to match it.
		/// </summary>
		private DecDialogResults CreateNewLIM(ref clsLineItemMaster lom, bool AllowAcceptNew)
		{
			LimitationList tempLimitationList = default(LimitationList);
			// init new SessionID.
			m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
			// The performance data must share the new session ID so that records written later in
			// this method are grouped with this line.
			ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

			int iTotalGrillePreferencesUsed = 0;
			int iTotalWindowPreferencesUsed = 0;
			DateTime StartTime = DateTime.Now;
            DateTime EndTime = DateTime.Now;

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

		    ConfigurationStatus TempStainedGlassStatus = ConfigurationStatus.NotStarted;
			DecDialogResults eResult = DecDialogResults.Calcel;

            bool isWindowGroupEmpty = false;
		    bool allowEmptyConfiguration = false;

            // pass windowgroup between screens
			
            AWindowGroup wg = GetNewWindowGroup(lom);
			if (wg.SeldaVexAppConfig.RunStainedGlassOnly) {
                StartTime = DateTime.Now;
                CreateNewLIMStainedGlass(wg, ref TempStainedGlassStatus, ref eResult);
                EndTime = DateTime.Now;
			} else {

				//Open product selection form.
				UI.ProductSelectionForm pfrm = null;
				// Custom mulled units are offered when running in debug or when the user passes
				// the CreateCustomMulledUnit security check.
				bool CustomProcess = bDebug || ValidateSecurity("CreateCustomMulledUnit");
				pfrm = new UI.ProductSelectionForm(this.m_dctDataAccess, wg, m_sToken, false,CustomProcess,  NumericDisplayParameters,this.m_ConfigAppObject, this.iconAppIcon, this.ParentWindowHandle);
                pfrm.PartsButtonVisible = wg.SeldaVexAppConfig.ShowPartsButton;
                pfrm.ConfigurationSessionPerformanceInfo = ConfigurationSessionPerformanceData;
				// A positive m_iPrevTreeID means an earlier line left a tree node to reselect; it
				// is set further down after a successful selection.
				if ((m_iPrevTreeID > 0)) {
					pfrm.SelectTreeNode(m_iPrevTreeID, m_iPrevBrandID, m_ePrevTreeType);
					pfrm.TreeNodeIsSet = true;
				}
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
				// The form's outputs are copied to locals right after the dialog closes;
				// everything below reads the copies.
				bool? retVal = pfrm.ShowDialog();
		        bool bTempSwitchConfigurator = pfrm.SwitchConfigurator;
		        ConfiguratorTypes bTempTypeForSwitch = pfrm.TypeForSwitch;
		        string bTempQuickCodeForSwitch = pfrm.QuickCodeForSwitch;
		        bool bTempNewWindowGroupCreated = pfrm.NewWindowGroupCreated;
		        AWindowGroup bTempWindowGroup = pfrm.WindowGroup;
		        TreeNodeData bTempSelectedTreeNode = pfrm.SelectedTreeNode;

                // A cancelled product selection that asked to switch configurators returns Switch
                // at once. lom gets a blank line item if it has none, so that the target
                // configurator type has somewhere to be stored.
                if (((!retVal.HasValue || !retVal.Value)) && (bTempSwitchConfigurator)) {
					m_iReturnCode = ConfiguratorReturnCode.Switch;
                    m_sReturnCodeSupplement = bTempQuickCodeForSwitch;
                    if (lom.LineItems.Count == 0)
                    {
                        lom.AddLineItem(new clsLineItem());
                    }
                    lom.LineItems[0].ConfiguratorType = bTempTypeForSwitch;
					return DecDialogResults.Switch;
				}

                if (retVal.HasValue && retVal.Value)
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                    if (bTempNewWindowGroupCreated)
                    {
                        // Product selection may build a different window group, possibly for
                        // another brand. The current brand is switched to that group's data access
                        // before its IDs are reset.
                        wg = bTempWindowGroup;
                        this.SwitchCurrentBrand(wg.DataAccess);
                        wg.ResetIDs(null, null);
                    }

                    TreeNodeData data = bTempSelectedTreeNode;
                    if ((data != null)) {
                        this.m_ePrevTreeType = data.TreeNodeDataType;
                        this.m_iPrevBrandID = this.m_iCurrentBrandID;
                        // Reset to -1 first so that node types other than Room and Unit leave no
                        // preselection. For example, a Room pick stores the first window set's
                        // TreeID, while a Unit pick stores its WSID.
                        this.m_iPrevTreeID = -1;
                        switch (this.m_ePrevTreeType) {
                            case TreeNodeDataTypes.Room:
                                if ((wg.WindowSets.Count != 0)) {
                                    this.m_iPrevTreeID = wg.WindowSets[0].TreeID;
                                }
                                break;
                            case TreeNodeDataTypes.Unit:
                                if ((wg.WindowSets.Count != 0)) {
                                    this.m_iPrevTreeID = wg.WindowSets[0].WSID;
                                }
                                break;
                        }
                    }

				//MWDEV-137526 - populate sizing prefs for new line
				BusinessLogicDEC.BetweenInitialProductSelectionAndDEC( wg,null, ref tempLimitationList, bSpecialOrderUnit,ref iTotalWindowPreferencesUsed, ref iTotalGrillePreferencesUsed);
				
				//MWDEV-151250 - Checking if dialog was closed before any model was placed. Logic depended on ProductSelectionDialog being in "Model Select" mode.
				//Using IsWindowGroupEmpty instead.
				isWindowGroupEmpty = WindowGroup.IsWindowGroupEmpty(wg);

                //MWDEV-151507 - force start of configuration if window group through product selection is empty and configurator has WG setting&VSAProcess
                if (isWindowGroupEmpty && wg.SeldaVexAppConfig.EmptyWindowGroupsAreCustomProcess) {
                    // An empty group on a brand whose configuration treats empty groups as custom
                    // process skips the DEC form and counts as accepted.
                    allowEmptyConfiguration = true;
                }

                IDecInterface dec = null;
                System.Windows.Forms.Form frm = null;
                if (!allowEmptyConfiguration) {
                    StartTime = DateTime.Now;
                    // The DEC instance is also the WinForms form shown modally. Its grille and
                    // window preference counts are added to those gathered by
                    // BetweenInitialProductSelectionAndDEC.
                    dec = CreateDec(null, wg, false, false, SpecialOrderStatus.None, false, false, false, iconAppIcon);
                    frm = (System.Windows.Forms.Form) dec;
                    dec.PartsButtonVisible = wg.SeldaVexAppConfig.ShowPartsButton;
                    dec.AcceptNewVisible = AllowAcceptNew;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                    frm.ShowDialog();
                    eResult = dec.DecDialogResult;
                    EndTime = DateTime.Now;

                    iTotalGrillePreferencesUsed += dec.GrillePrefsUsed;
                    iTotalWindowPreferencesUsed += dec.WindowPrefsUsed;
                }
                else {
                    eResult = DecDialogResults.Accept;
                }

						// Switch can only come from the DEC form, because the empty-configuration
						// branch sets Accept, so frm and dec are non-null here.
						if (eResult == DecDialogResults.Switch) {
							m_iReturnCode = ConfiguratorReturnCode.Switch;
							 m_sReturnCodeSupplement = dec.QuickCodeForSwitch;
					        if (lom.LineItems.Count == 0)
					        {
					            lom.AddLineItem(new clsLineItem());
					        }
					        lom.LineItems[0].ConfiguratorType = dec.TypeForSwitch;
							frm.Dispose();
							return DecDialogResults.Switch;
						} else {
							// On any other result the product selection form and DEC form are
							// released before the result is processed.
							pfrm = null;
							if (frm != null) {
							    frm.Dispose();
								frm = null;
							}
							dec = null;
						}

                    }
				}

                // Reached with Calcel when product selection was closed without a switch, because
                // eResult then keeps its initial value.
                if (eResult != DecDialogResults.Calcel) {

	                if (isWindowGroupEmpty && wg.SeldaVexAppConfig.EmptyWindowGroupsAreCustomProcess) {
	                    // If there are no mullWindowGroups within WindowGroup, WG is empty, and we have a setting to
	                    // enable this functionality, add a MullWindowGroup with all required parts that will
	                    // guarantee the configuration will be put into Process mode (and flags set correctly).
	                    if (wg.mullWindowGroups.Count == 0) {
	                        MullWindowGroups wng = new MullWindowGroups();
	                        wng.CommonDLL = new VSACommon();
	                        wng.WrappingDLL = new VSAWrapping();
	                        wng.WrappingDLL.QuestionGroups = new QuestionGroupList();
	                        wg.mullWindowGroups.Add(wng);
	                    }

	                    foreach (AMullWindowGroup mwg in wg.mullWindowGroups) {
	                        mwg.CommonDLL.CustomProcess = true;
	                        mwg.CommonDLL.UserSelectedCustomProcess = true;
	                    }
	                }
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                    BusinessLogicQandA.SavePreferenceChanges(wg, m_ConfigAppObject, PreferenceGroupsConfiguration,
                                                PreferenceGroupsConfigurationXML);

                    // Preferences are saved from the window group before it is converted into the
                    // line; the stained glass status is passed along, and it is still NotStarted
                    // outside the stained glass path.
                    lom = ConvertWGToLIMForNewLine(lom, wg, TempStainedGlassStatus);
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                    m_iReturnCode = ConfiguratorReturnCode.Accept;

                    // The preference counts are stored on the converted line, because the
                    // conversion above returns a new lom.
                    lom.GrillePrefsUsed = iTotalGrillePreferencesUsed;
                    lom.WindowPrefsUsed = iTotalWindowPreferencesUsed;

                }
                else {
                    m_iReturnCode = ConfiguratorReturnCode.UserClosed;
                }
                // Skipped for empty configurations because no DEC form ran and StartTime/EndTime
                // were never set to a form's span.
                if (!allowEmptyConfiguration) {
                    //HACK - Jira 11083 - Record performance, but the UX DecForm doesn't update the oActivePerformanceRecords of m_ConfigAppObject as it can't access it
                    if (m_ConfigAppObject != null && (m_ConfigAppObject.RecordPerformanceData && PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject != null))
                    {
                        PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(StartTime, EndTime, PerformanceData.TimedInfoOperation.DEC, true, ConfiguratorTypes.WinDoor, Windowset.GetIdentifierForWindowSetList(wg.WindowSets), m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), wg.DataAccess.CurrentBrandID);
                    }
                }

			return eResult;
		}

        /// <summary>
        /// Creates one or more new lines and puts them in oParams.LineItemMasterList. Returns true
        /// only when the final return code is Accept. The brand ID list starts with the current
        /// brand and is used at the end to gather preferences.
        /// </summary>
        public virtual bool NewLineItemMasterMulti(ConfiguratorLineItemMasterParams oParams)
        {
            IAppDataAccess oOriginalOda = this.oDA;
            int iOriginalBrandID = this.m_iCurrentBrandID;
            this.m_lsBrandIDsUsed = new List<int>();
            this.m_lsBrandIDsUsed.Add(this.m_iCurrentBrandID);
            m_ConfigAppObject.DisableConfiguratorQty = oParams.ConfiguratorCalledFromPurchaseView;
            clsLineItemMaster initializedLIM = oParams.LineItemMaster;
            initializedLIM.IsUnitConfigurationLoaded = true;
            
            DateTime startTime = DateTime.Now;
            DateTime endTime;

            LineItemMasterList listLIM;



            // The UX and step configurators do their own multi-line loop inside
            // RunCombinedProductSelectionAndDECForNewLines; touch quote parameters are
            // deserialized only when a serialization was supplied.
            if (this.UseUXConfigurator() || UseStepConfigurator())
            {
                TouchQuoteParameters touchQuoteParams = null;
                if (!string.IsNullOrEmpty(oParams.TouchQuoteParametersSerialized))
                {
                    touchQuoteParams = new TouchQuoteParameters();
                    touchQuoteParams.LoadSerialization(oParams.TouchQuoteParametersSerialized);
                }

                RunCombinedProductSelectionAndDECForNewLines(initializedLIM,out listLIM,oParams.QuoteOpenProgressDialog,touchQuoteParams,null, AllowMultiSelect);
            }
            else
            {
                // Each new line starts as a copy built from the initialized line passed in, so one
                // iteration's changes do not carry into the next fresh line.
                clsLineItemMaster newLIM = new clsLineItemMaster(initializedLIM);
                listLIM = new LineItemMasterList();
                startTime = DateTime.Now;
                DecDialogResults result = this.CreateNewLIM(ref newLIM, AllowMultiSelect);
                endTime = DateTime.Now;
                if (result != DecDialogResults.Calcel)
                {
                    listLIM.Add(newLIM);
                }
                // Accept New starts another fresh line and Memo clones the last one. Any other
                // result, including a cancel inside the loop, ends the loop.
                while (result == DecDialogResults.AcceptNew || result == DecDialogResults.Memo)
                {
                    // The next line number is the last line's Number plus the seed; for example,
                    // Number 30 with LineNumberSeed 10 gives 40.
                    int newLineNumber = newLIM.Number + this.m_oAppConfigCP.LineNumberSeed;

                    //Don't increment line number here (this is done in SmartClone)
                    if (this.m_oAppConfigCP.UniqueMinorLineNumber)
                        this.m_iNextMinorLineNumber = newLIM.GreatestMinorNumber + 1;

                    //NOT the first time through. A memo style operation
                    if ((result == DecDialogResults.Memo))
                    {
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                        //Clone the information
                        newLIM = newLIM.SmartClone(newLineNumber);
                        //Create a window group from it
                        AWindowGroup oWGMemo = this.ConvertExistingLIMToWG(newLIM, true, TQWinAssessmentTypes.None, false);
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                         // The memo edit is a new configuration session, so both the app object
                         // and the performance data get a new session ID.
                         this.m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
                         this.ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

                        //Call edit window group and we win
                        startTime = DateTime.Now;
                        result = this.EditWindowGroupDEC(oWGMemo, newLIM, true);
                        endTime = DateTime.Now;
                        switch (result) {
                            //If the user cancelled, do not keep this window group
                            case DecDialogResults.Calcel:
                                // A cancelled memo sets result to Calcel, so continue re-tests the
                                // loop condition and leaves the loop without adding the clone.
                                continue;
                            //On a switch, keep the cloned line without converting the window group
                            case DecDialogResults.Switch:
                                break;
                            default:
                                //Put the window group into a clsLineItemMaster
                                newLIM = this.ConvertWGToLIMForNewLine(newLIM, oWGMemo);
                                if (m_ConfigAppObject != null && (m_ConfigAppObject.RecordPerformanceData && PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject != null))
                                { 
                                    PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(startTime, endTime, PerformanceData.TimedInfoOperation.DEC, true, ConfiguratorTypes.WinDoor, Windowset.GetIdentifierForWindowSetList(oWGMemo.WindowSets), m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), oWGMemo.DataAccess.CurrentBrandID);
                                    // Both records reuse the same start and end times, those of
                                    // the EditWindowGroupDEC call.
                                    PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(startTime, endTime, PerformanceData.TimedInfoOperation.ConvertLIMToWG, true, ConfiguratorTypes.WinDoor, Windowset.GetIdentifierForWindowSetList(oWGMemo.WindowSets), m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), oWGMemo.DataAccess.CurrentBrandID);

                                }
                                break;

                        }

                        // Every kept memo line has its PO ID reset before it joins the list, and
                        // it becomes the line the caller sees in oParams.
                        newLIM.ResetPOID();
                        listLIM.Add(newLIM);
                        oParams.LineItemMaster = newLIM;

                    }
                        //A completely new line.
                    else
                    {
                        //For clone case.
                        if (string.IsNullOrEmpty(this.m_sToken) && !string.IsNullOrEmpty(newLIM.Token)) {
                            // A token found on the previous line is adopted only when the
                            // configurator has none of its own.
                            this.m_sToken = newLIM.Token;
                        } 
                         
                        // CreateNewLIM can switch the current brand, so the original data access
                        // and brand are restored, and the token translated against them, before
                        // the next fresh line.
                        this.oDA = oOriginalOda;
                        this.m_iCurrentBrandID = iOriginalBrandID;
                        if (!string.IsNullOrEmpty(this.m_sToken)) {
                            this.m_iToken = TranslateToken(this.m_sToken, this.oDA);
                        }

                        newLIM = new clsLineItemMaster(initializedLIM);
                        newLIM.InitializeBaseNumber(newLineNumber);
                        startTime = DateTime.Now;
                        result = this.CreateNewLIM(ref newLIM, AllowMultiSelect);
                        endTime = DateTime.Now;
                        if (result != DecDialogResults.Calcel)
                        {
                            listLIM.Add(newLIM);
                            oParams.LineItemMaster = newLIM;

                        }
                    }
                }

                // When an earlier line was kept and only the last dialog was closed, the whole
                // call still reports Accept.
                if (ReturnCode == ConfiguratorReturnCode.UserClosed & listLIM.Count > 0) {
                    m_iReturnCode = ConfiguratorReturnCode.Accept;
                }
            }

            oParams.LineItemMasterList = listLIM;
            oParams.UpdatePreferences = this.m_ConfigAppObject.UpdateConfigurationPreferences;
            // Preferences are gathered for every brand ID recorded in m_lsBrandIDsUsed during the
            // call.
            oParams.UpdatedPreferences = ((IDataAccess)this.oDA).GetPreferences(this.m_lsBrandIDsUsed);
            return this.ReturnCode == ConfiguratorReturnCode.Accept;
        }

		/// <summary>
		/// Write-only; stores the product knowledge DLL version list in m_alPKDLLList.
		/// </summary>
		public PKDLLInfoByVersionList PKVersionXMLNoDomain {
			set { m_alPKDLLList = value; }
		}

    	public ParadigmPerformanceList PerformanceInfoNoDomain {
			get { return ppl; }
		}

        //MWDEV-132286 - Added QuoteNoDomain
        //MWDEV-149954 - Moved from ebp.dll into here, so it can be implemented by all
        //Please refrain from implementing these SetQuote within every Configurator, instead implement them in the Configurator.
		public clsQuotation QuoteNoDomain {
			get { return this.m_oQuote; }
			set { this.m_oQuote = value; }
		}

		/// <summary>
		/// Applies serialized name/ID/value answers to the line's questions and writes the updated
		/// group back into lom. Returns false, with lom not reassigned, if anything fails after
		/// parsing.
		/// </summary>
		public bool SetPKData(ref clsLineItemMaster lom, string Data)
		{

			NameGuidValueList alNameIDValues = new NameGuidValueList();
			// Parsing runs before the try, so a malformed Data string throws to the caller instead
			// of returning false.
			alNameIDValues.LoadSerialization(Data);

		    bool bRetVal = false;

			try {
				// ModfifyPkErrorXML is switched on for the conversion and edits, and the finally
				// block switches it off again whatever the outcome.
				this.ModfifyPkErrorXML(true);
				AWindowGroup wg_local = this.ConvertExistingLIMToWG(lom, false, TQWinAssessmentTypes.None, true);

				foreach (NameGuidValue i in alNameIDValues) {
					foreach (AWindowset aw in wg_local.WindowSets) {
						foreach (AWindow w in aw.Windows) {
							// An entry with Guid.Empty applies to every window; otherwise only to
							// the window with that ID.
							if (i.ID == Guid.Empty | w.ID == i.ID) {
								foreach (QuestionGroup qg in w.QuestionGroups) {
									foreach (Question q in qg.Questions) {
										if (q.DisplayName == i.Name || q.BackendName == i.Name) {
											// Matches on display name or backend name. The break
											// stops at the first match within one question group,
											// but the other groups of the same window are still
											// searched.
											w.TrackQuestionChange(q, i.Value, AnsweredBy.API);
											break;
										}
									}
								}

							}
						}
					}
				}

				wg_local.DrawMe();
				lom = this.ConvertWGToLIMForExistingLine(lom, wg_local);
				bRetVal = true;

			} catch {
			} finally {
				this.ModfifyPkErrorXML(false);
			}
			return bRetVal;

		}


		/// <summary>
		/// Reconverts a line for copying: it runs the copy programming point, converts the line to
		/// a window group, then converts it back as an existing line with assessment data attached
		/// where needed. Failures return false with messages in m_sReturnCodeSupplement and
		/// copyParams.ErrorMessage.
		/// </summary>
		public virtual bool UpdateLineItemMasterForCopy(CallConfiguratorCopyParams copyParams)
		{

			try {

                clsLineItemMaster lim = copyParams.LineItemMaster;

                if (this.ProgrammingPoints != null && this.ApplicationObject != null) {
                    ConfiguratorUpdateLineItemMasterForCopySettings settings = new ConfiguratorUpdateLineItemMasterForCopySettings(ApplicationObject, m_oQuote, copyParams.LineItemMaster);
                    settings.ErrorMessage = String.Empty;
                    settings.KeepCustomerPrices = copyParams.KeepCustomerPrices;
                    settings.KeepPrices = copyParams.KeepPrices;
                    settings.UseThreadedDialog = copyParams.UseThreadedDialog;
                    settings.ParentWindowHandle = ParentWindowHandle;  

                    // Custom logic can veto the copy; its ErrorMessage becomes the return code
                    // supplement.
                    if (!this.ProgrammingPoints.RunCustomLogicForConfiguratorUpdateLineItemMasterForCopy(settings)) {
                        m_sReturnCodeSupplement = settings.ErrorMessage;
                        return false;
                    }
                }

                clsLineItemMaster tempLIM = lim;

                BusinessLogic.Convertor convertor = GetConvertor();

                bool bHasAssessmentWithoutConfiguration = tempLIM.HasAssessmentWithoutConfiguration();

                ConvertLIMToWGParams wgParams = GetConverionParametersForUpdateCopy(copyParams);
                AWindowGroup wg = convertor.ConvertLIMToWG(tempLIM, wgParams);

                ////MWDEV-150736 Partially created MWG leads to abort of empty configuration
                if (WindowGroup.IsWindowGroupEmpty(wg) && wg.SeldaVexAppConfig.EmptyWindowGroupsAreCustomProcess) {
                    // An empty group that the brand treats as custom process returns success
                    // without the round trip, so copyParams.LineItemMaster stays as passed in.
                    return true;
                }

                AWindowGroup wa_wg = null;
                // A separate assessment window group is built only when the line has a configured
                // assessment unit and the line's configurator is the assessment configurator.
                if (!bHasAssessmentWithoutConfiguration && tempLIM.TouchQuote.HasAssessmentUnitConfiguration() && tempLIM.ConfiguratorID == tempLIM.TouchQuote.AssessmentConfiguratorID)
                {
                    IAppDataAccess oAppDATemp;
                    // If the assessment brand has no data access entry, wa_wg stays null and the
                    // line is converted without it.
                    if (this.m_dctDataAccess.All.TryGetValue(tempLIM.TouchQuote.AssessmentBrandID, out oAppDATemp))
                    {
                        oAppDATemp.LoadBrandConfigurationFile();
                        ConvertLIMToWGParams convertParamsWA = wgParams;
                        // The assessment conversion reuses the copy parameters but drops the PK
                        // update messages, loads only the assessment configuration and uses the
                        // assessment brand's data access.
                        convertParamsWA.PKUpdateMessages = null;
                        convertParamsWA.LoadAssessmentConfiguration = TQWinAssessmentTypes.OnlyConfiguration;
                        convertParamsWA.DataAccess = oAppDATemp;
                        wa_wg = convertor.ConvertLIMToWG(tempLIM, convertParamsWA);
                    }
                }
                tempLIM = this.ConvertWGToLIMForExistingLine(tempLIM, wg, false, true, true, false,true,false,true, InitialConfigurationMethods.Default, false,wa_wg, bHasAssessmentWithoutConfiguration);
                // The copy's number is unlocked after conversion.
                tempLIM.NumberLocked = false;
                copyParams.LineItemMaster = tempLIM;
            } catch(Exception ex) {
				// The supplement gets the message found by looking past target invocation
				// wrappers; the copy parameters get the full exception text.
				this.m_sReturnCodeSupplement = TormeVex.ConfiguratorAndEditor.ConfiguratorUtilities.FindMessageIgnoringTargetInvocations(ex);
                if (copyParams != null)
                {
                    copyParams.ErrorMessage = ex.ToString();
                }
				return false;
			}
			return true;


		}
	    /// <summary>
	    /// Builds the conversion parameters for an update or copy: this.oDA and no assessment data
	    /// by default. For a line with an assessment but no configuration, it uses the assessment
	    /// brand's data access (its brand configuration file loaded) and loads only the assessment
	    /// configuration.
	    /// </summary>
	    protected WeltaRia.BusinessLogic.ConvertLIMToWGParams GetConverionParametersForUpdateCopy(CallConfiguratorCopyParams copyParams)
	    {
            clsLineItemMaster lim = copyParams.LineItemMaster;


	        bool bHasAssessmentWithoutConfiguration = lim.HasAssessmentWithoutConfiguration();
	        IAppDataAccess oDA = this.oDA;

            var assessmentConfigurationLoad = TQWinAssessmentTypes.None;
            if (bHasAssessmentWithoutConfiguration)
            {
                oDA = this.m_dctDataAccess.All[lim.TouchQuote.AssessmentBrandID];
                oDA.LoadBrandConfigurationFile();
                assessmentConfigurationLoad = TQWinAssessmentTypes.OnlyConfiguration;
            }


	        // Conversion runs in update context, with UpdateTheWorld and ResetIDs on, and ForCopy
	        // taken from the caller.
	        ConvertLIMToWGParams wgParams = new ConvertLIMToWGParams(){LoadAssessmentConfiguration =assessmentConfigurationLoad, DataAccess=oDA,ScreensRequired = bScreensRequired,Context = WindowGroupContexts.Update,ParentConfiguratorType = ParentConfiguratorType,
                ForCopy = copyParams.ForCopy, UpdateTheWorld = true, ResetIDs = true};

            return wgParams;
	    }

		public bool UpdateLineItem(ref clsLineItem olim, bool UpdatePrice)
		{
			// Updating a single line item is not supported by this configurator and always throws.
			throw new NotSupportedException();
		}

	    public virtual bool UpdateProductKnowledge(UpdateProductKnowledgeParams updatePKParams)
	    {
            return UpdateProductKnowledge(updatePKParams,false);
        }
        //For old C++/CLI version of Add-ins
	    public virtual bool UpdateProductKnowledge( ref string sUpdatePKParams)
	    {
	        UpdateProductKnowledgeParams updatePKParams = new UpdateProductKnowledgeParams();
            updatePKParams.LoadSerialization(sUpdatePKParams);
	        // Runs the same update as the object overload, then writes the parameters back into
	        // the ref string so that the caller sees any changes.
	        bool ret = UpdateProductKnowledge(updatePKParams,false);
	        sUpdatePKParams = updatePKParams.GetSerialization();
	        return ret;
	    }
		#endregion
	}
}
