#region Using's
using System;
using System.Security.Permissions; 
using System.Runtime.Serialization.Formatters.Soap; 
using System.Runtime.Remoting; 
using System.Runtime.Remoting.Channels; 
using System.Runtime.Remoting.Channels.Ipc; 
using System.Runtime.Remoting.Channels.Tcp; 
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Xml.Serialization; 
using System.Xml.XPath; 
using System.Windows;
using TormeVex.Profiling;
using TormeVex.Quotation;

using ZALDETIA.CommonUI;

using ZALDETIA.DataAccess;
using OpeningData = ZALDETIA.WindowAndDoorConfiguration.OpeningData;
using ZALDETIA.ConfiguratorBusinessLogic.WindowAndDoor.Wpf.Shared;
using ZALDETIA.ConfiguratorInterface.BusinessLogic.Wpf;
using ZALDETIA.Data.WindowAndDoorApp;
using ZALDETIA.ConfiguratorInterface.BusinessLogic.MSDOpenings;

using TormeVex.ABTesting;

using WeltaRia.BusinessLogic.Convertors;
using WeltaRia.BusinessLogic.WindowAndDoorConfigurator;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.AutoDimension;

using ApplicationConfig = WeltaRia.ParadigmPlusAppConfig;
using ZALDETIA.ConfiguratorInterface.Convertors.Entity.ClassData;

using EntityWindowsetConstants = ZALDETIA.Data.WindowAndDoorApp.Misc.DTOEntityConverter.WindowsetConstants; 

#endregion Using's

