/*
 * Copies, edits and updates the product knowledge of a quote's line item masters through a
 * configurator built from the form's current selections, then refreshes the quote display. Data
 * crosses each configurator call as a serialized string passed by ref; the returned string is
 * loaded into a new object, which replaces the one that was sent. Each path that gets a
 * configurator result calls ReleaseConfigurator and then AfterReleaseConfigurator before it
 * touches the quote. On success, margins are recalculated and the line item controls and totals
 * are redrawn through DisplayQuote, which rebuilds the rows and then recomputes token, toolbar and
 * totals.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using ZALDETIA.CallOldParadigm;
using ZALDETIA.CommonCode;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Localization.Resources;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.Controls.LineItemControl;
using ZALDETIA.CommonUI;
using ZALDETIA.Configurator;
using ZALDETIA.DataAccess.Localized;
using WeltaRia.ProgrammingPoints;
using WeltaRia.Security.WebServices.Client;
using WeltaRia.WebCommon;
using ZALDETIA.QuoteManagement;
using ParadigmPlusAppConfig = WeltaRia.ParadigmPlusAppConfig;
using Strings = WeltaRia.PKTestHarness.Resources.Strings;
using ZALDETIA.PriceBook.RemoteDataAccessSQL;
using ZALDETIA.UnitConfigurationDataAccess;

namespace WeltaRia.PKTestHarness
{
	using System.Linq;

	/// <summary>
	/// Summary description for FormNewTestHarness.
	/// </summary>
	public partial class FormNewTestHarness : Form
	{
		#region Private Methods

	    /// <summary> Copies a line item </summary>
		private bool CopyItem(clsLineItemMaster oLIM)
		{
			// The clone takes the quote's next master number. Master and child quantities reset to
			// 1, integration data is cleared and each child goes back to Pending, so the copy
			// starts as a fresh line.
			clsLineItemMaster copyLIM = oLIM.SmartClone( oQuote.NextLineItemMasterNumber);
			copyLIM.Quantity = 1;
			foreach (clsLineItem copyLI in copyLIM.LineItems)
			{
				copyLI.Quantity = 1;
				copyLI.IntegrationData = null;
				copyLI.productionStatus = ProductionStatus.Pending;
			}
			// ClassToLoad is set on the returned Clone(), not on the combo box's selected item.
			var cs = ((ConfiguratorStructPP) comboBoxPKVersion.SelectedItem).Clone();
			cs.ClassToLoad = copyLIM.ConfiguratorClass;
			var oConfigurator = CreateConfigurator(cs, copyLIM.BrandID, false, copyLIM, false);
			// Convert Line Item Master to serialized string
			var callConfigCopyParams = new CallConfiguratorCopyParams {LineItemMaster = copyLIM};
			// The configurator may rewrite the string it gets by ref, so copyLIM is rebuilt from
			// that string and the object built before the call is dropped.
			string serialization = callConfigCopyParams.GetSerialization();
			bool bRC = oConfigurator.UpdateLineItemMasterForCopy(ref serialization);
			// Create Line Item Master from string serialization
			callConfigCopyParams = new CallConfiguratorCopyParams();
			callConfigCopyParams.LoadSerialization(serialization);
			copyLIM = callConfigCopyParams.LineItemMaster;
			// The error text is read from the configurator before ReleaseConfigurator disposes it
			// and sets the variable to null.
			string errorMsg = bRC ? null : oConfigurator.ReturnCodeSupplement;
			ReleaseConfigurator(ref oConfigurator);
			AfterReleaseConfigurator();
			// Only a successful copy gets a margin and joins the quote and the control; on failure
			// nothing is added, and a message shows only if the configurator supplied text.
			if (bRC)
			{
				UpdateMargin(oQuote, copyLIM);
				oQuote.AddLineItemMaster(copyLIM);
				AddLineItem(copyLIM);
				return true;
			}
			if (!string.IsNullOrEmpty(errorMsg))
			{
				MessageBox.Show(this, errorMsg, Text);
			}
			return false;
		}

	    /// <summary> Update Line Item Master with PK Changes </summary>
		private bool UpdatePK (clsLineItemMaster line, bool answerUnansweredQuestions)
		{
			// The number is kept because the line variable is replaced by a deserialized object
			// below, and AfterUpdateExistingLine needs the number the line had before the update.
			int oldLineNumber = line.Number;
			var changesXML = "";
			var updatePKParams = new UpdateProductKnowledgeParams(line, changesXML, true) { AnswerUnansweredQuestions = answerUnansweredQuestions  };
			// updatePKParams comes back replaced by new params loaded from the configurator's
			// returned serialization.
			var retVal = UpdatePKRunConfigurator(ref updatePKParams, line);
			// De-serialize the updated line item master
			line = new clsLineItemMaster();
			// The line is rebuilt from the returned serialization even when the update failed; on
			// failure that rebuilt line is only selected in the control and not written back to
			// the quote.
			line.LoadSerialization(updatePKParams.SerializedLineItemMaster);
			changesXML = updatePKParams.ChangesXML;
			if (retVal)
			{
				AfterUpdateExistingLine(line, oldLineNumber);
			}
			else
			{
				wpfLineItemControl.LineItemContainer.SelectLineItemMaster(line);
			}
			// The prefix depends on the length of the returned changes text: on success, a
			// 10-character text picks UpdatePKResultSuccess and a 40-character text picks
			// UpdatePKResultSuccessWithMessages; a failure always picks UpdatePKResultFailure.
			var messagePrefix = retVal ? 
				( changesXML.Length < 25 ? Strings.UpdatePKResultSuccess :  Strings.UpdatePKResultSuccessWithMessages) 
				:  Strings.UpdatePKResultFailure;
			var message = messagePrefix + Environment.NewLine + Environment.NewLine + changesXML;
			ZALDETIABox.Show(message, Text, true);
			return retVal;
		}

		/// <summary>
		/// Runs the configurator for update product knowledge
		/// </summary>
		private bool UpdatePKRunConfigurator (ref UpdateProductKnowledgeParams updatePKParams, clsLineItemMaster line)
		{
			// The quote's PK attributes are refreshed before the configurator is created from
			// them.
			oQuote.UpdateLinePKAttributes();
			// Create the configurator using the selected configurator class
			var cs = ((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem).Clone();
			cs.ClassToLoad = line.ConfiguratorClass;
			var oConfigurator = CreateConfigurator(cs, line.BrandID, false, line, false);
			var serializedParams = updatePKParams.GetSerialization();
			// The configurator rewrites serializedParams by ref; it is loaded into a new params
			// object that replaces the caller's through the ref parameter.
			var retVal = oConfigurator.UpdateProductKnowledge(ref serializedParams);
			var newParams = new UpdateProductKnowledgeParams();
			newParams.LoadSerialization(serializedParams);
			updatePKParams = newParams;
			ReleaseConfigurator(ref oConfigurator);
			AfterReleaseConfigurator();
			return retVal;
		}

		/// <summary> Edit an existing line item </summary>
		private bool EditLineItem(clsLineItemMaster oLIM)
		{
			// PK attributes are refreshed first, as in UpdatePKRunConfigurator, and the old number
			// is kept for AfterUpdateExistingLine.
			oQuote.UpdateLinePKAttributes();
			int iLineNumber = oLIM.Number;

			// Create the configurator using the selected configurator class
			var cs = ((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem).Clone();
			cs.ClassToLoad = oLIM.ConfiguratorClass;

			#region TFS-6535
			// The ID stays -1 when no brand is selected, and only then may the configurator change
			// brands during the edit.
			int iSelectedBrandID = -1;
			if(this.cboBrands.SelectedIndex > -1)
			{
				iSelectedBrandID = ((TormeVex.Brands.Brand)this.cboBrands.SelectedItem).BrandID;
			}

			bool bAllowChangeBrandsOnEdit = (iSelectedBrandID < 0 ? true : false);
			#endregion TFS-6535

			IConfigurator oConfigurator = null;
			try
			{
				// Only MissingTestHarnessLocalDBException is caught here: it shows its message and
				// returns false; any other exception from creation propagates.
				oConfigurator = CreateConfigurator(cs, oLIM.BrandID, false, oLIM, bAllowChangeBrandsOnEdit);
			}
		    catch (MissingTestHarnessLocalDBException mtHarness)
			{
				MessageBox.Show(this, mtHarness.Message, Text);
				return false;
			}

		    #region Workflows
		    // The savings rules workflow is always requested; the global change workflow is added
		    // only when the app config or the user's security enables it and the workflow finds
		    // candidates for this line.
		    var options = UserConfigurationChangeWorkflows.CWSavingsRulesAfterEditChangesWorkFlow;

		    ZALDETIA.GlobalChanges.GCNewWorkFlow gcNewWorkFlow = null;
		    if (m_oAppObject != null && m_oSelectedUser != null &&
		        (m_oAppObject.AppConfig.EnableGlobalChangeFromConfigurator || m_oSelectedUser.ValidateSecurity("EnableGlobalChangeFromConfigurator")))
		    {
		        gcNewWorkFlow = new ZALDETIA.GlobalChanges.GCNewWorkFlow();
		        gcNewWorkFlow.Initialize(oQuote, m_oProgrammingPoints, m_oAppObject);
		        gcNewWorkFlow.GlobalChangesContext = ZALDETIA.GlobalChanges.GlobalChangesContext.NewItems;
		        // The workflow gets this delegate so it can create configurators through this
		        // form.
		        gcNewWorkFlow.CreateConfiguratorFromTestHarness = CreateConfiguratorForGlobalChange;
		        if (gcNewWorkFlow.HasCandidatesForGlobalChangeOnEdit(line: oLIM)) options |= UserConfigurationChangeWorkflows.GlobalChangeAfterEditWorkFlow;
		    }

		    // The configurator receives null when initialization returns no user changes.
		    var userConfigurationChanges = UserConfigurationChangesSessionData.InitializeUserConfigurationChanges(options, m_oAppObject, oQuote, false);
		    oConfigurator.UserConfigurationChangesSerialized = userConfigurationChanges != null ? userConfigurationChanges.GetSerialization() : null;
		    #endregion Workflows

		    // New child lines made during the edit are numbered from the quote's next line item
		    // number.
		    oConfigurator.NextMinorLineNumber = oQuote.NextLineItemNumber;
			// Create Line Item Master from string serialization
			var bRC = false;
			LineItemMasterList newLims = null;
			// A line with an assessment but no configuration is rebuilt from the assessment
			// instead of being edited; that path succeeds only when exactly one master comes back,
			// and an empty string or any other count leaves bRC false and oLIM unchanged.
			if (!oLIM.HasAssessmentWithoutConfiguration())
			{
                // BaseLIMObjectForNewLine is a template for extra masters, and AllowMultiSelect
                // lets the edit return several of them in LineItemMasterList.
                var configuratorLineItem = new ConfiguratorLineItemMasterParams
                {
                    LineItemMaster = oLIM,
                    BaseLIMObjectForNewLine = CreateLIMObjectForNewLine(oQuote)
                };
                var cliSerialized = configuratorLineItem.GetSerialization();
                oConfigurator.AllowMultiSelect = true;
				try
				{
					bRC = oConfigurator.EditLineItemMaster(ref cliSerialized);
				}
				catch
				{
					// A configurator that throws is still released before the error goes on.
					ReleaseConfigurator(ref oConfigurator);
					AfterReleaseConfigurator();
					throw;
				}
                // The returned serialization is loaded even when the edit returns false, so oLIM
                // becomes the configurator's version in both cases.
                configuratorLineItem.LoadSerialization(cliSerialized);
                newLims = configuratorLineItem.LineItemMasterList;
                oLIM = configuratorLineItem.LineItemMaster;
			}
			else
			{
				var limList = new LineItemMasterList{oLIM};
				var buildLimParams = limList.GetSerialization();
				var newLimParams = oConfigurator.BuildLineItemMastersFromAssessment(buildLimParams, false);
				if (!string.IsNullOrEmpty(newLimParams))
				{
					var newLimList = new LineItemMasterList();
					newLimList.LoadSerialization(newLimParams);
					if (newLimList.Count == 1)
					{
						oLIM = newLimList[0];
						bRC = true;
					}
				}
			}
		    // User changes are read only on success and before release disposes the configurator.
		    var userConfigurationChangesSerialized = bRC ? oConfigurator.UserConfigurationChangesSerialized : null;
			ReleaseConfigurator(ref oConfigurator);
			AfterReleaseConfigurator();
			// On failure the line is selected in the control and the quote is left as it was.
			if (!bRC)
			{
				wpfLineItemControl.LineItemContainer.SelectLineItemMaster(oLIM);
				return false;
			}
			AfterUpdateExistingLine(oLIM, iLineNumber);
			// Extra masters from a multi-select edit are added as new items after the edited line
			// is stored.
			if (newLims != null && newLims.Count > 0) AfterNewItems(newLims, false, false);

		    #region Global Change
		    // Returned changes go into the session data; the global change step runs only when the
		    // workflow was created and suggests changes, and it then recalculates margins for the
		    // whole quote and fully redisplays it.
		    if (!string.IsNullOrEmpty(userConfigurationChangesSerialized))
		    {
		        var userChangesCopy = new UserConfigurationChangeManager();
                userChangesCopy.LoadSerialization(userConfigurationChangesSerialized);
                UserConfigurationChangesSessionData.ProcessUserConfigurationChanges(userChangesCopy, m_oAppObject, oQuote);
		        if (gcNewWorkFlow != null)
		        {
		            if (userChangesCopy.HasSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChangeAfterEditWorkFlow))
		            {
		                List<clsLineItemMaster> changedLims;
                        gcNewWorkFlow.GlobalChangesAfterEditWorkflowForNonAssessment(oLIM, userChangesCopy.GetSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChangeAfterEditWorkFlow), this,
		                    out changedLims, -1F, true);
		                UpdateMargin(oQuote);
		                DisplayQuote(true);
		            }
		        }
		    }
		    #endregion Global Change
		    return true;
		}

	    /// <summary> Recalculate values and refresh Line Item Master display </summary>
        private void AfterUpdateExistingLine(clsLineItemMaster oLIM, int nLineNumber)
        {
            // The flag is false when the app object or its config is missing.
            bool useBestDiscountCodePct = m_oAppObject != null && m_oAppObject.AppConfig != null && m_oAppObject.AppConfig.UseBestDiscountCodePercentage;
			// With more than one child, each child whose margin preferences are not yet set gets
			// them set and its margin updated on its own, with the before and after programming
			// points when both the app object and the programming points exist.
			if (oLIM.LineItems.Count > 1)
			{
				foreach (clsLineItem oChildLI in oLIM.LineItems)
				{
					// The single child goes in a list because SetMarginPreferences and
					// Pricing.UpdateMargin take lists.
					var lineList = new System.Collections.ArrayList();
					if (!oChildLI.MarginPreferencesSet) lineList.Add(oChildLI);
					if (lineList.Count > 0)
					{
						SetMarginPreferences(oQuote, lineList, oLIM.BrandID);
						if (m_oAppObject != null && m_oProgrammingPoints != null)
						{
							BeforeUpdateMarginParameters bumInputParams = new BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes.LineItem, oQuote, oLIM, null, m_oAppObject, true);
							m_oProgrammingPoints.BeforeUpdateMargin(bumInputParams);
						}
						Pricing.UpdateMargin(lineList, oQuote.CustomerPriceItems, false, false, oQuote.MarkupType, oQuote.QuoteType, m_oAppObject.AppConfig.UseCustomerListPrice, true, false, m_bUseCustomerListPriceCodes, oQuote.CustomerListPriceCodePreferences, oQuote.DiscountCodePreferences, useBestDiscountCodePct, oLIM.BrandID,false,TwoStepCompanyMarkupPriceTypes.None,oQuote.TwoStepCompanyDiscounts);
						if (m_oAppObject != null && m_oProgrammingPoints != null)
						{
							AfterUpdateMarginParameters aumInputParams = new AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes.LineItem, oQuote, oLIM, null, m_oAppObject);
							m_oProgrammingPoints.AfterUpdateMargin(aumInputParams);
						}
					}
				}
			}
			// The whole master's margin is then updated, its row refreshed and the master written
			// back into the quote.
			UpdateMargin(oQuote, oLIM);
			wpfLineItemControl.LineItemContainer.RefreshLineItemMaster(oLIM.LineItemMasterID);
			oQuote.EditLineItemMaster(oLIM);
			// Figure out what to do with line item number
			if (oQuote.Status == QuoteStatus.New || oQuote.Status == QuoteStatus.Dissected)
			{
				oLIM.Number = nLineNumber;
			}
			else
			{
				if (oQuote.FirstOrderDate == System.DateTime.MinValue)
				{
					oQuote.ResetLineItemMasterNumber();
				}
				else
				{
					oLIM.Number = nLineNumber;
				}
			}
			// The full redisplay clears the control, so the line is selected again afterwards.
			DisplayQuote(true);
			wpfLineItemControl.LineItemContainer.SelectLineItemMaster(oLIM);
		}

		// use when editing and for update product knowledge and copy
		private IConfigurator CreateConfigurator (ConfiguratorStructPP CS, int iBrandID, bool creatingPKCache, clsLineItemMaster lineItemMaster = null, bool allowChangeBrandsOnEdit = false)
		{
			
			// Guid.Empty stands for no selected client.
			Guid Selectedclient = this.comboBoxClient.SelectedItem == null ? Guid.Empty : ((NameGUID)this.comboBoxClient.SelectedItem).ID;
			PreloadedUserClientQuote curContext = new PreloadedUserClientQuote();
			// The context is built from the form's current tools config, app object, quote, user,
			// client, price book, the date part of the effective date and the given master.
			curContext.Load(m_oToolsConfig, m_oAppObject, oQuote, m_oSelectedUser, Selectedclient, (clsPriceBook) comboBoxPriceBook.SelectedItem, dtEffectiveDate.Value.Date, lineItemMaster, null);
			CheckDBCache();
			// The brand list is null when all brands are allowed, otherwise the logged-in user's
			// brands; the Raptor flag needs its checkbox both enabled and checked.
			return UnitTestHelperRoutines.CreateConfigurator(GetConfiguratorDataAccessMode(), m_oToolsConfig, m_oAppObject, CS, iBrandID, curContext, creatingPKCache, this, GetCompiledDLLType(),
			        txtToken.Text, m_oPKDataCache, false, true, true, true, dtEffectiveDate.Value, dtMarkupDate.Value, GetPKDataMethod(), m_bAllBrandsAllowed ? null : m_oLoggedInUser.BrandIDs, allowChangeBrandsOnEdit, m_oProgrammingPoints, 
					cb_Raptor.Enabled && cb_Raptor.Checked, GetConfiguratorContext());
		}

        /// <summary> Release the configurator object and get the performance info </summary>
        private void ReleaseConfigurator(ref IConfigurator configurator)
		{
			// A null configurator is ignored. Performance info replaces oPPL only when it is
			// non-empty, and the caller's variable is set to null so it no longer points at the
			// disposed object.
			if (configurator != null)
			{
				if (configurator.PerformanceInfo != null && configurator.PerformanceInfo.Length > 0)
				{
					oPPL = new ParadigmPerformanceList();
					oPPL.LoadSerialization(configurator.PerformanceInfo);
				}
				configurator.Dispose();
				configurator = null;
			}
		}

	    /// <summary> Release the configurator object and get the performance info </summary>
		private void ReleaseConfigurator(ref WindowAndDoorConfigurator configurator)
		{
			if (configurator != null)
			{
				// The call goes through a local IConfigurator, so setting that local to null does
				// not clear the caller's typed variable; this line does that.
				IConfigurator tempConfigurator = (IConfigurator)configurator;
				ReleaseConfigurator(ref tempConfigurator);
				configurator = null;
			}
		}

	    /// <summary> Force garbage collection to free up some memory </summary>
		private void AfterReleaseConfigurator()
		{
			CheckDBCache();
			// CheckDBCache runs first, then a forced collection over every generation.
			GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced);
		}

	    /// <summary> Sets margin preferences for a Line Item Master </summary>
		private void SetMarginPreferences(clsQuotation quote, clsLineItemMaster lineItemMaster)
		{
			// The master's own children and brand are passed to the list overload.
			SetMarginPreferences(quote, lineItemMaster.LineItems, lineItemMaster.BrandID);
		}

	    /// <summary> Sets margin preferences for a list of line items </summary>
		private void SetMarginPreferences(clsQuotation quote, System.Collections.IEnumerable lineItemList, int brandID)
		{
			// Without an app object no preferences are set.
			if (m_oAppObject == null) return;
			
			// Set margin preferences
			foreach (clsLineItem line in lineItemList) {
				// The fourth argument is always false here.
				PricingShared.SetMarginPreferences(quote, line, false, m_oAppObject, brandID);
			}
		}

	    /// <summary> Get the selected line item or null if none selected </summary>
		private clsLineItem FindSelectedLI()
		{
			// Returns null when nothing is selected or the selected row carries no line item.
			clsLineItem oLI = null;
			if (wpfLineItemControl.LineItemContainer.SelectedLineItem != null)
			{
				if (wpfLineItemControl.LineItemContainer.SelectedLineItem.LineItem != null)
				{
					oLI = wpfLineItemControl.LineItemContainer.SelectedLineItem.LineItem;
				}
			}
			return oLI;
		}

	    /// <summary> Gets the selected Line Item Master or null if none selected</summary>
		private clsLineItemMaster FindSelectedLIM()
		{
			// Returns the master of the selected row, or null when no row is selected.
			clsLineItemMaster oLIM = null;
			// Get line item control
			if (wpfLineItemControl.LineItemContainer.SelectedLineItem != null)
			{
				oLIM = wpfLineItemControl.LineItemContainer.SelectedLineItem.LineItemMaster;
			}
			return oLIM;
		}

	    /// <summary> Give line item control the focus </summary>
		private void DeactivateChildControl()
		{
			// Focus moves to the toolbar, away from any child control.
			this.toolBar1.Focus();
		}

	    /// <summary> Add a Line Item Master </summary>
		private void AddLineItem(clsLineItemMaster oLIM)
		{
			// A null master is ignored. DisplayQuote(false) keeps the existing rows and only
			// refreshes token, toolbar buttons and totals.
			if (oLIM == null) return;
			wpfLineItemControl.LineItemContainer.AddLineItemMaster(oLIM);
			wpfLineItemControl.LineItemContainer.SelectLineItemMaster(oLIM);
			if (lineItemMasterContainer.LineItemControlPO != null)
			{
				lineItemMasterContainer.LineItemControlPO.AddLineItemMaster(oLIM);
			}
			// redisplay the line items - this is to fix the average markup problem
			DisplayQuote(false); //we are just adding one lineitem so, don't clear and re-display everything
		}

		/// <summary>
		/// Does nothing when the control has no settings; otherwise it flips dealer price
		/// visibility, syncs the menu items, redraws the columns and fully redisplays the quote.
		/// </summary>
		private void lineItemMasterContainer_ShowHideTotalDlrPrice(object sender, System.EventArgs e)
		{
			if (this.wpfLineItemControl.LineItemContainer.Settings != null)
			{
				this.wpfLineItemControl.LineItemContainer.Settings.DealerPriceVisible =  !this.wpfLineItemControl.LineItemContainer.Settings.DealerPriceVisible;
				this.lineItemMasterContainer.SetLineItemPriceMenuItems(this.wpfLineItemControl.LineItemContainer.Settings);
				this.wpfLineItemControl.LineItemContainer.ClearAllItems(true);
				this.wpfLineItemControl.LineItemContainer.ReDrawColumns(this.wpfLineItemControl.LineItemContainer.Settings.LineItemControlView);
				this.DisplayQuote(true);        
			}
		}

		private void lineItemMasterContainer_DisplayQuote()
		{
			DisplayQuote(true);
		}

		/// <summary>
		/// With true, both containers are cleared and refilled from the quote's masters in order,
		/// skipping null entries, and the PO control gets the quote first; token, toolbar and
		/// totals are refreshed in both cases.
		/// </summary>
		private void DisplayQuote(bool cleanLineItemControl)
		{
			if(cleanLineItemControl) //just as a "c" key action for example
			{
				// add line items to the line item control
				wpfLineItemControl.LineItemContainer.ClearAllItems(true);
				lineItemMasterContainer.ClearAllItems();
				DeactivateChildControl();
				if (lineItemMasterContainer.LineItemControlPO != null)
				{
					lineItemMasterContainer.LineItemControlPO.Quote = oQuote;
				}
				for (int i=0; i < oQuote.LineItemMasters.Count; i++)
				{
					clsLineItemMaster oLIM = oQuote.LineItemMasters[i];
					if (oLIM != null)
					{
						wpfLineItemControl.LineItemContainer.AddLineItemMaster(oLIM);
						if (lineItemMasterContainer.LineItemControlPO != null)
						{
							lineItemMasterContainer.LineItemControlPO.AddLineItemMaster(oLIM);
						}
					}
				}
			}
			//get the token for navigation
			txtToken.Text = GetToken(oQuote);
			//update the toolbar buttons based upon if accessories or variables are used
			UpdateToolbarButtons();
			//update the text boxes
			UpdateLineItemTotals(oQuote);
		}

		/// <summary>
		/// Returns the token of the first master that has a non-empty one, or an empty string when
		/// none does.
		/// </summary>
		private string GetToken(clsQuotation oQuote)
		{
			string sToken = "";
			foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
			{
				if (LIM.Token != null)
				{
					if (LIM.Token.Length > 0)
					{
						sToken = LIM.Token;
						break;
					}
				}
			}
			return sToken;
		}

		/// <summary>
		/// The image index depends only on whether the quote has managed accessories; nothing
		/// changes when there is no quote.
		/// </summary>
		private void UpdateToolbarButtons()
		{
			if (oQuote != null)
			{
				if (oQuote.ManagedAccessories.Count > 0)
				{
					ManagedAccessoriesButton.ImageIndex = 10;					
				}
				else
				{
					ManagedAccessoriesButton.ImageIndex = 11;
				}
			}
		}

		/// <summary>
		/// ComputeTotalExtendedPrices reads the container's freight, labor, sales tax and dealer
		/// charge totals as they stand when it runs; the lines after it assign those totals from
		/// the quote.
		/// </summary>
		private void UpdateLineItemTotals(clsQuotation oQuote)
		{
			ComputeTotalSalesNFreightNLabor(oQuote, true, true);
			ComputeTotalExtendedPrices(true, true, true);
			//Freight
			lineItemMasterContainer.TotalFreight = oQuote.TotalFreightCharges;
			//Sales Tax
			lineItemMasterContainer.TotalSalesTax = oQuote.TotalSalesTax;
			//Labor
			lineItemMasterContainer.TotalLabor = stCtrCustomPrice.TotalLaborCharge;
			// Dlr Cost Tax1
			lineItemMasterContainer.TotalDealerTax1 = oQuote.TotalDealerTax1;
			// Dlr Cost Tax2
			lineItemMasterContainer.TotalDealerTax2 = oQuote.TotalDealerTax2;
			// Dlr S/H Charge
			lineItemMasterContainer.TotalDealerSH = oQuote.TotalDealerSH;
			// Dlr H/D Charge
			lineItemMasterContainer.TotalDealerH = oQuote.TotalDealerH;
			// Dlr Misc Charge
			lineItemMasterContainer.TotalDealerMiscl = oQuote.TotalDealerMisc;
			//quote tax codes
			lineItemMasterContainer.TotalDlrTaxOverRide1 = oQuote.TotalDealerTax1OverRide;
			lineItemMasterContainer.TotalDlrTaxOverRide2 = oQuote.TotalDealerTax2OverRide;
			lineItemMasterContainer.TotalDlrSHOverRide = oQuote.TotalDealerSHOverRide;
			lineItemMasterContainer.TotalDlrHOverRide = oQuote.TotalDealerHOverRide;
			lineItemMasterContainer.TotalDlrMiscOverRide = oQuote.TotalDealerMiscOverRide;
			// The displayed totals are refreshed once every total has been assigned.
			lineItemMasterContainer.UpdateTotalPrices();
		}

		/// <summary>
		/// The flags choose which totals are reset and summed; the list price total is always reset
		/// and summed. For example, one child with Quantity 2 and ListPrice 50 adds 100 to
		/// TotalListPrice, and the setup list price is then added.
		/// </summary>
		private void ComputeTotalExtendedPrices(bool bCustomerPrice, bool bDealerPrice, bool bManufacturerPrice)
		{
			lineItemMasterContainer.TotalListPrice = 0;
			if (bCustomerPrice)
			{
				lineItemMasterContainer.SubTotalCustomerPrice = 0;
				lineItemMasterContainer.TotalCustomerPrice = 0;
			}
			if (bDealerPrice)
			{
				lineItemMasterContainer.SubTotalDealerPrice = 0;
				lineItemMasterContainer.TotalDealerPrice = 0;
			}
			if (bManufacturerPrice) lineItemMasterContainer.TotalManufacturerPrice = 0;

			// The customer total starts from freight, labor and sales tax before line prices are
			// added, while the customer subtotal holds only line prices plus setup charges.
			if (bCustomerPrice)
			{
				lineItemMasterContainer.TotalCustomerPrice += lineItemMasterContainer.TotalFreight;
				lineItemMasterContainer.TotalCustomerPrice += lineItemMasterContainer.TotalLabor;
				lineItemMasterContainer.TotalCustomerPrice += lineItemMasterContainer.TotalSalesTax;
			}
            foreach (clsLineItemMaster oLIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem oLI in oLIM.LineItems)
                {
                    if (bCustomerPrice)
                    {
                        lineItemMasterContainer.SubTotalCustomerPrice += oLI.CustomerExtendedPrice;
                        lineItemMasterContainer.TotalCustomerPrice += oLI.CustomerExtendedPrice;
                    }
                    if (bDealerPrice)
                    {
                        lineItemMasterContainer.SubTotalDealerPrice += oLI.DealerExtendedPrice;
                        lineItemMasterContainer.TotalDealerPrice += oLI.DealerExtendedPrice;
                    }
                    if (bManufacturerPrice)
                    {
                        lineItemMasterContainer.TotalManufacturerPrice += oLI.ManufacturerExtendedPrice;
                    }
                    lineItemMasterContainer.TotalListPrice += oLI.Quantity * oLI.ListPrice;
                }
            }
            // Setup charges are added once per quote, after every line item.
            lineItemMasterContainer.TotalListPrice += oQuote.SetupCharges.GetListPrice();
            if (bCustomerPrice)
			{
				lineItemMasterContainer.SubTotalCustomerPrice += oQuote.SetupCharges.GetCustomerPrice();
				lineItemMasterContainer.TotalCustomerPrice += oQuote.SetupCharges.GetCustomerPrice();
			}
			if (bDealerPrice)
			{
				lineItemMasterContainer.SubTotalDealerPrice += oQuote.SetupCharges.GetDealerPrice();
				// Dealer H, misc, S/H and both dealer taxes are the quote's totals: added once, as freight, labor and tax are to the customer total.
				lineItemMasterContainer.TotalDealerPrice += lineItemMasterContainer.TotalDealerH;
				lineItemMasterContainer.TotalDealerPrice += lineItemMasterContainer.TotalDealerMiscl;
				lineItemMasterContainer.TotalDealerPrice += lineItemMasterContainer.TotalDealerSH;
				lineItemMasterContainer.TotalDealerPrice += lineItemMasterContainer.TotalDealerTax1;
				lineItemMasterContainer.TotalDealerPrice += lineItemMasterContainer.TotalDealerTax2;
				lineItemMasterContainer.TotalDealerPrice += oQuote.SetupCharges.GetDealerPrice();
			}
			if (bManufacturerPrice)
			{
				// The manufacturer total gets the setup charges' list price.
				lineItemMasterContainer.TotalManufacturerPrice += oQuote.SetupCharges.GetListPrice();
			}
		}
		#endregion
	}
}