namespace WeltaRia
{
	// This is for supporting A-B testing.
	// To see the reason for implementing IABTestConsumer and IABTestConsumerInAppDomain, see the comments in
	// TormeVex.ABTesting.IABTestConsumer.cs.
	public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain
	{
		Form CreateGraphicDecFormWrapper(AWindowGroup oWG, bool AddingStandard, bool AddingWindowsetStandard, TormeVex.Quotation.SpecialOrderStatus status, bool Edit, bool DisableAddDelete, bool preLoading)
		{
			return new DECGraphic.FormMain(
					   new DECGraphic.DecGraphicConfiguration(oWG, AddingStandard, NumericDisplayParameters, 
                            iconAppIcon, bDebug, AddingWindowsetStandard, 
                            m_oUser, status, pkversionnum, bReadOnly, m_iToken, Edit, DisableAddDelete, preLoading, 
                            this.ApplicationObject, this.ProgrammingPoints, m_NoClientStockUnits, ConfigurationSessionPerformanceData), 
                            m_ConfigAppObject, m_oQuote, null);
		}

		public bool UpdateLineItem(ref string olim, bool UpdatePrice)
		{
			// This always throws, so callers must not rely on this overload.
			throw new NotSupportedException();
		}
		
		/// <summary>
		/// Invokes BOM configurator dialog for already configured window
		/// </summary>
		/// <param name="BomXML">Serialized bom</param>
		/// <param name="LineItemID">Line item ID</param>
		/// <returns>true if bom was changed, false otherwise</returns>
		public bool ModifyBom(ref string BomXML, Guid LineItemID)
		{
			// BomXML is overwritten only on OK, so a cancelled dialog leaves the caller's string
			// exactly as passed.
			bool m_bUpdated = false;

			// The two editors read the BOM from different properties, XML and BillOfMaterials, so
			// keep each branch's pair together.
			if (oDA.ParadigmPlusAppConfig.UseMultiLevelBom)
			{ // use multi level
				FormModifyBom oModifyBomFrm = new FormModifyBom(iconAppIcon, BomXML); 
				if (oModifyBomFrm.ShowDialog()== DialogResult.OK)
				{ // pull out serialization of updated BOM and return it 
					m_bUpdated = true;
					BomXML = oModifyBomFrm.XML;
				} 
				oModifyBomFrm.Dispose();
			}
			else
			{ // use standard 
				FormSpecialOrderBOMMain oModifyBomFrm = new FormSpecialOrderBOMMain(iconAppIcon, BomXML, LineItemID);
				if (oModifyBomFrm.ShowDialog()== DialogResult.OK)
				{ // pull out serialization of updated BOM and return it 
					m_bUpdated = true;
					BomXML = oModifyBomFrm.BillOfMaterials;
				} 
				oModifyBomFrm.Dispose();
			}	

			return m_bUpdated;
		}

		#region ADDED FOR SETTING CONFIGURATOR VARIABLES

		// the old param-free editing methods, retained so that this change (a veritable god-object full of switch statements) doesn't get any worse
        // (you can do a text search for these in Paradigm's code to see who's calling them. There might not be much of an easy way to get rid of them, if I'm being honest - because I'd have to find
        // and work with the various teams as to how to get them to do this extremely methodical conversation safely).
		public virtual bool EditLineItemMaster(ref string sParams)
		{
            ConfiguratorLineItemMasterParams dllLineItemMasterParams = new ConfiguratorLineItemMasterParams();
            dllLineItemMasterParams.LoadSerialization(sParams);
            bool editedSuccessfully = EditLineItemMaster(dllLineItemMasterParams);
            // The params are re-serialized into sParams even when the edit fails, so the caller
            // always gets the post-edit state.
            sParams = dllLineItemMasterParams.GetSerialization(); // return the editing result to paradigm
			return editedSuccessfully;
		}
		#endregion

		#region helpers for for wrapping and extending the editors

        private bool UseUXConfigurator()
        {
            // A null oDA gives a null config, leaving the security point to decide.
            return UseUXConfigurator(oDA?.ParadigmPlusAppConfig);
        }

		private bool UseUXConfigurator(ParadigmPlusAppConfig appConfig)
		{
			// A null app config leaves only the security point to decide.
			var needUX = appConfig != null && appConfig.AlwaysUseUXConfigurator;
			var stainedGlassOverride = appConfig != null && appConfig.StainedGlassConfigurator;

			// The stained-glass setting overrides both the config flag and the security point.
			// ValidateSecurity is only called when neither the override nor
			// AlwaysUseUXConfigurator is set.
			return !stainedGlassOverride && (needUX || ValidateSecurity((ZALDETIA.ConfiguratorInterface.ConfiguratorSecurityEnums.SecurityPoints.UseCombinedProductSelectionAndDEC).ToString()));
		}
		
		private bool UseStepConfigurator()
		{
			return UseStepConfigurator(oDA?.ParadigmPlusAppConfig);
		}

		private bool UseStepConfigurator(ParadigmPlusAppConfig appConfig)
		{
			var needStepper = appConfig != null && appConfig.AlwaysUseStepConfigurator;
			var stainedGlassOverride = appConfig != null && appConfig.StainedGlassConfigurator;
			// Same precedence as UseUXConfigurator: stained glass wins, then the config flag, then
			// the security point.
			return !stainedGlassOverride && (needStepper || ValidateSecurity((ZALDETIA.ConfiguratorInterface.ConfiguratorSecurityEnums.SecurityPoints.UseStepConfigurator).ToString()));
		}

		private DEC.DecDialogResults EditWindowGroupStainedGlass(AWindowGroup wg, clsLineItemMaster originalLIM, out TormeVex.ConfigurationStatus updatedStatus)
		{
            // These defaults are what every non-OK exit reports.
            DEC.DecDialogResults result = DEC.DecDialogResults.Cancel;
            updatedStatus = TormeVex.ConfigurationStatus.NotConfigured;

            // The workflow is set before the editor is built, so the editor opens on a group
            // limited to stained glass.
            wg.MullingWorkflow = MullingWorkflows.OnlyStainedGlass;
            // The editor is keyed on the first window of the first window set, so the group must
            // have at least one of each.
            using (DEC.StainedGlassConfigurator sgEditor = new DEC.StainedGlassConfigurator(wg.WindowSets[0].Windows[0].ID, oDA, null, iconAppIcon, originalLIM.LineItemMasterID))
            {
                sgEditor.ShowBOM += this.DisplaySGBOM;
                sgEditor.ChooseNewShape += this.OnChooseNewShapeForSG;
                sgEditor.RequestNewDataAccess += this.OnNewDataAccessRequested;
                sgEditor.ReleaseDataAccess += this.OnDataAccessReleased;

                // The cast throws if the window carries a stained-glass object of another type.
                sgEditor.StainedGlassObj = (CommonPLLogic.StainedGlass)wg.WindowSets[0].Windows[0].StainedGlassObj;
                // The status is seeded from the first line item. A missing master or one with no
                // line items starts as NotConfigured.
                if (originalLIM == null || originalLIM.LineItems.Count == 0)
                {
                    sgEditor.StainedGlassObj.Status = TormeVex.ConfigurationStatus.NotConfigured;
                }
                else
                {
                    sgEditor.StainedGlassObj.Status = originalLIM.LineItems[0].ConfigurationStatus;
                }

                sgEditor.ShowDialog();
                if (wg != null && sgEditor.DialogResult == DialogResult.OK && sgEditor.StainedGlassObj != null)
                {
                    // update the window(s) in this window group with the configured stained glass. this works because the stained glass editor only permits 1 window group,
                    // so it's now safe to assume everything in this wg is getting the same glass
                    for (int i = 0; i < wg.WindowSets.Count; i++)
                    {
                        AWindowset ws = wg.WindowSets[i];
                        for (int j = 0; j < ws.Windows.Count; j++)
                        {
                            // Every window in every window set receives the editor's glass object,
                            // matching the single-group rule above.
                            ws.Windows[j].StainedGlassObj = sgEditor.StainedGlassObj;
                        }
                    }
                    // Redraw only after every window holds the new glass, so the drawing reflects
                    // the edit.
                    wg.DrawMe();
                    updatedStatus = sgEditor.StainedGlassObj.Status;

                    result = DEC.DecDialogResults.OK;
                }

                return result;
            }
		}
		
		private DEC.DecDialogResults EditWindowGroupDEC(AWindowGroup wg, clsLineItemMaster originalLIM, bool forAcceptAndCopy)
        {
            DEC.DecDialogResults result = DEC.DecDialogResults.Cancel;

            // This is assigned before the editor opens, so a configurator switch requested from
            // inside the editor sees this group.
            windowgroup = wg; // set the current window group to the one passed in, so tech switching has something to refer to.
			
			// Pre-edit processing must run before CreateDec builds the editor around the group.
			BusinessLogicDEC.PerformPreEditProcessing(wg, true);

			DEC.IDecInterface dec = CreateDec(
                null, 
                wg, 
                false, 
                false, 
                originalLIM.GetSpecialStatus(),
                true, 
                originalLIM.LineItemWasBooked(), 
                false, 
                iconAppIcon);

            // CreateDec's result must also be a Form, or this cast throws.
            Form decF = (Form)dec;
            if (forAcceptAndCopy)
            {
				dec.PartsButtonVisible = wg.ParadigmPlusAppConfig.ShowPartsButton; // manage the Advanced Pricing Engine display option here for now, until a better way is found
                dec.AcceptNewVisible = true;
            }

            // The cursor is reset to Default before the modal dialog opens.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            decF.ShowDialog();
            result = dec.DecDialogResult;

            if (result == DEC.DecDialogResults.ChangeConfigType)
            {
                // user wants to switch the configuration methodology,
                // so set up the configurator so that it will try to launch the appropriate configurator
                this.m_iReturnCode = ConfiguratorReturnCode.SwitchConfigurators;
                this.m_sReturnCodeSupplement = dec.QuickCodeForSwitch;
                // This guarantees a line item at index 0 to carry the new configurator type.
                if (originalLIM.LineItems.Count == 0)
                {
                    originalLIM.AddLineItem(new clsLineItem());
                }
                originalLIM.LineItems[0].ConfiguratorType = dec.TypeForSwitch;
                // The configurator ID is cleared together with setting the new type for the
                // switch.
                originalLIM.ConfiguratorID = Guid.Empty;
            }

            decF.Dispose();
            dec = null;

            return result;
        }

		private DEC.DecDialogResults EditWindowGroupUXC(AWindowGroup configuredUnit, clsLineItemMaster originalLIM, out clsLineItemMaster updatedLIM, bool allowMultiSelectParam, clsLineItemMaster baseLIMObjectForNewLines, out LineItemMasterList additionalLineItemMasters, TouchQuoteParameters touchQuoteParams)
		{
			LineItemMasterList editedLIMs;
            DEC.DecDialogResults result = DEC.DecDialogResults.Cancel;

            windowgroup = configuredUnit; // set the current window group to the one passed in, so tech switching has something to refer to.

			BusinessLogicDEC.PerformPreEditProcessing(configuredUnit, true);

			result = RunCombinedProductSelectionAndDECForEdit(configuredUnit, originalLIM, allowMultiSelectParam, baseLIMObjectForNewLines, out editedLIMs, touchQuoteParams);
			if(result == DEC.DecDialogResults.OK)
			{
				// An OK result here implies a non-empty list, because UpdateState only sets
				// Accepted when at least one line was output. The first entry replaces the
				// original line and the rest become additional lines.
				updatedLIM = editedLIMs[0];
				// This removes from the list the form state produced, so additionalLineItemMasters
				// is that same list minus its first entry.
				editedLIMs.RemoveAt(0); // removing the first since we want the updated units to replace the original LIM, hence it being that LIM's edited result.
				additionalLineItemMasters = editedLIMs;
			}
			else
			{
				updatedLIM = null;
				additionalLineItemMasters = null;
			}
			return result;
		}

        private DEC.DecDialogResults EditWindowGroupAssessment(AWindowGroup assessment, clsLineItemMaster originalLIM, out clsLineItemMaster updatedLIM, ConfiguratorLineItemMasterParams editParams)
        {
			if (m_oUserConfigurationChanges != null) m_oUserConfigurationChanges.StartTracking();

			AWindowGroup wgConvertedFromLIM = null; 
			// single standard sections will run through a pass added to WDC.QUO::EditOrConfigureLineItemMaster to first convert the standard into an assessment.
			// we then need to do ANOTHER wg conversion and story update for the assessment now that knows what the standard looks like, so that it configures correctly and shows the right number of windows.
			// this applies to UX section-assigned standards
			// we don't do this for QuoteCenter-converted assessments, as they were only converted serverside, and thus the client is currently unaware of their true contents
			if (!originalLIM.HasAssessmentWithoutConfiguration() && originalLIM.TouchQuote.ProductId <= 0) 
			{ 
				wgConvertedFromLIM = ConvertExistingLIMToWG(originalLIM); // use conversion to handle a lot of the data setup
				BusinessLogicDEC.PerformPreEditProcessing(wgConvertedFromLIM, true);
			}
			// The assessment itself gets pre-edit processing without the flag passed for the
			// converted group.
			BusinessLogicDEC.PerformPreEditProcessing(assessment);

			clsLineItemMaster updatedLIMOut = originalLIM; // we need the updated result to push along to BOM switching, but in the event it doesn't get there and the user just cancels, or doesn't modify the unit, we don't want to lose what we started with, so we store that here.
            DEC.DecDialogResults result;
			// This needs a non-null editParams and at least one window set on the assessment.
			if(RunAssessmentConfigurator(assessment, assessment.WindowSets[0], ref updatedLIMOut, true, editParams.SelectedSectionID, editParams.SelectedSectionName, editParams.SelectedSectionSpecialColumnType, wgConvertedFromLIM, editParams.InAssessmentMode)) 
			{
				updatedLIM = updatedLIMOut;
				// This path sets the return code itself rather than going through UpdateState.
				m_iReturnCode = ConfiguratorReturnCode.Accepted;
				result = DEC.DecDialogResults.OK;
			}
			else
			{
				updatedLIM = null;
				m_iReturnCode = ConfiguratorReturnCode.Cancel;
				result = DEC.DecDialogResults.Cancel;
			}
			return result;
        }

		public LineItemMasterList BuildLineItemMastersFromAssessment(LineItemMasterList linesToBuild, bool configuratorCalledFromPurchaseView)
		{
			// Every configurator pass gets a fresh session ID, and the performance data is tagged
			// with the same one.
			m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
			this.ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;
			if (m_oUserConfigurationChanges != null) m_oUserConfigurationChanges.StartTracking();

            // No base or original line is passed, and multi-select is off. The lines to build come
            // from LinesToBuild.
            DECGraphic.CombinedProductSelectionAndDECConfiguration cpsConfig = new DECGraphic.CombinedProductSelectionAndDECConfiguration(null, null, m_ConfigAppObject, m_oQuote, false, bScreensRequired, oDA, 
																							m_dctDataAccess, m_sToken, iconAppIcon,
																							BusinessLogicDEC.GetDECFormTitle(oDA.ParadigmPlusAppConfig,oClientInfo),
                                                                                            
                                                                                            NumericDisplayParameters.DisplayMeasurementType,
                                                                                            NumericDisplayParameters.FractionTolerance,
                                                                                            
                                                                                            KeepOverRidePricing, 
                                                                                            KeepOverriddenCustomerPricing, GetConfiguratorVersion(), 
																							m_bIsDealerQuoteLine, m_iNextMinorLineNumber, 
																							m_NoClientStockUnits, false, false, bReadOnly,
                                                                                            this.ApplicationObject, this.ProgrammingPoints,PreferenceGroupsConfiguration,
                                                                                            PreferenceGroupsConfigurationXML, m_oAppConfigCP, null,
                                                                                            ConfigurationSessionPerformanceData, bRemote, ParentWindowHandle, oClientInfo,	bSpecialOrderUnit, null, 
																							m_oUserConfigurationChanges, ProdNodeImageOverlayRepository);
			cpsConfig.LinesToBuild = linesToBuild; // assign the LIMs we need to be building for
			cpsConfig.UpdateAssessmentBasedOnConfiguration = UpdateAssessmentBasedOnConfiguration;
			using (WeltaRia.DECGraphic.CombinedProductSelectionAndDEC cpsForm = new WeltaRia.DECGraphic.CombinedProductSelectionAndDEC(cpsConfig, BusinessLogic.ConfigurationSessionContexts.AssessmentConfigurationFlow))
			{
				cpsForm.ShowDialog();
				// Passing true means this assessment build is treated like an edit, so the
				// approval flag is copied back.
				UpdateState(cpsForm, cpsConfig, true);

				// The result can be null or empty when nothing was built.
				return cpsConfig.OutputLineItemMasters;
			}

        }

		public string BuildLineItemMastersFromAssessment(string linesToBuild, bool configuratorCalledFromPurchaseView)
		{
			LineItemMasterList limsToBuild = new LineItemMasterList();
			limsToBuild.LoadSerialization(linesToBuild);

			LineItemMasterList outList = BuildLineItemMastersFromAssessment(limsToBuild, configuratorCalledFromPurchaseView);

			// Only null maps to null. An empty list is still serialized.
			if (outList == null) return null; // assessment configurator was cancelled

			return outList.GetSerialization(true);
		}

		private void SwitchCurrentBrand(Data.IDataAccess newBrandDA)
		{
			// The cast throws if the given data access does not also implement IAppDataAccess.
			oDA = (Data.IAppDataAccess)newBrandDA;
			m_iCurrentBrandID = newBrandDA.CurrentBrandID;
			

			// A null list means brand tracking is off. Otherwise each brand ID is recorded once.
			if (m_lsBrandIDsUsed != null && !m_lsBrandIDsUsed.Contains(m_iCurrentBrandID)) m_lsBrandIDsUsed.Add(m_iCurrentBrandID);

			// This must follow the oDA assignment, since the token is translated against the data
			// access of the brand just switched to.
			m_iToken = TranslateToken(m_sToken, oDA);
		}

		// to streamline multi-configuration and code that handles it, this method wraps that code once again for consistent use
		private void RunCombinedProductSelectionAndDECForNewLines(clsLineItemMaster baseLIM, out LineItemMasterList outputLineItemMasters, CommonLibrary.IASIProgressCallback4 quoteOpenProgressDialog, TouchQuoteParameters touchQuoteParams, AWindowGroup startingWindowGroup, bool allowMultiSelect)
		{
			m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
			this.ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

			// The tracker is started before the configuration is built, so everything in this pass
			// is captured. UpdateState cancels it if no lines come out.
			if (m_oUserConfigurationChanges != null) m_oUserConfigurationChanges.StartTracking(); // getting a changes tracker going for this configurator pass, to capture changes to piping released through the use of the configurator wherever it isn't ready to be built yet

			DECGraphic.CombinedProductSelectionAndDECConfiguration CPSConfig = new DECGraphic.CombinedProductSelectionAndDECConfiguration(baseLIM, null, m_ConfigAppObject, m_oQuote, allowMultiSelect, bScreensRequired, oDA,
				                                                                            m_dctDataAccess, m_sToken, iconAppIcon,
				                                                                            BusinessLogicDEC.GetDECFormTitle(oDA.ParadigmPlusAppConfig, oClientInfo),

                                                                                            NumericDisplayParameters.DisplayMeasurementType,
                                                                                            NumericDisplayParameters.FractionTolerance,
																							
                                                                                            KeepOverRidePricing,
				                                                                            KeepOverriddenCustomerPricing, GetConfiguratorVersion(),
				                                                                            m_bIsDealerQuoteLine, m_iNextMinorLineNumber,
				                                                                            m_NoClientStockUnits, false, false, bReadOnly,
                                                                                            this.ApplicationObject, this.ProgrammingPoints, PreferenceGroupsConfiguration,
                                                                                            PreferenceGroupsConfigurationXML, m_oAppConfigCP, startingWindowGroup, 
                                                                                            this.ConfigurationSessionPerformanceData, bRemote, 
				                                                                            ParentWindowHandle, oClientInfo, bSpecialOrderUnit, touchQuoteParams, m_oUserConfigurationChanges, 
				                                                                            ProdNodeImageOverlayRepository);
			// The product list is shown only when neither a starting window group nor touch-quote
			// parameters give the configurator something to start from.
			if (startingWindowGroup == null && touchQuoteParams == null)
			{
				BusinessLogic.ProductListSelections selectionParams;
                
				    if (!DECGraphic.ProductList.ProductListSelectorWindow.ShowProductList(CPSConfig, out selectionParams, ParentWindowHandle))
				    {
					    // user cancelled product selection process! abort
					    UpdateState(null, CPSConfig, false);
					    // The output is read from the untouched configuration, so it is whatever
					    // that object holds before any editor ran.
					    outputLineItemMasters = CPSConfig.OutputLineItemMasters;
					    return;
				    }

				CPSConfig.InitialProductListSelections = selectionParams;
				CPSConfig.UsingProductList = CPSConfig.InitialProductListSelections != null; // if we're here, the above conditional of selection being null didn't happen.
			}

			if (UseStepConfigurator())
			{
				// we need this on for multi selecting to work properly. the DEC doesn't care about it right now, but it's so new screens can pass along synchronized part numbers
				// properly, even when intermediate configurators aren't shown on it
				// (fyi - it's listed as being in step-use only because the error in its current implementation only occurs in the s5 flow - it originally needs the s5 extension data passed alongside it. so it's trapped under the step check until the DEC
				// actually needs this flag too)
				CPSConfig.IsStepsConfigurator = true;

				using (DECGraphic.Steps.StepsConfiguratorWindow stepsWindow = new DECGraphic.Steps.StepsConfiguratorWindow(CPSConfig, BusinessLogic.ConfigurationSessionContexts.GeneralNewConfigurationFlow))
				{
					// close the Progress form before we start up the configurator
					if (quoteOpenProgressDialog != null && quoteOpenProgressDialog.UICreated)
					{
						quoteOpenProgressDialog.TerminateWithoutDelegate();
					}

					stepsWindow.ShowDialog();
					// Passing false means UpdateState does not copy ForceQuoteSpecialOrderApproval
					// for new lines.
					UpdateState(stepsWindow, CPSConfig, false);

					outputLineItemMasters = CPSConfig.OutputLineItemMasters;
				}
			}
			else
			{
				// initialize parts client on part of bscsf since it'll know whether to or not.
				InitializePartsForConfigurationSession(CPSConfig);

				using (DECGraphic.CombinedProductSelectionAndDEC cpsForm = new DECGraphic.CombinedProductSelectionAndDEC(CPSConfig, ConfigurationSessionContexts.GeneralNewConfigurationFlow)) 
				{
					// close the Progress form before we start up the configurator
					if (quoteOpenProgressDialog != null && quoteOpenProgressDialog.UICreated)
					{
						quoteOpenProgressDialog.TerminateWithoutDelegate();
					}

					cpsForm.ShowDialog();
					UpdateState(cpsForm, CPSConfig, false);

					outputLineItemMasters = CPSConfig.OutputLineItemMasters;
				}
			}
		}

		private DEC.DecDialogResults RunCombinedProductSelectionAndDECForEdit(AWindowGroup wg, clsLineItemMaster originalLIM, bool allowMultiSelectParam, clsLineItemMaster baseLIMObjectForNewLines, out LineItemMasterList outputLineItemMasters, TouchQuoteParameters touchQuoteParameters)
		{
			m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
			this.ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

			outputLineItemMasters = null;

			if (m_oUserConfigurationChanges != null) m_oUserConfigurationChanges.StartTracking();

			DECGraphic.CombinedProductSelectionAndDECConfiguration CPSConfig = new DECGraphic.CombinedProductSelectionAndDECConfiguration(baseLIMObjectForNewLines, originalLIM, m_ConfigAppObject,m_oQuote,
                allowMultiSelectParam, bScreensRequired, oDA,m_dctDataAccess, m_sToken, iconAppIcon, 
				BusinessLogicDEC.GetDECFormTitle(oDA.ParadigmPlusAppConfig, oClientInfo),
                
                NumericDisplayParameters.DisplayMeasurementType,
                NumericDisplayParameters.FractionTolerance,
                
                KeepOverRidePricing, KeepOverriddenCustomerPricing,
				GetConfiguratorVersion(),m_bIsDealerQuoteLine, m_iNextMinorLineNumber,
				m_NoClientStockUnits, false, false, bReadOnly,
                this.ApplicationObject,
                this.ProgrammingPoints,
                PreferenceGroupsConfiguration,
                PreferenceGroupsConfigurationXML,
                m_oAppConfigCP,
                wg,
                this.ConfigurationSessionPerformanceData, 
                bRemote,
                ParentWindowHandle, 
                oClientInfo, 
				bSpecialOrderUnit,
				touchQuoteParameters, m_oUserConfigurationChanges, ProdNodeImageOverlayRepository);

			// special UX case - display WI notes BEFORE editing gets applied
			CPSConfig.DisplayWarrantyInfo = DisplayWarrantyInfo;
			CPSConfig.UpdateAssessmentBasedOnConfiguration = this.UpdateAssessmentBasedOnConfiguration;

			DEC.DecDialogResults result;
			if (UseStepConfigurator())
			{
				CPSConfig.IsStepsConfigurator = true; // see RunCombinedProductSelectionAndDECForNewLines for clarification on flag purpose

				using (DECGraphic.Steps.StepsConfiguratorWindow stepsWindow = new DECGraphic.Steps.StepsConfiguratorWindow(CPSConfig, BusinessLogic.ConfigurationSessionContexts.GeneralEditConfigurationFlow))
				{
					stepsWindow.ShowDialog();
					UpdateState(stepsWindow, CPSConfig, true);

					outputLineItemMasters = CPSConfig.OutputLineItemMasters;

					// m_iReturnCode was just set by UpdateState, so OK means accepted with at
					// least one output line.
					result = m_iReturnCode == ConfiguratorReturnCode.Accepted ? DEC.DecDialogResults.OK : DEC.DecDialogResults.Cancel;
				}
			}
			else
			{
				// initialize parts client on part of bscsf since it'll know whether to or not.
				InitializePartsForConfigurationSession(CPSConfig);

				using (DECGraphic.CombinedProductSelectionAndDEC cpsForm = new DECGraphic.CombinedProductSelectionAndDEC(CPSConfig, ConfigurationSessionContexts.GeneralEditConfigurationFlow))
				{
					cpsForm.ShowDialog();
					UpdateState(cpsForm, CPSConfig, true);

					outputLineItemMasters = CPSConfig.OutputLineItemMasters;

					// Same rule as the steps branch: OK only when accepted with at least one
					// output line.
					result = m_iReturnCode == ConfiguratorReturnCode.Accepted ? DEC.DecDialogResults.OK : DEC.DecDialogResults.Cancel;
				}
			}
			return result;
		}

		private void RunCombinedProductSelectionAndDECForSingleNewLine(clsLineItemMaster baseLIM, out clsLineItemMaster outputLIM, CommonLibrary.IASIProgressCallback4 quoteOpenProgressDialog, string touchQuoteParamsSerialized, AWindowGroup startingWindowGroup)
		{
			// if were got touch params, restore them. else leave null
			TouchQuoteParameters touchQuoteParams = null;
			// An empty string is treated the same as null: no touch-quote parameters.
			if (!string.IsNullOrEmpty(touchQuoteParamsSerialized))
			{
				touchQuoteParams = new TouchQuoteParameters();
				touchQuoteParams.LoadSerialization(touchQuoteParamsSerialized);
			}

			// get list of LIMs from CPS app, then return the first one that gets made
			LineItemMasterList outList;
			// Multi-select is off, so at most the first output line is used.
			RunCombinedProductSelectionAndDECForNewLines(baseLIM, out outList, quoteOpenProgressDialog, touchQuoteParams, startingWindowGroup, false);
			// Order matters: outList can be null when the user cancels, so the return code must be
			// checked before Count is read.
			if (m_iReturnCode == ConfiguratorReturnCode.Accepted && outList.Count > 0)
			{
				outputLIM = outList[0];
			}
			else
			{
				outputLIM = null;
			}
		}

		// cleaner, streamlined method for both outputs
		private void UpdateState(DECGraphic.IConfigurationDEC form, DECGraphic.CombinedProductSelectionAndDECConfiguration formState, bool forEdit)
		{
			// A null form, as on a cancelled product list, or a null FormWasAccepted both count as
			// not accepted.
			bool formAccepted = form != null && form.FormWasAccepted.GetValueOrDefault();
			// At least one output line item master is what counts as "configs outputted"
			// throughout this method.
			bool configsOutputted = formState.OutputLineItemMasters != null && formState.OutputLineItemMasters.Count > 0;

			if (configsOutputted)
			{
				m_sToken = formState.Token;
				m_iToken = formState.TokenID;
				m_iNextMinorLineNumber = formState.NextMinorLineNumber;
                // Only edits carry the special-order approval flag back. New-line passes leave the
                // current value.
                if (forEdit) ForceQuoteSpecialOrderApproval = formState.ForceQuoteSpecialOrderApproval;

                if (m_lsBrandIDsUsed != null) // track all brand IDs the line items use
				{
					foreach (clsLineItemMaster resultLim in formState.OutputLineItemMasters)
					{
						if (!m_lsBrandIDsUsed.Contains(resultLim.BrandID)) m_lsBrandIDsUsed.Add(resultLim.BrandID);
					}
				}
			}
			else
			{
				// nothing new was created, data gets thrown out
				if (m_oUserConfigurationChanges != null) m_oUserConfigurationChanges.CancelTracking();
			}

			// grab new story objects, or change to the new quote's brand in using them if we're accepted and using new stories
			if (formAccepted)
			{
				// The current window group is replaced only on acceptance, and may become null.
				windowgroup = formState.WindowGroup;

				// make any needed brand switches (where we don't already know about the failure to begin with)
				if (windowgroup != null && windowgroup.DataAccess.CurrentBrandID != m_iCurrentBrandID) SwitchCurrentBrand(windowgroup.DataAccess);

				if (m_bRunNomenclaturePKTesting)
				{
					m_oNomenclaturePKTestData = BusinessLogicNomenclature.CreateNomenclaturePKTestData(m_dctDataAccess, m_ConfigAppObject, windowgroup);
				}
			}

			// Resulting code: a form code other than Accepted is passed through with its
			// supplement. Accepted with at least one output line gives Accepted. Accepted with an
			// empty or null output gives Cancel.
			if (formState.ReturnCode != ConfiguratorReturnCode.Accepted)
			{
				// late failure vs early failure?... regardless, the configurator speaks of failure.
				m_iReturnCode = formState.ReturnCode;
				m_sReturnCodeSupplement = formState.ReturnCodeSupplement;
			}
			else
			{
				// either we have accepted stories, or we don't
				if (configsOutputted)
				{
					m_iReturnCode = ConfiguratorReturnCode.Accepted;
					m_sReturnCodeSupplement = null;
				}
				else
				{
					m_iReturnCode = ConfiguratorReturnCode.Cancel;
					m_sReturnCodeSupplement = null;
				}
			}
		}

		// this works exactly the same as the other UpdateState, except it takes a ConfigurationSession instead of a CombinedProductSelectionAndDECConfiguration
		public void UpdateState(WeltaRia.BusinessLogic.ConfigurationSession session)
		{
			// A null session is rejected before any state is touched.
			if (session == null) throw new ArgumentNullException();

			bool configsOutputted = session.Parameters.OutputLineItemMasters != null && session.Parameters.OutputLineItemMasters.Count > 0;

			if (configsOutputted)
			{
				m_sToken = session.Parameters.Token;
				m_iToken = session.Parameters.TokenID;
				m_iNextMinorLineNumber = session.Parameters.NextMinorLineNumber;
				// Here the approval flag is always taken when lines were output, whatever kind of
				// session it was.
				ForceQuoteSpecialOrderApproval = session.Parameters.ForceQuoteSpecialOrderApproval;

				if (m_lsBrandIDsUsed != null) // track all brand IDs the line items use
				{
					foreach (clsLineItemMaster resultLim in session.Parameters.OutputLineItemMasters)
					{
						if (!m_lsBrandIDsUsed.Contains(resultLim.BrandID)) m_lsBrandIDsUsed.Add(resultLim.BrandID);
					}
				}
			}
			else
			{
				// nothing new was created, data gets thrown out
				if (m_oUserConfigurationChanges != null) m_oUserConfigurationChanges.CancelTracking();
			}

			// grab new story objects, or change to the new quote's brand in using them if we're accepted and using new stories
			// if we're here, we've already accepted our WG - DEC null happens when wizards or subconfigurators do the job

			windowgroup = session.Parameters.WindowGroup;

			// make any needed brand switches (where we don't already know about the failure to begin with)
			if (windowgroup != null && windowgroup.DataAccess.CurrentBrandID != m_iCurrentBrandID) 
				SwitchCurrentBrand(windowgroup.DataAccess);

			// Nomenclature test data is built only for an Accepted session. The other UpdateState
			// builds it whenever the form was accepted.
			if (m_bRunNomenclaturePKTesting && session.Parameters.ReturnCode == ConfiguratorReturnCode.Accepted)
			{
				m_oNomenclaturePKTestData = BusinessLogicNomenclature.CreateNomenclaturePKTestData(m_dctDataAccess, m_ConfigAppObject, windowgroup);
			}

			// set outputs
			if (session.Parameters.ReturnCode != ConfiguratorReturnCode.Accepted &&
				session.Parameters.ReturnCode != ConfiguratorReturnCode.Cancel)
			{
				// late failure vs early failure?... regardless, the configurator speaks of failure.
				m_iReturnCode = session.Parameters.ReturnCode;
				m_sReturnCodeSupplement = session.Parameters.ReturnCodeSupplement;
			}
			else
			{
				// either we have accepted stories, or we don't
				if (configsOutputted)
				{
					m_iReturnCode = ConfiguratorReturnCode.Accepted;
					m_sReturnCodeSupplement = null;
				}
				else
				{
					m_iReturnCode = ConfiguratorReturnCode.Cancel;
					m_sReturnCodeSupplement = null;
				}
			}
		}

		private bool isPerformanceDataRecorded()
		{
			return m_ConfigAppObject != null && m_ConfigAppObject.RecordPerformanceData;
		}

		private bool hasAddPerformanceDataObject()
		{
			return TormeVex.PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject != null;
		}
		#endregion

		#region ADDED FOR SELL ASSESSMENT

		/// <summary>
		/// updateStandard method
		/// </summary>		
		/// <returns></returns>
		public bool UpdateWindowStandard(ref string sXML, ref float Height, ref float Width, ref int HashCode, int WID)
        {
            throw new NotImplementedException(
                "out of date, use UpdateWindowStandard2"
                );
		}
		#endregion
	}
}
