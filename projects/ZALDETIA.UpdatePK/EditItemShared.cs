using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using ZALDETIA.ApplicationConfiguration.CustomProcess;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationPrefs;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.BraberenUI;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.PerformanceData;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.GlobalChanges;
using ZALDETIA.HelperClasses;
using ZALDETIA.IDataAccess;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using WeltaRia.SpecialOrder;
using ZALDETIA.QuoteManagement;
using ZALDETIA.UpdatePK.resources;
using ZALDETIA.WorkflowProject;
using DialogResult = System.Windows.Forms.DialogResult;

namespace ZALDETIA.UpdatePK
{
	public class EditItemShared
	{
		private clsApplicationObject m_oAppObject;

		private AProgrammingPoints m_oProgrammingPoints;

		private IWin32Window m_oParentControl;
        public EditItemShared(clsApplicationObject appObject, AProgrammingPoints programmingPoints, IWin32Window parent)
        {
	        m_oAppObject = appObject;
	        m_oProgrammingPoints = programmingPoints;
	        m_oParentControl = parent;
        }
        
        /// <summary>
        /// Builds several LIMs from one through the standard configurator, which is the first entry
        /// returned. Returns null when nothing was produced.
        /// </summary>
        public EditItemSharedResults CreateMultipleItemsFromLIM(clsQuotation quote, clsLineItemMaster lim)
        {
            var allConfiguratorStruct = (List<ConfiguratorStruct>)m_oAppObject.LocalDataAccess.GetAllConfigurators();
            ConfiguratorStruct csStandard = allConfiguratorStruct[0];
            Hashtable htAllConfiguratorData = new Hashtable();
            foreach (ConfiguratorStruct csConfigData in allConfiguratorStruct)
            {
	            // Hashtable.Add throws if two configurators share an ID.
	            htAllConfiguratorData.Add(csConfigData.ConfiguratorID, csConfigData);
            }
            CallConfigurator oCNP = new CallConfigurator(csStandard, m_oAppObject, m_oProgrammingPoints, quote,  htAllConfiguratorData);
            oCNP.UseLatestPK = true;

            clsLineItemMaster newLim = HelperClasses.LineItemMasterHelper.CreateLIMObjectForNewLine(quote ?? new clsQuotation(), false, m_oAppObject);

            LineItemMasterList newItems = oCNP.MakeMultipleLinesFromOneLIM(lim, newLim);
            EditItemSharedResults results = null;
            if (newItems != null && newItems.Count > 0)
            {
                AfterNewItems(quote, newItems, false, 0, 0, false, 0, out results);
            }
            return results;
        }

		/// <summary>
		/// Edits one LIM according to its configurator type: service, install, special-order or
		/// configurator. Returns whether the edit was applied. results collects what the screen
		/// must refresh.
		/// </summary>
		public bool EditItem(clsQuotation quote, clsLineItemMaster lim, clsLineItem selectedLI, DateTime startTimeOpenConfigurator, bool AllowMultiselect, float customerDiscount, bool readOnly, bool calledFromPurchaseView, bool allowGlobalChangesAfterEditWorkflow, bool cancelLineEnabled, out EditItemSharedResults results)
		{
			results = new EditItemSharedResults(quote);
			// Brand and ID are captured before the configurator or a hook can replace lim.
			// AfterEditItem needs the originals.
			var oldLIMId = lim.BrandID;
			var oldLineId = lim.LineItemMasterID;

			m_oAppObject.GetQuoteDirtyData(quote);
			// A veto ends the edit. With product-group dates on, a vetoed line already flagged
			// deleted is removed instead.
			if (!m_oProgrammingPoints.BeforeEditLineItem(quote, lim, m_oAppObject))
			{
				if (m_oAppObject.AppConfig.UseProductGroupDates && lim.Deleted)
				{
					DeleteItemPrivate(quote, lim, null, results);
				}
				return false;
			}
			// Every branch below reads LineItems[0], which this check guarantees exists.
			if (lim.LineItems.Count == 0)
			{
				return false;
			}

			ConfiguratorStructList configList = m_oAppObject.LocalDataAccess.GetAllConfigurators(true, false);

			bool lineEditSucceeded = false;
			bool pkVersionNotSupported = false;
			bool saveLineUnlocked = false;
			var exceptions = new List<int>();
			exceptions.Add(lim.BrandID);
			bool isRapidResponse = LIMHasRapidResponse(lim);
			// Special-order units go to the review screen when the user is a manufacturer or
			// engineer, the line has been approved or failed approval, or pending custom data may
			// be viewed.
			bool canCheckUpdatedLines = IsSpecialOrderUnit(lim) && (m_oAppObject.User.Manufacturer || IsLineApproved(lim, selectedLI) || IsLineApprovalFailed(lim, selectedLI) || m_oAppObject.User.ValidateSecurity("Engineer") || m_oAppObject.AppConfig.ViewPendingCustomData);
			SeparationsHelper.MPStatusCheckResult calnoVioStatus = SeparationsHelper.UpdateCalnoVioStatusInformationForLineItemMaster(quote, lim, m_oAppObject, false);
			// saveLineUnlocked means the configurator runs read-only on a clone, so nothing is
			// saved. The warning is shown only when the PK version is present and the user may use
			// it.
			if (lim.IsLocked)
			{
				if (m_oAppObject.LocalDataAccess.CheckForPKVersion(lim.ConfiguratorID, lim.ProductKnowledgeVer, false, false, exceptions) && CopyLineHelper.IHavePermissionToUsePK(m_oAppObject, lim.ConfiguratorVersion, false))
				{
					saveLineUnlocked = true;
					ZALDETIABox.Show(Strings.ThisLineIsLockedNoChangesWillBeSaved, Strings.Warning);
				}
			}
			else if (lim.HasManufacturerPriceLock() && !m_oAppObject.User.ValidateSecurity("CanEditLinesWithLockedManufacturerPrices"))
			{
				// Price-locked lines headed for special-order review skip the warning, because
				// that path handles them itself.
				if (!canCheckUpdatedLines)
				{
					if (m_oAppObject.LocalDataAccess.CheckForPKVersion(lim.ConfiguratorID, lim.ProductKnowledgeVer, false, false, exceptions) && CopyLineHelper.IHavePermissionToUsePK(m_oAppObject, lim.ConfiguratorVersion, false))
					{
						saveLineUnlocked = true;
						ZALDETIABox.Show(Strings.ThisLineIsLockedNoChangesWillBeSaved, Strings.Warning);
					}
				}
			}
			else if (!calnoVioStatus.Success)
			{
				// An unreachable or out-of-sync master point server also downgrades the edit to
				// read-only.
				saveLineUnlocked = true;
				ZALDETIABox.Show(Strings.TheCalnoVioServerCouldNotBeReached, Strings.Warning);
			}
			else if (calnoVioStatus.DataOutOfSync)
			{
				saveLineUnlocked = true;
				ZALDETIABox.Show(Strings.ChangesHaveBeenMadeSinceLastLineLoad, Strings.Warning);
			}

			bool addedAfterEngineering = false;
			if (quote.Status == QuoteStatus.WorkingWithEngineering && IsSpecialOrderUnit(lim))
			{
				// A line counts as added after engineering when it changed after the engineering
				// date or was never engineered. Only manufacturer users editing internally created
				// lines may still edit it.
				if (quote.EngineeringDate < lim.LastEngineeringTime || lim.LastEngineeringTime == DateTime.MinValue)
				{
					if(m_oAppObject.User.Manufacturer && ((clsLineItem)lim.LineItems[0]).CreatedByInternalUser)
					{
						ZALDETIABox.Show(Strings.ThisLineWasAddedAfterTheQuoteWasSenttoEngineeringAndCannotBeApprovedButCanBeEditedTheOtherLinesOfThisQuoteMustBeApprovedAndThisQuoteMustBeSentBackToEngineering, Strings.Warning);
					}
					else
					{
						ZALDETIABox.Show(Strings.ThisLineWasAddedAfterTheQuoteWasSentToEngineeringAndCannotBeApprovedOrEditedTheOtherLinesOfThisQuoteMustBeApprovedAndThisQuoteMustBeSentBackToEngineering, Strings.Warning);
						addedAfterEngineering = true;
					}
				}
			}

			if (addedAfterEngineering)
			{
				lineEditSucceeded = false;
			}
			else if (lim.MissingPK || (lim.IsLocked && !CopyLineHelper.IHavePermissionToUsePK(m_oAppObject, lim.ConfiguratorVersion)))
			{
				// Missing PK, or a locked line whose PK version the user may not use, cannot be
				// edited at all.
				lineEditSucceeded = false;
				ZALDETIABox.Show(HelperClasses.Resources.Strings.PermissionDeniedYouDoNotHaveThisPKVersion, Strings.Error);
			}
			else if (((clsLineItem)lim.LineItems[0]).ConfiguratorType == ConfiguratorTypes.ManualLineType && !m_oAppObject.User.ValidateSecurity("CustomLineItem"))
			{
				lineEditSucceeded = false;
				ZALDETIABox.Show(HelperClasses.Resources.Strings.PermissionDenied, Strings.Error);
			}
			else if (((clsLineItem)lim.LineItems[0]).ConfiguratorType == ConfiguratorTypes.Install)
			{
				var line = (clsLineItem)lim.LineItems[0];
				if(line.Installable == Installable.ManufacturerInstalled && m_oAppObject.User.ValidateSecurity("CanEditInstallLines"))
				{
					lineEditSucceeded = UpdateServiceLine(line, lim, quote, false, readOnly);	
				}
				else
				{
					ZALDETIABox.Show(HelperClasses.Resources.Strings.PermissionDenied, Strings.Error);
					lineEditSucceeded = false;
				}

			}
			else if (((clsLineItem)lim.LineItems[0]).ConfiguratorType == ConfiguratorTypes.ChargeLine)
			{
				lineEditSucceeded = false;
				ZALDETIABox.Show(HelperClasses.Resources.Strings.PermissionDenied, Strings.Error);
			}
			else if (((clsLineItem)lim.LineItems[0]).ConfiguratorType == ConfiguratorTypes.Discount)
			{
				lineEditSucceeded = false;
				ZALDETIABox.Show(Strings.YouCannotEditChargeLines, Strings.Error);
			}
			else if (((clsLineItem)lim.LineItems[0]).ConfiguratorType == ConfiguratorTypes.CancellationFee)
			{
				lineEditSucceeded = false;
				ZALDETIABox.Show(Strings.YouCanNotEditCancellationFees, Strings.Error);
			}
			else if (((clsLineItem)lim.LineItems[0]).ConfiguratorType == ConfiguratorTypes.ServiceOrder)
			{
				EditServiceOrderInfo serviceOrderInfo = new EditServiceOrderInfo(m_oAppObject, quote, lim);

				lineEditSucceeded = m_oProgrammingPoints.EditServiceOrder(serviceOrderInfo);
				if (lineEditSucceeded && !serviceOrderInfo.ServiceOrderEditedInProgrammingPoint)
				{
					clsLineItem lineItem = (clsLineItem)lim.LineItems[0];
					lineEditSucceeded = UpdateServiceLine(lineItem, lim, quote, false, readOnly);	
				}
			}
			else if (canCheckUpdatedLines)
			{
				// Special-order review runs on a clone when saveLineUnlocked is set.
				lineEditSucceeded = EditSpecialOrderItem(quote, lim, selectedLI, customerDiscount, saveLineUnlocked, calledFromPurchaseView, cancelLineEnabled, results);
			}
			else if (configList.Count > 0) // Not a service order
			{
				int iOriginalLineNumber = lim.Number;
				bool bReOrderQuote = m_oAppObject.User.ValidateSecurity("ReOrderQuote");
				bool useCustomerListPriceCodes = m_oAppObject.UseCustomerListPriceCodes(quote.ClientID);
				StopTypeEnum originalStopType = lim.StopType;
				string sBeforeValue = lim.UnitConfigurationHashCode;
				string sUpdatedConfiguration = string.Empty;
				// The snapshot holds the LIM quantity under the LIM ID, plus line and PO line
				// quantities. fBeforeQty is read from it.
				Dictionary<Guid, float> oBeforeQuantities = lim.SaveOffQuantities();
				float fBeforeQty = oBeforeQuantities[lim.LineItemMasterID];
				float maxQty = 0;
				bool emptyLine = false;
				// Only the first line is inspected. The loop always breaks after one pass.
				foreach (clsLineItem lItem in lim.LineItems)
				{
					if (lItem.Deleted || lItem.Canceled == CanceledStatus.Canceled)
					{
						emptyLine = true;
						break;
					}
					if (lItem.MaximumQtyEnabled)
					{
						maxQty = lItem.MaximumQty;
					}
					break;
				}

				//Get the configurator version information.
				ConfiguratorStruct csConfigData = new ConfiguratorStruct();
				Guid gConfiguratorID = lim.GetConfiguratorIDForUpdates();
				// The last matching configurator wins. No match leaves ConfiguratorID empty, which
				// is reported below, and the edit stays unsuccessful.
				foreach (ConfiguratorStruct csTemp in configList)
				{
					if (csTemp.ConfiguratorID == gConfiguratorID)
					{
						csConfigData = csTemp;
					}
				}
				if (csConfigData.ConfiguratorID == System.Guid.Empty)
				{
					ZALDETIABox.Show(Strings.CanTFindConfiguratorEntryForThisLineItems, Strings.Error);
				}
				else
				{
					// Snapshots by line index for the unchanged check in AfterEditItem. The lists
					// must keep LineItems order.
					List<double> listPriceBeforePK = new List<double>();
					List<double> DealerPriceBeforePK = new List<double>();
					List<clsNameValueVisibleList> DiscountsBeforePK = new List<clsNameValueVisibleList>();
					List<clsNameValueVisibleList> ModifiersBeforePK = new List<clsNameValueVisibleList>();

					foreach (clsLineItem lItem in lim.LineItems)
					{
						listPriceBeforePK.Add(lItem.ListPrice);
						DealerPriceBeforePK.Add(lItem.DealerPrice);
						DiscountsBeforePK.Add(lItem.Discounts);
						ModifiersBeforePK.Add(lItem.PricingModifiers);
					}

					List<String> roomsBeforePK = new List<string>(lim.LineItems.Count);
					foreach (clsLineItem lineItem in lim.LineItems)
					{
						roomsBeforePK.Add(lineItem.Room);
					}

					Dictionary<Guid, bool> PONumberToRRAllowed = new Dictionary<Guid, bool>();
					// Walks all nested lines and keeps the first rapid-response flag seen per PO
					// line ID.
					Stack sStack = new Stack(lim.LineItems);
					while (sStack.Count != 0)
					{
						clsLineItem line = (clsLineItem) sStack.Pop();
						if (line.POLineItem != null && !PONumberToRRAllowed.ContainsKey(line.POLineItem.POLineItemID))
						{
							PONumberToRRAllowed.Add(line.POLineItem.POLineItemID, line.POLineItem.RapidResponseAllowed);
						}
						foreach (clsLineItem childLine in line.LineItems)
						{
							sStack.Push(childLine);
						}
					}

					DialogResult dialogResult = DialogResult.OK;
					bool keepCustomerPrices = true;
					bool canModifyPricing = m_oAppObject.User.ValidateSecurity("EditDlrPrice") || m_oAppObject.User.ValidateSecurity("EditCustomPriceMods");
					bool keepPrices = true;
					if (lim.HasOverRiddenPrice(false))
					{
						dialogResult = FormPriceOverRide.DetermineIfKeepOverridePricesLine(lim, m_oAppObject.User.ApplicationPreferences, m_oAppObject.AppConfig, canModifyPricing, m_oParentControl, true, out keepPrices, out keepCustomerPrices);
					}
					// Declining the price-override dialog ends the edit with the line reselected.
					// AfterEditItem still runs with success false.
					if (dialogResult != DialogResult.OK)
					{
						results.LineToSelect = lim.LineItemMasterID;
					}
					else
					{
						CallConfigurator oCNP = null;
						// Read-only views, empty first lines, read-only quotes and already-ordered
						// rapid-response lines refresh margins through a read-only configurator
						// run.
						bool refreshMargin = (readOnly || lim.ConfiguratorReadOnly) || emptyLine || quote.ReadOnly;
						refreshMargin = refreshMargin || (isRapidResponse && quote.FirstOrderDate != System.DateTime.MinValue);
						var forceUpdateLine = m_oAppObject.AppConfig.ForceUpdatePKUponLIModification;
						// Service-order child quotes can opt out of the forced PK update through
						// either setting.
						if(forceUpdateLine && quote.ChildType == ChildQuoteTypes.ServiceOrder)
						{
							if (m_oAppObject.AppConfig.EditServiceLinesWithOriginalPK || m_oAppObject.AppConfig.ServiceOrdersSkipPKUpdate)
							{
								forceUpdateLine = false;
							}
						}

						var useOldPK = false;
						// useOldPK decides whether the configurator runs at all. It stays false
						// only when the user picks Cancel in the out-of-date dialog.
						if (!refreshMargin && forceUpdateLine)
						{
							if (IsLIMOutOfDate(lim, quote, csConfigData) || IsLIMInvalidDueToProductGroupDates(lim))
							{
								var limPastQuoteDates = IsLIMPastProductGroupQuoteDates(lim);
								var limPastShipDates = IsLIMPastProductGroupShipDates(lim);
								var limPastOrderDates = IsLIMPastProductGroupOrderDates(lim);

								var outOfDateDialog = new FENMEROMessageBox();
								outOfDateDialog.Caption = Strings.LineItemEdit;
								if (limPastQuoteDates)
								{
									outOfDateDialog.Text = string.Format(Strings.UpdatePKPastQuoteDate,
										lim.GetStartQuoteDate().ToShortDateString(), lim.GetStopQuoteDate().ToShortDateString());		
								}
								else if (limPastShipDates)
								{
									outOfDateDialog.Text = string.Format(Strings.UpdatePKPastShipDate,
										lim.GetStartShipDate().ToShortDateString(), lim.GetStopShipDate().ToShortDateString());	
								}
								else if (limPastOrderDates)
								{
									outOfDateDialog.Text = string.Format(Strings.UpdatePKPastOrderDate,
										lim.GetStartOrderDate().ToShortDateString(), lim.GetStopOrderDate().ToShortDateString());		
								}
								else
								{
									outOfDateDialog.Text = Strings.UpdatePK;	
								}
								
								var editButton = new FENMEROMessageBoxButton();
								editButton.IsCancelButton = false;
								editButton.Text = Strings.EditButtonText;
								editButton.Value = "Edit";
								editButton.HelpText = Strings.EditButtonHelpText;
								outOfDateDialog.AddButton(editButton);
								var viewButton = new FENMEROMessageBoxButton();
								viewButton.IsCancelButton = false;
								viewButton.Text = Strings.ViewButtonText;
								viewButton.Value = "View";
								viewButton.HelpText = Strings.ViewButtonHelpText;
								outOfDateDialog.AddButton(viewButton);
								var cancelButton = new FENMEROMessageBoxButton();
								cancelButton.IsCancelButton = true;
								cancelButton.Text = Strings.CancelButtonText;
								cancelButton.Value = "Cancel";
								cancelButton.HelpText = Strings.CancelButtonHelpText;
								outOfDateDialog.AddButton(cancelButton);

								// View opens read-only on the current PK. Edit, or any other
								// result, proceeds with forceUpdateLine still set, so the latest
								// PK is loaded.
								var buttonClicked = outOfDateDialog.Show();
								if (buttonClicked == "View")
								{
									forceUpdateLine = false;
									refreshMargin = true;
									useOldPK = true;
								}
								else if (buttonClicked == "Cancel")
								{
									useOldPK = false;
								}
								else
								{
									useOldPK = true;
								}
							}
							else
							{
								useOldPK = true;
							}
						}
						else
						{
							useOldPK = true;
						}
						LineItemMasterList newLines = null;
						GCNewWorkFlow meLimEditor = null;
						UserConfigurationChangeWorkflows configurationChanges = UserConfigurationChangeWorkflows.None;
						if (useOldPK)
						{
							// A hook may take over the edit. Its result replaces lim, and
							// pkVersionNotSupported is passed on as the intercepted flag.
							InsteadOfLineItemEditParameter insteadOfLineItemEditParameter = new InsteadOfLineItemEditParameter(m_oAppObject, quote, lim);
							insteadOfLineItemEditParameter.ParentConfiguratorType = null;
							insteadOfLineItemEditParameter.ParentWindowHandle = Process.GetCurrentProcess().MainWindowHandle;
							insteadOfLineItemEditParameter.ConfiguratorStructure = csConfigData;
							m_oProgrammingPoints.InsteadOfLineItemEdit(insteadOfLineItemEditParameter);

							if (insteadOfLineItemEditParameter.InterceptedLineItemEdit)
							{
								lineEditSucceeded = insteadOfLineItemEditParameter.LineItemChanged;
								pkVersionNotSupported = true;
								lim = ((BaseLineItemMasterProgrammingPointParams)insteadOfLineItemEditParameter).LineItemMaster;
								if (insteadOfLineItemEditParameter.NewLineItems != null && insteadOfLineItemEditParameter.NewLineItems.Count > 0)
								{
									newLines = insteadOfLineItemEditParameter.NewLineItems;
								}

								if (lineEditSucceeded && insteadOfLineItemEditParameter.AdditionalLinesEdited != null)
								{
									foreach (clsLineItemMaster additionalLim in insteadOfLineItemEditParameter.AdditionalLinesEdited)
									{
										// Extra lines edited by the hook are finished with
										// forceChangeLine true and no snapshots, so each one is
										// fully repriced.
										AfterEditItem(true, additionalLim, customerDiscount, quote, bReOrderQuote, additionalLim.BrandID, useCustomerListPriceCodes, additionalLim.LineItemMasterID, keepPrices, "", 0, 0, null, null, null, null, null, null, 
											additionalLim.Number, pkVersionNotSupported, oCNP, csConfigData, 0, null, null, true, calledFromPurchaseView, cancelLineEnabled, results);
									}
								}
							}
							else
							{ // If programming point intercept didn't occur, carry on

								lineEditSucceeded = false;
								Hashtable htAllConfiguratorData = new Hashtable();
								foreach (ConfiguratorStruct csConfigData2 in configList)
								{
									htAllConfiguratorData.Add(csConfigData2.ConfiguratorID, csConfigData2);
								}

								oCNP = new CallConfigurator(csConfigData, m_oAppObject, m_oProgrammingPoints, quote, htAllConfiguratorData);

								configurationChanges = UserConfigurationChangeWorkflows.PreferenceUpdates;
								if (allowGlobalChangesAfterEditWorkflow)
								{
									meLimEditor = new GCNewWorkFlow();
									meLimEditor.Initialize(quote, m_oProgrammingPoints, m_oAppObject);
									if (meLimEditor.HasCandidatesForGlobalChangeOnEdit(lim))
									{
										configurationChanges |= UserConfigurationChangeWorkflows.GlobalChanges;
									}
								}
								oCNP.UserConfigurationChanges = UserConfigurationChangesSessionData.InitializeUserConfigurationChanges(configurationChanges, m_oAppObject, quote);

								if (m_oParentControl != null)
								{
									oCNP.ParentWindowHandle = m_oParentControl.Handle;
								}

								// Any read-only run also disables loading the latest PK.
								bool readOnlyWillBeSent = saveLineUnlocked || refreshMargin;
								oCNP.UseLatestPK = !readOnlyWillBeSent && forceUpdateLine;
								clsLineItemMaster limNew;
								// Cloning keeps the configurator's read-only pass from touching
								// the quote's line. lim is not replaced afterwards.
								if (saveLineUnlocked)
								{ //If they user does not have permission to edit the PK, make a clone, run it
									//through configurator as READONLY and unlock it. Then do globals and suggestions.
									limNew = lim.SmartClone(lim.Number);
								}
								else
								{
									limNew = lim;
								}

								var originalLineId = limNew.LineItemMasterID;
								// Assessments without configuration are rebuilt from the
								// assessment instead of opening the configurator.
								if (!lim.HasAssessmentWithoutConfiguration())
								{
									var args = new CallConfiguratorEditParams();
									args.KeepCustomerPrices = keepCustomerPrices;
									args.KeepPrices = keepPrices;
									args.LineItemMaster = limNew;
									args.LockMullType = false;
									args.ReadOnly = readOnlyWillBeSent;
									args.UpdatePreferences = true;
									args.PreferenceConfiguration = m_oAppObject.RetrievePreferenceGroups(quote.ClientID, quote.ParentClientID);
									args.ConfiguratorCalledFromPurchaseView = calledFromPurchaseView;
									args.ConfigurationSessionPerformanceData.ConfiguratorLaunchedTime = startTimeOpenConfigurator;
									args.AllowMultiSelect = AllowMultiselect;
									args.AllowChangeBrandOnEdit = true;
									if (AllowMultiselect)
									{
										args.BaseLIMObjectForNewLine = LineItemMasterHelper.CreateLIMObjectForNewLine(quote, calledFromPurchaseView, m_oAppObject);
									}
									lineEditSucceeded = oCNP.CallConfiguratorEditLineItemMaster(args);
									if (!saveLineUnlocked)
									{
										lim = args.LineItemMaster;
									}

									// The preference update is gated on args.UpdatePreferences,
									// which is set to true above.
									if (args.UpdatePreferences)
									{
										//update the quote preferences
										UpdateQuotePreferences(quote, args.UpdatedPreferences);
									}

									newLines = args.AdditionalLines;
								
									if (AddPerformanceDataStatic.AddPerformanceDataObject != null)
									{
										if (newLines != null)
										{
											for (int i = 0; i < newLines.Count; i++)
											{
												// Performance records count only lines the
												// configurator added, not the edited line itself.
												if (originalLineId != newLines[i].LineItemMasterID)
												{
													AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(OperationType.Configure, true, (ConfiguratorTypes)csConfigData.ConfiguratorType, null, false, string.Empty, newLines[i].BrandID);
												}
											}
										}
									}
								}
								else
								{
									LineItemMasterList newLims = new LineItemMasterList();
									newLims.Add(limNew);

									LineItemMasterList newLimsOut;
									lineEditSucceeded = oCNP.BuildLineItemMastersFromAssessment(newLims, out newLimsOut, calledFromPurchaseView, readOnlyWillBeSent);
									if (lineEditSucceeded)
									{
										if (newLimsOut != null && newLimsOut.Count > 0)
										{
											lim = newLimsOut[0];
										}
									}
								}
							}
						}

						// Runs even for failed or cancelled edits. AfterEditItem then just
						// reselects the line and returns false.
						lineEditSucceeded = AfterEditItem(lineEditSucceeded, lim, customerDiscount, quote, bReOrderQuote, oldLIMId, useCustomerListPriceCodes, oldLineId, keepPrices, sBeforeValue, fBeforeQty, originalStopType, roomsBeforePK, listPriceBeforePK, DealerPriceBeforePK, DiscountsBeforePK, ModifiersBeforePK, PONumberToRRAllowed, 
							iOriginalLineNumber, pkVersionNotSupported, oCNP, csConfigData, maxQty, oBeforeQuantities, newLines, false, calledFromPurchaseView, cancelLineEnabled, results);

						// oCNP is null when a hook intercepted the edit, so configuration-change
						// processing and global changes are skipped.
						if (lineEditSucceeded && oCNP != null)
						{
							UserConfigurationChangesSessionData.ProcessUserConfigurationChanges(oCNP.UserConfigurationChanges, m_oAppObject, quote);
							if (meLimEditor != null && oCNP.UserConfigurationChanges != null)
							{
								if (oCNP.UserConfigurationChanges.HasSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChanges))
								{
									Form currentForm = null;
									if (m_oParentControl != null)
									{
										// FromChildHandle returns null for windows not owned by a
										// Windows Forms control. The global-change workflow then
										// runs without an owner form.
										var control = Control.FromChildHandle(m_oParentControl.Handle);
										if (control != null)
										{
											currentForm = control.FindForm();
										}
									}
									meLimEditor.GlobalChangesAfterEditWorkflowForNonAssessment(lim,
										oCNP.UserConfigurationChanges.GetSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChanges),
										currentForm, out var globallyChangedLims, customerDiscount, keepPrices, keepCustomerPrices);

									if (globallyChangedLims != null && globallyChangedLims.Count > 0)
									{
										foreach (var globalChangeLim in globallyChangedLims)
										{
											results.GloballyChangedLines.Add(globalChangeLim.LineItemMasterID);
										}
										results.DisplayQuote = true;
										results.QuoteSetDirty = true;
									}
								}
							}
						}
					}
				}
			}
			// Runs on every path past the two early returns, including failures.
			m_oProgrammingPoints.AfterEditLineItemAttempt(quote, lim, m_oAppObject, lineEditSucceeded);

			// The quote-wide update runs only when results report a change.
			if(results.AnyChanges)
			{
				UpdateQuoteAfterLineChanges(quote, customerDiscount);
			}
			return lineEditSucceeded; 
		}

		/// <summary>
		/// Finishes an edit: pricing, margins, hooks and renumbering. If nothing material changed
		/// (keepDetails), the line is only reselected and the quote is left unrepriced and not
		/// marked dirty.
		/// </summary>
		private bool AfterEditItem(bool success, clsLineItemMaster lim, float customerDiscount, clsQuotation quote, bool bReOrderQuote, int iOriginalBrandID, bool bUseCustomerListPriceCodes, Guid gOriginalLineItemMasterID, bool bKeepPrices, string sBeforeValue, float fBeforeQty, StopTypeEnum eBeforeStopType, List<string> lRooms, List<double> lListPrice, List<double> lDealerPrice, List<clsNameValueVisibleList> lDiscounts, List<clsNameValueVisibleList> lModifiers, Dictionary<Guid, bool> PONumberToRRAllowed, int nLineNumber, bool bInterceptedEdit, CallConfigurator oCNP, ConfiguratorStruct oCS, float fBeforeMaxQty, Dictionary<Guid, float> oBeforeQuantities, LineItemMasterList oAdditionalLineItems, bool forceChangeLine, bool calledFromPurchaseView, bool cancelLineEnabled, EditItemSharedResults results)
		{

			// Failed, locked or missing-PK edits only reselect the line and return false, so
			// callers can pass an unsuccessful edit through here unconditionally.
			if (!success || lim.IsLocked || lim.MissingPK)
			{
				results.LineToSelect = lim.LineItemMasterID;
				return false;
			}

			if (HelperClasses.PricingHelper.CanUpdateQuoteDiscount(customerDiscount, quote, m_oAppObject, bReOrderQuote))
			{
				Pricing.UpdatePricing(lim, customerDiscount, m_oAppObject.AppConfig.DiscountUserEnteredParts);
			}
			foreach (clsLineItem lineItem in lim.LineItems)
			{
				if (!lineItem.MarginPreferencesSet)
				{
					WeltaRia.PricingShared.SetMarginPreferences(quote, lineItem, true, m_oAppObject, lim.BrandID);
				}
				if (quote.CanContainReturns(m_oAppObject.AppConfig.AllowReturnsOnServiceOrders) &&
				    lineItem.Quantity < 0)
				{
					lim.ReturnLIM = ReturnLIMTypes.ReturnLIM;
				}
			}

			BeforeUpdateMarginParameters beforeUpdateMarginParameters = new BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes.LineItemMaster, quote, lim, null, m_oAppObject, true);
			m_oProgrammingPoints.BeforeUpdateMargin(beforeUpdateMarginParameters);
			m_oAppObject.UpdateMarginFromQuote(lim, quote, true, bUseCustomerListPriceCodes);
			AfterUpdateMarginParameters afterUpdateMarginParameters = new AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes.LineItemMaster, quote, lim, null, m_oAppObject);
			m_oProgrammingPoints.AfterUpdateMargin(afterUpdateMarginParameters);

			String sSuggestedChanges = lim.UnitConfigurationHashCode;
			float fAfterQty = lim.Quantity;

			// forceChangeLine forces the full path. It also keeps the snapshot lists from being
			// read, which is why callers passing it may give null for them.
			var keepDetails = !forceChangeLine;
			if (keepDetails)
			{
				// An empty configuration hash never counts as unchanged. The line count must match
				// the snapshot because the comparisons below are by index.
				keepDetails = bKeepPrices && sBeforeValue == sSuggestedChanges && (!string.IsNullOrEmpty(sSuggestedChanges)) && fBeforeQty == fAfterQty && eBeforeStopType == lim.StopType && lim.LineItems.Count == lRooms.Count;
			}
			if (keepDetails)
			{
				for (int i = 0; i < lRooms.Count; i++)
				{
					if (((clsLineItem)lim.LineItems[i]).Room != lRooms[i])
					{
						keepDetails = false;
						break;
					}
				}
			}
			if (keepDetails)
			{

				// Prices, discounts and modifiers are compared position by position with the
				// snapshot taken in EditItem. Reordering lines counts as a change.
				for (int i = 0; i < lListPrice.Count; i++)
				{
					if (((clsLineItem)lim.LineItems[i]).ListPrice != lListPrice[i])
					{
						keepDetails = false;
						break;
					}
				}

				for (int i = 0; i < lDealerPrice.Count; i++)
				{
					if (((clsLineItem)lim.LineItems[i]).DealerPrice != lDealerPrice[i])
					{
						keepDetails = false;
						break;
					}
				}
			}
			if (keepDetails)
			{
				for (int i = 0; i < lDiscounts.Count; i++)
				{
					clsLineItem lItem = (clsLineItem)lim.LineItems[i];
					clsNameValueVisibleList nvList = (clsNameValueVisibleList)lDiscounts[i];
					if (lItem.Discounts.Count != nvList.Count)
					{
						keepDetails = false;
						break;
					}
					for (int j = 0; j < nvList.Count; j++)
					{
						clsNameValueVisible nv = (clsNameValueVisible)nvList[j];
						clsNameValueVisible nv2 = (clsNameValueVisible)lItem.Discounts[j];
						// Every listed field must match for a discount to count as unchanged. A
						// field left out of this list is ignored when deciding whether to reprice.
						if (nv.Name != nv2.Name || nv.Value != nv2.Value || nv.Custom != nv2.Custom || nv.Grouper != nv2.Grouper || nv.ModItemNumber != nv2.ModItemNumber || nv.ModOverrideType != nv2.ModOverrideType || nv.ModQuantity != nv2.ModQuantity || nv.Override != nv2.Override || nv.PromotionID != nv2.PromotionID || nv.SequenceID != nv2.SequenceID || nv.Visible != nv2.Visible)
						{
							keepDetails = false;
							break;
						}
					}
				}
			}

			if (keepDetails)
			{
				for (int i = 0; i < lModifiers.Count; i++)
				{
					clsLineItem lItem = (clsLineItem)lim.LineItems[i];
					clsNameValueVisibleList nvList = (clsNameValueVisibleList)lModifiers[i];
					if (lItem.PricingModifiers.Count != nvList.Count)
					{
						keepDetails = false;
						break;
					}
					for (int j = 0; j < nvList.Count; j++)
					{
						clsNameValueVisible nv = (clsNameValueVisible)nvList[j];
						clsNameValueVisible nv2 = (clsNameValueVisible)lItem.PricingModifiers[j];
						if (nv.Name != nv2.Name || nv.Value != nv2.Value || nv.Custom != nv2.Custom || nv.Grouper != nv2.Grouper || nv.ModItemNumber != nv2.ModItemNumber || nv.ModOverrideType != nv2.ModOverrideType || nv.ModQuantity != nv2.ModQuantity || nv.Override != nv2.Override || nv.PromotionID != nv2.PromotionID || nv.SequenceID != nv2.SequenceID || nv.Visible != nv2.Visible)
						{
							keepDetails = false;
							break;
						}
					}
				}
			}

			if (keepDetails)
			{
				Stack sStack = new Stack(lim.LineItems);
				while (sStack.Count != 0 & keepDetails)
				{
					clsLineItem line = (clsLineItem)sStack.Pop();
					if (line.POLineItem != null)
					{
						bool childRR = false;
						// A PO line missing from the snapshot, or one whose rapid-response
						// allowance changed, forces the full path. Children are only walked below
						// unchanged PO lines.
						if (PONumberToRRAllowed.TryGetValue(line.POLineItem.POLineItemID, out childRR))
						{
							if (line.POLineItem.RapidResponseAllowed != childRR)
							{
								keepDetails = false;
							}
							else
							{
								foreach (clsLineItem childLine in line.LineItems)
								{
									sStack.Push(childLine);
								}
							}
						}
						else
						{
							keepDetails = false;
						}
					}
				}
			}

            // Lines with an assessment unit configuration always take the full path.
            if (keepDetails && lim.TouchQuote.HasAssessmentUnitConfiguration())
            {
                keepDetails = false;
            }

			var maximumQuantity = 0f;
			if (keepDetails)
			{
                results.LineToSelect = lim.LineItemMasterID;
			}
			else
            {
	            // A veto from AfterEditLineItem returns false before the quote is updated, but
	            // pricing and margins were already applied to lim above.
	            if (!m_oProgrammingPoints.AfterEditLineItem(quote, lim, m_oAppObject))
	            {
		            return false;
	            }

                quote.EditLineItemMaster(lim);

                // The edited line is removed from this list. It is then passed to the
                // tiered-promotion update separately from the full brand list.
                LineItemMasterList oLineItemMasterList = quote.GetLineItemMastersToReprice(lim.BrandID, true);
                if (oLineItemMasterList.Contains(lim))
                {
	                oLineItemMasterList.Remove(lim);
                }

                HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, bUseCustomerListPriceCodes, quote.GetLineItemMastersToReprice(lim.BrandID), lim.BrandID, true, oLineItemMasterList);

                OnLineItemEdit(quote, lim.LineItemMasterID);
                results.EditedLine = lim.LineItemMasterID;
                results.QuoteSetDirty = true;


                WeltaRia.ProgrammingPoints.UpdateCustomColorInfo colorInfo = new WeltaRia.ProgrammingPoints.UpdateCustomColorInfo(m_oAppObject, quote);
                if (!m_oProgrammingPoints.UpdateCustomColor(colorInfo))
                {
	                return false;
                }

                // In Work and Planning, ResetNumberAfterDelete or a never-ordered, non-PO quote
                // renumbers every line. Otherwise the original line number is restored. In other
                // statuses, ResetNumberAfterDelete is ignored.
                if (quote.Status == QuoteStatus.Work || quote.Status == QuoteStatus.Planning)
                {
	                if (m_oAppObject.AppConfig.ResetNumberAfterDelete || (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO))
		                quote.ResetLineItemMasterNumber();
	                else
		                lim.Number = nLineNumber;
                }
				else
				{
					if (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO)
						quote.ResetLineItemMasterNumber();
					else
						lim.Number = nLineNumber;
				}
                results.DisplayQuote = true;
                // Intercepted edits have no configurator session, so there is no performance data
                // to show.
                if (!bInterceptedEdit)
                {
                    if (oCNP.PreformanceData != null && oCNP.PreformanceData.Trim().Length > 0)
                    {
                        PerformanceListViewer plViewer = new PerformanceListViewer(oCNP.PreformanceData);
                        plViewer.ShowDialog(m_oParentControl);
                    }
                }
			}
			
			if(oAdditionalLineItems != null && oAdditionalLineItems.Count > 0)
			{
				AfterNewItemsPrivate(quote, oAdditionalLineItems, false, lim.DealerVendor.VendorID, -1, calledFromPurchaseView, customerDiscount, results);
			}

			// lim can be a different object from the quote's copy. Changed special-order documents
			// are copied across, and the edit is then treated as a change.
			if(keepDetails && lim.HasSpecialOrderUnit())
			{
				for(int j = 0; j < quote.LineItemMasters.Count; j++)
				{
					if(quote.LineItemMasters[j].LineItemMasterID == lim.LineItemMasterID)
					{
						foreach(clsLineItem ln in lim.LineItems)
						{
							foreach(clsLineItem ln2 in (quote.LineItemMasters[j]).LineItems)
							{
								if (ln2.LineItemID == ln.LineItemID && !ln.SpecialOrderChangesDocument.Equals(ln2.SpecialOrderChangesDocument))
								{
									ln2.SpecialOrderChangesDocument = ln.SpecialOrderChangesDocument;
									keepDetails = false;
								}
							}
						}
						// No document differed, so nothing is marked edited.
						if (keepDetails)
							break;
						results.EditedLine = lim.LineItemMasterID;
						results.QuoteSetDirty = true;
						break;
					}
				}
			}

			if(!keepDetails)
			{
				foreach(clsLineItem lineItem in lim.LineItems)
				{
					if (lineItem.MaximumQtyEnabled && lineItem.MaximumQty > 0)
					{
						maximumQuantity = lineItem.MaximumQty;
					}
				}
				// Notes, comments and linear-footage units are never requantified here.
				if (oCS.ConfiguratorType != (int)ConfiguratorTypes.Note && oCS.ConfiguratorType != (int)ConfiguratorTypes.Comment && oCS.ConfiguratorType != (int)ConfiguratorTypes.LinearFootageUnit)
				{
					if (lim.Quantity != fBeforeQty || (maximumQuantity > 0 && maximumQuantity != fBeforeMaxQty))
					{
						foreach(clsLineItem lineItem in lim.LineItems)
						{
							if (lim.Quantity != 0)
							{
								// Multipliers become each line's share of the new LIM quantity.
								// Example: line 8 and LIM 4 give 2; a zero LIM gives 0.
								lineItem.Multiplier = lineItem.Quantity/lim.Quantity;
							}
							else
							{
								lineItem.Multiplier = 0;
							}
						}
						if (oBeforeQuantities != null)
						{
							// forceRun is true when the maximum quantity changed, even if the
							// total did not.
							RunChangeQuantity(lim, quote, oBeforeQuantities, lim.Quantity, false, !(maximumQuantity == fBeforeMaxQty), customerDiscount, cancelLineEnabled, calledFromPurchaseView, results);
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Opens the special-order form, editable or read-only depending on permissions, and
		/// applies the result. useClone makes the form work on copies of the line and quote.
		/// </summary>
		private bool EditSpecialOrderItem(clsQuotation quote, clsLineItemMaster lim, clsLineItem selectedLI, float customerDiscount, bool useClone, bool calledFromPurchaseView, bool cancelLineEnabled, EditItemSharedResults results)
		{
			int iOriginalBrandID = lim.BrandID;
			Guid gOriginalLineItemMasterID = lim.LineItemMasterID;
			bool success = false;
			bool bUseCustomerListPriceCodes = m_oAppObject.UseCustomerListPriceCodes(quote.ClientID);
			int iOriginalLineNumber = lim.Number;
			String sBeforeValue = lim.UnitConfigurationHashCode;
			String sUpdatedConfiguration = string.Empty;
			Dictionary<Guid, float> oBeforeQuantities = lim.SaveOffQuantities();
			float fBeforeQty = oBeforeQuantities[lim.LineItemMasterID];
			float fBeforeMaxQty = 0;
			float fAfterMaxQty = 0;
			bool forceCopy = true;

			if (quote == null)
			{
				forceCopy = false;
			}

			// The maximum before the edit comes from the first line that is neither deleted nor
			// canceled.
			foreach(clsLineItem lItem in lim.LineItems)
			{
				if(!lItem.Deleted && lItem.Canceled != CanceledStatus.Canceled)
				{
					if (lItem.MaximumQtyEnabled)
					{
						fBeforeMaxQty = lItem.MaximumQty;
					}
					break;
				}
			}

			// All change documents are joined with a separator so that a change in any line is
			// caught by one string compare.
			String sOriginalSpecialOrderChanges = string.Empty;
			foreach (clsLineItem ln in lim.LineItems)
			{
				sOriginalSpecialOrderChanges += ln.SpecialOrderChangesDocument + "|||";
			}

			String sUpdatedSpecialOrderChanges = string.Empty;

			// If you can edit the special order, open the form for editing
			if (CanEditSpecialOrderUnit() || m_oAppObject.User.Manufacturer)
			{
				clsLineItem specOrderLine = null;
				if (lim.SpecialOrderLineCount() == 1 || selectedLI == null)
				{
					specOrderLine = (clsLineItem)lim.LineItems[0];
				}
				else
				{
					specOrderLine = selectedLI;
				}
				// The copy takes the IDs of the source tree so the form can match lines by ID.
				clsLineItem line = new clsLineItem(specOrderLine);
				CopyLineItemIDs(line, specOrderLine);
				if (m_oAppObject.AppConfig.UseCustomerListPrice)
				{
					foreach (clsNameValueVisible nv in specOrderLine.PricingModifiersCustomer)
					{
						line.PricingModifiersCustomer.Add((clsNameValueVisible)nv.Clone());
					}
				}

				// Make sure the special order unit is not locked to another user
				if (CheckLocking(quote.QuotationID))
				{
					m_oAppObject.RemoteDataAccessSQL.UpdateSpecialOrderOpened(specOrderLine.LineItemID, true);

					ICustomProcess form = CreateCustomForm();
					var window = (Form) form;

					clsLineItemMaster limClone;
					clsQuotation quoteClone;
					if (useClone)
					{
						limClone = lim.SmartClone(lim.Number);
						quoteClone = quote.SmartClone();
					}
					else
					{
						limClone = lim;
						quoteClone = quote;
					}
					
						LineItemMasterList newLIMList = new LineItemMasterList();


						clsLineItem eventLineItem = selectedLI != null ? selectedLI : line;
						bool forbidSpecLineEditing = !CanEditSpecialOrderUnit();
						if (m_oAppObject.AppConfig.EnableCustomProcessWF)
						{
							WorkflowHelper _wfh = new WorkflowHelper(m_oAppObject, quote);
							form.CancelEngineering += _wfh.CancelEngineering;
							form.CompleteCustomTask += _wfh.CompleteCustomTask;

							form.Initialize(m_oAppObject, quoteClone, ref limClone, eventLineItem, forbidSpecLineEditing, m_oProgrammingPoints, forceCopy);
						}
						else
						{
							CustomProcessConfiguration _cpc;
							ArrayList _alSteps = new ArrayList();
							CustomProcessStep stp = null;
							CustomProcessStepDynamic stpd = null;
							if (m_oAppObject.AppConfig.UseDynamicSpecialOrderStatus)
							{
								_cpc = new CustomProcessConfiguration(null, true);
								GetStepsDynamic(_alSteps, _cpc);
								if (_alSteps.Count > 0)
								{
									stp = null;
									stpd = ((StatusDataDynamic) _alSteps[0]).Step;
									foreach (StatusDataDynamic sd in _alSteps)
									{
										// Defaults to the first permitted step. Any later step
										// waiting on the line's status replaces it, so the last
										// match wins.
										if (line.SpecialOrderStatusID == sd.Step.WaitingStatus)
										{
											stpd = sd.Step;
										}
									}
								}
							}
							else
							{
								_cpc = new CustomProcessConfiguration();
								GetSteps(_alSteps, _cpc);
								if (_alSteps.Count > 0)
								{
									stp = ((StatusData) _alSteps[0]).Step;
									stpd = null;
									foreach (StatusData sd in _alSteps)
									{
										if (line.specialOrderStatus == sd.Step.WaitingStatus)
										{
											stp = sd.Step;
										}
									}
								}
							}

							CustomProcessStep stepEditor;
							CustomProcessStepDynamic stepEditorDynamic;
							// Users who may not edit special orders get no step editor, only the
							// view.
							if (CanEditSpecialOrderUnit())
							{
								stepEditor = stp;
								stepEditorDynamic = stpd;
							}
							else
							{
								stepEditor = null;
								stepEditorDynamic = null;
							}

							form.Initialize(
								m_oAppObject,
								eventLineItem,
								lim.LineItemMasterID,
								specOrderLine.Number.ToString(),
								quote.UserQuoteNumber,
								quote.ClientID,
								quote.QuotationID,
								m_oAppObject.User.UserID,
								stepEditor, 
								_cpc,
								forbidSpecLineEditing,
								ref limClone,
								quoteClone,
								stepEditorDynamic,
								m_oProgrammingPoints);
						}
						if (!useClone)
						{
							lim = limClone;
						}
						// The result applies only on OK, for a line that is not locked or missing
						// its PK, and when the form did not order the quote.
						if (window.ShowDialog(m_oParentControl) == System.Windows.Forms.DialogResult.OK && !lim.IsLocked && !lim.MissingPK && !form.QuoteOrdered)
						{
							Cursor.Current = Cursors.WaitCursor;
							success = true;
							if (form.UpdateQuoteStatus)
							{
								SpecialOrderHelper.UpdateQuoteAfterEngineering(quote, m_oAppObject);
							}
							lim = form.LineItemMaster;
							if (HelperClasses.PricingHelper.CanUpdateQuoteDiscount(customerDiscount, quote, m_oAppObject))
							{
								Pricing.UpdatePricing(lim, customerDiscount, m_oAppObject.AppConfig.DiscountUserEnteredParts);
							}
							quote.EditLineItemMaster(lim);
							LineItemMasterList limsQuote = quote.GetLineItemMastersToReprice(lim.BrandID);
							HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, bUseCustomerListPriceCodes, limsQuote, lim.BrandID);
							// A brand change also reprices tiered promotions for the original
							// brand.
							if (lim.BrandID != iOriginalBrandID)
							{
								limsQuote = quote.GetLineItemMastersToReprice(iOriginalBrandID);
								HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, bUseCustomerListPriceCodes, limsQuote, iOriginalBrandID);
							}
							// Unlike the other renumbering blocks, Rush also honours
							// ResetNumberAfterDelete here.
							if (quote.Status == QuoteStatus.Work || quote.Status == QuoteStatus.Planning || quote.Status == QuoteStatus.Rush)
							{
								if (m_oAppObject.AppConfig.ResetNumberAfterDelete || (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO))
									quote.ResetLineItemMasterNumber();
								else
									lim.Number = iOriginalLineNumber;
							}
							else
							{
								if (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO)
									quote.ResetLineItemMasterNumber();
								else
									lim.Number = iOriginalLineNumber;
							}
							results.DisplayQuote = true;
							results.LineToSelect = lim.LineItemMasterID;

							sUpdatedConfiguration = lim.UnitConfigurationHashCode;

							foreach(clsLineItem ln in lim.LineItems)
							{
								// fAfterMaxQty ends as the last line's maximum. It is read only
								// when the reviewed line has a positive enabled maximum.
								if(specOrderLine.MaximumQtyEnabled && specOrderLine.MaximumQty > 0)
								{
									fAfterMaxQty = ln.MaximumQty;
								}
								sUpdatedSpecialOrderChanges += ln.SpecialOrderChangesDocument + "|||";
							}

							// Drawings are dropped once the line is no longer a special-order
							// unit.
							if(!IsSpecialOrderUnit(lim))
							{
								lim.SpecialUnitDrawing = null;
								lim.SpecialUnitDrawingNative = null;
								foreach(clsLineItem ln in lim.LineItems)
								{
									ln.SpecialUnitDrawing = null;
									ln.SpecialUnitDrawingNative = null;
								}
							}

							// A status update, a new non-empty configuration hash or any changed
							// document marks the line edited.
							if (form.UpdateQuoteStatus || (sBeforeValue != sUpdatedConfiguration && sUpdatedConfiguration != null && sUpdatedConfiguration.Length > 0) || sOriginalSpecialOrderChanges != sUpdatedSpecialOrderChanges)
							{
								OnLineItemEdit(quote, lim.LineItemMasterID);
								results.EditedLine = lim.LineItemMasterID;
								results.QuoteSetDirty = true;
							}
							Cursor.Current = Cursors.Default;

							if(lim.Quantity != fBeforeQty || (fAfterMaxQty > 0 && fAfterMaxQty != fBeforeMaxQty))
							{
								RunChangeQuantity(lim, quote, oBeforeQuantities, lim.Quantity, false, !(fAfterMaxQty == fBeforeMaxQty), customerDiscount, cancelLineEnabled, calledFromPurchaseView, results);
							}
						}
				}
			}
			else
			{ // Otherwise, it is read only
					ICustomProcessReadOnly form = null;

					form = CreateCustomFormReadOnly();
					Form window = (Form)form;

					clsLineItem line = null;
					if (lim.SpecialOrderLineCount() == 1 || selectedLI == null)
					{
						line = (clsLineItem)lim.LineItems[0];
					}
					else
					{
						line = selectedLI;
					}

					clsLineItemMaster limClone;
					if (useClone)
					{
						limClone = lim.SmartClone(lim.Number);
					}
					else
					{
						limClone = lim;
					}

					if (m_oAppObject.AppConfig.EnableCustomProcessWF)
					{
						form.Initialize(m_oAppObject, quote, ref limClone, line, m_oProgrammingPoints);
					}
					else
					{
						CustomProcessConfiguration cpc = new CustomProcessConfiguration(null, m_oAppObject.AppConfig.UseDynamicSpecialOrderStatus);
						form.Initialize(quote, line, ref limClone, m_oAppObject, m_oProgrammingPoints, cpc);
					}

					if (!useClone)
					{
						lim = limClone;
					}
					if (window.ShowDialog(m_oParentControl) == DialogResult.OK && !lim.IsLocked && !lim.MissingPK)
					{
						Cursor.Current = Cursors.WaitCursor;
						success = true;
						lim = form.LineItemMaster;
						if (HelperClasses.PricingHelper.CanUpdateQuoteDiscount(customerDiscount, quote, m_oAppObject))
						{
							Pricing.UpdatePricing(lim, customerDiscount, m_oAppObject.AppConfig.DiscountUserEnteredParts);
						}
						quote.EditLineItemMaster(lim);
						LineItemMasterList limsQuote = quote.GetLineItemMastersToReprice(lim.BrandID);
						HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, bUseCustomerListPriceCodes, limsQuote, lim.BrandID);
						if (lim.BrandID != iOriginalBrandID)
						{
							limsQuote = quote.GetLineItemMastersToReprice(iOriginalBrandID);
							HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, bUseCustomerListPriceCodes, limsQuote, iOriginalBrandID);
						}
						if (quote.Status == QuoteStatus.Work || quote.Status == QuoteStatus.Planning)
						{
							if (m_oAppObject.AppConfig.ResetNumberAfterDelete || (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO))
								quote.ResetLineItemMasterNumber();
							else
								lim.Number = iOriginalLineNumber;

						}
						else
						{
							if (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO)
								quote.ResetLineItemMasterNumber();
							else
								lim.Number = iOriginalLineNumber;
						}
						results.DisplayQuote = true;
						results.LineToSelect = lim.LineItemMasterID;

						sUpdatedConfiguration = lim.UnitConfigurationHashCode;

						foreach(clsLineItem ln in lim.LineItems)
						{
							if (line.MaximumQtyEnabled && line.MaximumQty > 0)
							{
								fAfterMaxQty = ln.MaximumQty;
							}
							sUpdatedSpecialOrderChanges += ln.SpecialOrderChangesDocument + "|||";
						}

						if (sBeforeValue != sUpdatedConfiguration  || sOriginalSpecialOrderChanges != sUpdatedSpecialOrderChanges)
						{
							OnLineItemEdit(quote, lim.LineItemMasterID);
							results.EditedLine = lim.LineItemMasterID;
							results.QuoteSetDirty = true;
						}
						Cursor.Current = Cursors.Default;

						if (lim.Quantity != fBeforeQty || (fAfterMaxQty > 0 && fAfterMaxQty != fBeforeMaxQty))
						{
							RunChangeQuantity(lim, quote, oBeforeQuantities, lim.Quantity, false, !(fAfterMaxQty == fBeforeMaxQty), customerDiscount, cancelLineEnabled, calledFromPurchaseView, results);
						}
					}
			}
			return success;
		}

		/// <summary>
		/// Only lines that are not manufacturer-installed are asked about keeping overridden
		/// prices. Manufacturer-installed lines edit with both keep flags false.
		/// </summary>
		public bool UpdateServiceLine(clsLineItem oLI, clsLineItemMaster oLIM, clsQuotation quote, bool applyTouchTimePrefs, bool readOnly)
		{
			DialogResult result = DialogResult.OK;
			bool keepPrices = false;
			bool keepCustomerPrices = false;
			if (oLI.Installable != Installable.ManufacturerInstalled)
			{
				bool canModifyPricing = m_oAppObject.User.ValidateSecurity("EditDlrPrice") || m_oAppObject.User.ValidateSecurity("EditCustomPriceMods");
				result = FormPriceOverRide.DetermineIfKeepOverridePricesLine(oLI, m_oAppObject.User.ApplicationPreferences, m_oAppObject.AppConfig, canModifyPricing, m_oParentControl, false, out keepPrices, out keepCustomerPrices);	
			}
			if (result == DialogResult.OK)
			{
				var licenseID = 0;
				// a null licenseID for WCO is fine, no touchtime calcs will be done anyways
				if (m_oAppObject.User.UserContext == UserContexts.WhiteTailCommandCenter)
				{
					licenseID = m_oAppObject.DataAccess.GetLicenseIDForClient(quote.ClientID, LicensedModules.ServiceOrdersOnCompany.ToString());
				}
				EditServiceLine edit = new EditServiceLine(oLI, oLIM, m_oAppObject, keepPrices, keepCustomerPrices, readOnly, licenseID, quote, applyTouchTimePrefs);
				result = edit.ShowDialog();
			}
			if (result == DialogResult.OK)
			{
				return true;	
			}
			return false;
		}
		
		/// <summary>
		/// Replaces quote preferences that share the brand, group and name key with the incoming
		/// ones, and adds the rest. Two quote preferences with the same key for an incoming brand
		/// make Dictionary.Add throw.
		/// </summary>
		public void UpdateQuotePreferences(clsQuotation oQuote, clsPreferencesList Preferences)
		{
			//if the any of the quote/preferences variables are null OR there are no new preferences, return.
			if (oQuote == null || Preferences == null || Preferences.Count.Equals(0))
			{
				return;
			}

			//create a dictionary to hold the current preferences
			Dictionary<string, clsPreferences> dictCurrentPreferences = new Dictionary<string, clsPreferences>();

			//create a preferences list to hold current preferences, this is then used to remove the preferences we update after we have looped.
			clsPreferencesList oPrefsToRemove = new clsPreferencesList();

			List<int> oNewLIPrefsBrands = new List<int>();
			//loop and get the configurator ids we are using here.
			foreach (clsPreferences newPrefs in Preferences)
			{
				if (!oNewLIPrefsBrands.Contains(newPrefs.BrandID))
					oNewLIPrefsBrands.Add(newPrefs.BrandID);
			}
			//if we have nothing in the preferences... then create a new list
			if (oQuote.ConfiguratorPreferences == null)
			{
				oQuote.ConfiguratorPreferences = new clsPreferencesList();
			}
			foreach (clsPreferences prefsInQuote in oQuote.ConfiguratorPreferences)
			{
				if (oNewLIPrefsBrands.Contains(prefsInQuote.BrandID))
				{
					string sDictKey = BuildUpdateQuotePreferencesDictionaryKey(prefsInQuote);
					dictCurrentPreferences.Add(sDictKey, prefsInQuote);
				}
			}
			
			foreach(clsPreferences prefs in Preferences)
			{
				string sDictKey = BuildUpdateQuotePreferencesDictionaryKey(prefs);
				if (dictCurrentPreferences.ContainsKey(sDictKey))
				{
					oPrefsToRemove.Add(dictCurrentPreferences[sDictKey]);
				}
			}

			//now we have collected all the current preferences we need to remove
			foreach (clsPreferences prefToRemove in oPrefsToRemove)
			{
				oQuote.ConfiguratorPreferences.Remove(prefToRemove);
			}

			//now we have cleared out all the current old preferences, add the new ones
			oQuote.ConfiguratorPreferences.AddRange(Preferences);
			// The XML is regenerated last so it reflects the final list.
			QuotePreferencesHelper.RegenerateQuotePreferencesXml(oQuote);

		}
		/// <summary>
		/// Runs hooks and limits before a new or inserted line. An out-of-range selected index
		/// hands the insert hook a null line.
		/// </summary>
		public bool BeforeNewLineAttempt(clsQuotation quote, bool insert, int selectedLineItemMaster)
		{
			if (insert)
			{
				clsLineItemMaster lim = (selectedLineItemMaster < 0 || selectedLineItemMaster
					>= (quote.LineItemMasters).Count) ? null : quote.LineItemMasters[selectedLineItemMaster];

				BeforeInsertLineItemParam e = new BeforeInsertLineItemParam(m_oAppObject, quote, lim);

				m_oAppObject.GetQuoteDirtyData(quote);

				if (!m_oProgrammingPoints.BeforeInsertLineItem(e))
				{
					return false;
				}


				int insertNumber;
				if (m_oAppObject.AppConfig.AllowIncrementalInsert & insert && !CanInsertIncrementalLine(quote, selectedLineItemMaster, out insertNumber))
				{ //It returns false when there is no room to put the line at all.
					MessageBox.Show(Strings.NoMoreLinesCanBeInsertedInThisLocation, Strings.NewLineCaption, MessageBoxButtons.OK);
					return false;
				}
			}
			else
			{
				BeforeNewLineItemParam e = new BeforeNewLineItemParam(m_oAppObject, quote);
				m_oAppObject.GetQuoteDirtyData(quote);

				if (!m_oProgrammingPoints.BeforeNewLineItem(e))
				{
					return false;
				}
			}
			// A price book of 0 means none is selected.
			if (m_oAppObject.AppConfig.RequirePriceBookBeforeNewLine && quote.PriceBook == 0)
			{
				MessageBox.Show(Strings.YouMustSelectAPriceBookBeforeAddingANewLineItem, Strings.NewLineCaption, MessageBoxButtons.OK, MessageBoxIcon.None);
				return false;
			}
			// -1 disables the limit. Example: a maximum of 50 blocks the 51st line unless the user
			// has the override right.
			if (m_oAppObject.AppConfig.MaximumLineItemMastersPerQuote > -1 && !m_oAppObject.User.ValidateSecurity("OverrideLineItemMasterMaximum") && (quote.LineItemMasters).Count >= m_oAppObject.AppConfig.MaximumLineItemMastersPerQuote)
			{
				MessageBox.Show(Strings.NewLineMaxReachedMessage, Strings.NewLineCaption, MessageBoxButtons.OK, MessageBoxIcon.None);
				return false;
			}
			return true;
		}

		public bool AfterNewItems(clsQuotation quote, LineItemMasterList newItems, bool insert, int dealerVendorID, int selectedLineItemMaster, bool calledFromPurchaseView, float customerDiscount, out EditItemSharedResults results)
		{
			results = new EditItemSharedResults(quote);
			var success =  AfterNewItemsPrivate(quote, newItems, insert, dealerVendorID, selectedLineItemMaster, calledFromPurchaseView, customerDiscount, results);
			if (results.AnyChanges)
			{
				UpdateQuoteAfterLineChanges(quote, customerDiscount);
			}
			return success;
		}

        public void DeleteItem(clsQuotation quote, clsLineItemMaster line, clsQuotation parentForReturn, float customerDiscount, out EditItemSharedResults results)
		{
			results = new EditItemSharedResults(quote);
			DeleteItemPrivate(quote, line, parentForReturn, results);
			if (results.AnyChanges)
			{
				UpdateQuoteAfterLineChanges(quote, customerDiscount);
			}
		}
		/// <summary>
		/// Finds a free number just before the selected line. Example: previous 3 and selected 6
		/// gives 4; previous 3 and selected 4 gives no room. For the first row, previous counts as
		/// 0, so a selected number of 5 gives 1. selectedIndex must be a valid row.
		/// </summary>
		public static bool CanInsertIncrementalLine(clsQuotation quote, int selectedIndex, out int insertNumber)
		{
			bool canInsert = false;
			int selectedLim = quote.LineItemMasters[selectedIndex].Number;
			int beforeLim = 0;
			int previousIndex = selectedIndex - 1;
			insertNumber = -1;

			if (previousIndex >= 0)
			{
				beforeLim = quote.LineItemMasters[previousIndex].Number;
			}

			if (selectedLim > 1 && (selectedLim - beforeLim) > 1)
			{
				canInsert = true;
				insertNumber = beforeLim + 1;
			}

			return canInsert;
		}

		public bool ChangeQuantityWithMaxCheck(clsQuotation quote, float newQuantity, clsLineItemMaster lineItemMaster, clsLineItem lineItem, bool forceChange, float customerDiscount, bool cancelLineEnabled, bool calledFromPurchaseView, out EditItemSharedResults results)
		{
			results = new EditItemSharedResults(quote);
			var success =  ChangeQuantityWithMaxCheckPrivate(quote, newQuantity, lineItemMaster, lineItem, forceChange, customerDiscount, cancelLineEnabled, calledFromPurchaseView, results);
			if (results.AnyChanges)
			{
				UpdateQuoteAfterLineChanges(quote, customerDiscount);
			}
			return success;
		}

		public bool ValidateQuantityChange(clsQuotation quote, ref clsLineItemMaster line, float quantity , ConfiguratorStruct configuratorVersion)
		{
			var threadArgs = new ValidateQuantityChangeThreadParams()
			{
				Quote = quote,
				LIM = line,
				NewQuantity = quantity,
				CS = configuratorVersion,
				Success = false,
				ErrorMessage = string.Empty
			};

			var thread = new Thread(
				new ParameterizedThreadStart(ValidateQuantityChangeThread));

			ASITBox.Show(thread, Strings.Validating, Strings.PleaseWait,
				threadArgs);
			
			if (threadArgs.Success)
			{
				line = threadArgs.LIM;
			}
			else
			{
				var qmv = new FormViewError(threadArgs.ErrorMessage);
				qmv.ShowDialog();
			}

			return threadArgs.Success;
		}

		public bool SetLineCancelledStatus(clsQuotation quote, clsLineItemMaster line, CanceledStatus cancelledStatus, bool suppressUI, bool customerCancel, float customerDiscount,
			out EditItemSharedResults results)
		{
			results = new EditItemSharedResults(quote);
			var success = SetLineCancelledStatusPrivate(quote, line, cancelledStatus, suppressUI, customerCancel, results);
			if (results.AnyChanges)
			{
				UpdateQuoteAfterLineChanges(quote, customerDiscount);
			}
			return success;
		}

		public bool CopyItem(clsQuotation quote, clsLineItemMaster lineToCopy, bool import, bool updatePK, ref Guid newLIMID, bool copyAndInsert, int newLineNumber, ref string errorMessage, bool calledFromPurchaseView, float customerDiscount, bool calledFromAssessmentView, out EditItemSharedResults results)
		{
			results = new EditItemSharedResults(quote);
			var success = CopyItemPrivate(quote, lineToCopy, import, updatePK, ref newLIMID, copyAndInsert, newLineNumber,
				ref errorMessage, calledFromPurchaseView, customerDiscount, calledFromAssessmentView, results);
			if (results.AnyChanges)
			{
				UpdateQuoteAfterLineChanges(quote, customerDiscount);
			}
			return success;
		}

		public void UpdateQuoteAfterLineChanges(clsQuotation quote, float customerDiscount)
		{
			HelperClasses.PricingHelper.UpdateQuoteAfterLineChanges(quote, customerDiscount, m_oAppObject,
				m_oProgrammingPoints);
		}

		public void OnLineItemAddValueAdd(clsQuotation quote, Guid lineItemMasterID)
		{
			PricingShared.SetDefaultTaxes(m_oAppObject, quote, lineItemMasterID);
		}

		public void OnLineItemEdit(clsQuotation quote, Guid lineItemMasterID)
		{
			PricingShared.SetDefaultTaxes(m_oAppObject, quote, lineItemMasterID);
		}

		/// <summary>
		/// Adds new LIMs to the quote. Items whose ID is already in the quote are skipped. success
		/// is true once any item is added.
		/// </summary>
		private bool AfterNewItemsPrivate(clsQuotation quote, LineItemMasterList newItems, bool insert, int dealerVendorID, int selectedLineItemMaster, bool calledFromPurchaseView, float customerDiscount, EditItemSharedResults results)
		{
			bool validateQty = !calledFromPurchaseView;
			bool success = false;
			bool found;
			bool useTieredPricing = false;

			bool autoIncrementLine = false;
			int currentInsertIndex = 0;
			clsLineItemMaster lineItemMaster = null;
			clsLineItemMaster lastAddedLineItemMaster = null;

			bool useCustomerListPriceCodes = (quote.ClientID != System.Guid.Empty) && m_oAppObject.UseCustomerListPriceCodes(quote.ClientID);
			List<Tuple<Guid,bool>> linesToSetResetQtyEvents = new List<Tuple<Guid, bool>>();
			for (int k = 0; k < newItems.Count; k++)
			{
				lineItemMaster = newItems[k];
				found = false;
				foreach (clsLineItemMaster lim in quote.LineItemMasters)
				{
					if (lim.LineItemMasterID == lineItemMaster.LineItemMasterID)
					{
						found = true;
						break;
					}
				}
				if (!found)
				{
					if (dealerVendorID > 0)
					{
						lineItemMaster.DealerVendor.VendorID = dealerVendorID;
					}
					lineItemMaster.CreatedByInternalUser = m_oAppObject.User.Manufacturer;
					bool addZeroQtyLine = false;
					foreach (clsLineItem line in lineItemMaster.LineItems)
					{
						if(quote.CanContainReturns(m_oAppObject.AppConfig.AllowReturnsOnServiceOrders) &&
						   line.Quantity < 0)
						{
							lineItemMaster.ReturnLIM = ReturnLIMTypes.ReturnLIM;
						}
						var configTypeForLine = line.ConfiguratorType;
						line.PriceAdjustmentFactor = quote.PriceAdjustmentFactor;
						if (configTypeForLine == ConfiguratorTypes.WindowAndDoor)
						{
							line.SetWindowAndDoorConfiguratorUnitOfMeasure();
						}
						lineItemMaster.SetCreatedByInternalUser(line, m_oAppObject.User.Manufacturer);
						// On PO quotes, quantity moves into the PO order quantity. Notes and
						// comments order at least 1. Linear footage keeps its quantity only when
						// validated by a non-manufacturer. Other lines order 1 when coming from
						// the purchase view.
						if (m_oAppObject.AppConfig.EnablePOFunctionality &&
						    (quote.Status == QuoteStatus.CreatedAsPO || quote.Status == QuoteStatus.POSent ||
						     quote.StartedAsPO))
						{
							if (configTypeForLine == ConfiguratorTypes.Note || configTypeForLine == ConfiguratorTypes.Comment)
							{
								if (line.POLineItem != null)
								{
									float val = 0;
									val = line.Quantity > 0 ? line.Quantity : 1;
									line.POLineItem.OrderQty = val;
								}
								if (!validateQty)
								{
									line.Quantity = 0;
									addZeroQtyLine = true;
								}
							}
							else if (configTypeForLine == ConfiguratorTypes.LinearFootageUnit)
							{
								if (!validateQty || m_oAppObject.User.Manufacturer)
								{
									if (line.POLineItem != null && line.Quantity != 0)
									{
										line.POLineItem.OrderQty = line.Quantity;
									}
									line.Quantity = 0;
								}
							}
							else if (!validateQty)
							{
								if (line.POLineItem != null)
								{
									line.POLineItem.OrderQty = 1;
								}
								line.Quantity = 0;
								addZeroQtyLine = true;
							}
						}
						if (quote.PrefinishDefaulted)
						{
							line.PreFinished = true;
						}
						if (m_oAppObject.AppConfig.DisallowCustomerMarkupForManualLines
						    && line.ConfiguratorType == ConfiguratorTypes.LinearFootageUnit)
						{
							line.Discountable = false;
						}
					}

					// Quantity resets are collected and run only after all items are added.
					linesToSetResetQtyEvents.Add(new Tuple<Guid, bool>(lineItemMaster.LineItemMasterID, addZeroQtyLine));

					if (HelperClasses.PricingHelper.CanUpdateQuoteDiscount(customerDiscount, quote, m_oAppObject))
					{
						Pricing.UpdatePricing(lineItemMaster, customerDiscount, m_oAppObject.AppConfig.DiscountUserEnteredParts);
					}

					foreach(clsLineItem line in lineItemMaster.LineItems)
					{
						PricingShared.SetMarginPreferences(quote, line, true, m_oAppObject, lineItemMaster.BrandID);
					}

					DoesTieredPricingExistForBrandParameters tpParameters = new DoesTieredPricingExistForBrandParameters(quote, lineItemMaster.BrandID);
					useTieredPricing = m_oProgrammingPoints.DoesTieredPricingExistForBrand(tpParameters);

					// With tiered pricing, the per-line margin update is skipped. The whole brand
					// is repriced after the line is added.
					if (!useTieredPricing)
					{
						BeforeUpdateMarginParameters beforeUpdateMarginParameters = new BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes.LineItemMaster, quote, lineItemMaster, null, m_oAppObject);
						m_oProgrammingPoints.BeforeUpdateMargin(beforeUpdateMarginParameters);
						m_oAppObject.UpdateMarginFromQuote(lineItemMaster, quote, true, useCustomerListPriceCodes);
						 AfterUpdateMarginParameters marginParameters = new AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes.LineItemMaster, quote, lineItemMaster, null, m_oAppObject);
						 m_oProgrammingPoints.AfterUpdateMargin(marginParameters);
					}
					if (m_oAppObject.AppConfig.AllowIncrementalInsert & insert && quote.Status == QuoteStatus.Work)
					{
						int newPos;
						// When there is no free number, this and all later items are appended with
						// the next number instead of inserted.
						if (!CanInsertIncrementalLine(quote, selectedLineItemMaster, out newPos))
						{
							insert = false;
							autoIncrementLine = true;
							MessageBox.Show(Strings.MoreLinesThanCanBeInsertedMessage, Strings.InsertLine, MessageBoxButtons.OK);
						}
						else
						{
							lineItemMaster.Number = newPos;
							lineItemMaster.NumberLocked = true;
						}
					}

					if (insert)
					{
						clsLineItemMaster selectedLineItemMasterForInsert = (selectedLineItemMaster < 0 || selectedLineItemMaster >= (quote.LineItemMasters).Count) ? null : quote.LineItemMasters[selectedLineItemMaster];
						currentInsertIndex = selectedLineItemMaster;
						// Moving the index keeps later inserted items in their original order
						// after the first one.
						selectedLineItemMaster++;

						m_oAppObject.GetQuoteDirtyData(quote);

						if (!m_oProgrammingPoints.AfterInsertLineItem(quote, selectedLineItemMasterForInsert, lineItemMaster, m_oAppObject))
						{
							// A hook veto skips the item, but pricing above has already been
							// applied to it.
							continue;
						}
						
						quote.InsertLineItemMaster(lineItemMaster, currentInsertIndex);
						quote.ResetLineItemMasterNumber();
					}
					else
					{
						if (!m_oProgrammingPoints.AfterNewLineItem(quote, lineItemMaster, m_oAppObject))
						{
							continue;
						}
						if (m_oAppObject.AppConfig.AllowIncrementalInsert & autoIncrementLine)
						{
							lineItemMaster.Number = quote.NextLineItemMasterNumber;
						}
						
						quote.AddLineItemMaster(lineItemMaster);
					}
					success = true;
					lastAddedLineItemMaster = lineItemMaster;
					if (m_oProgrammingPoints.DoesTieredPricingExistForBrand(tpParameters))
					{
						LineItemMasterList limsQuote = quote.GetLineItemMastersToReprice(lineItemMaster.BrandID);
						HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, useCustomerListPriceCodes, limsQuote, lineItemMaster.BrandID, true);
						results.RefreshAllLines = true;
					}

					var newLineInfo = new NewLineItemInfo(m_oAppObject, quote);
					m_oProgrammingPoints.AfterNewLineItemForReal(newLineInfo);
					CopyLineHelper.OnLineItemAdd(quote, lineItemMaster.LineItemMasterID, m_oAppObject);
					results.AddedLines.Add(lineItemMaster.LineItemMasterID);
					if (lineItemMaster.LineItemCount() == 1 && (((clsLineItem)lineItemMaster.LineItems[0]).ConfiguratorType != ConfiguratorTypes.LinearFootageUnit))
					{
						// A single-line LIM takes its quantity from the line, except for
						// linear-footage units.
						lineItemMaster.Quantity = ((clsLineItem)lineItemMaster.LineItems[0]).Quantity;
					}
				}
			}
			foreach(var resetEvent in linesToSetResetQtyEvents)
			{
				lineItemMaster = quote.LineItemMasters.GetLineItemMaster(resetEvent.Item1);
				if(lineItemMaster != null)
				{
					var zeroQtyLine = resetEvent.Item2;
					// Lines at quantity 1 need no reset. Zeroed PO lines are reset only when their
					// order quantity is below 1.
					if (lineItemMaster.Quantity != 1)
					{
						if (!zeroQtyLine || ((clsLineItem) lineItemMaster.LineItems[0]).POLineItem.OrderQty < 1)
						{
							var beforeQuantities = lineItemMaster.SaveOffQuantities();
							var keys = new List<Guid>();
							foreach (var key in beforeQuantities.Keys)
							{
								keys.Add(key);
							}
							
							foreach (var key in keys)
							{
								// Every saved quantity is treated as 1. RunChangeQuantity as a new
								// line then scales the LIM up to its current quantity.
								beforeQuantities[key] = 1;
							}

							RunChangeQuantity(lineItemMaster, quote, beforeQuantities, lineItemMaster.Quantity, true, false, customerDiscount, false, calledFromPurchaseView, results);
						}
					}
				}
			}
			if (success)
			{
				if (quote.FirstOrderDate == DateTime.MinValue && quote.Status != QuoteStatus.CreatedAsPO)
				{
					quote.ResetLineItemMasterNumber();
				}

				if (insert || autoIncrementLine || m_oAppObject.AppConfig.InstallationLinesEnabled || m_oProgrammingPoints.RefreshQuote || m_oAppObject.AppConfig.DisplayCommentOnMaster)
				{
					m_oProgrammingPoints.RefreshQuote = false;
					results.DisplayQuote = true;
				}
				results.LineToSelect = lastAddedLineItemMaster.LineItemMasterID;
				results.QuoteSetDirty = true;
			}

			return success;
		}

        /// <summary>
        /// Deletes a line, either removing it or only flagging its items deleted when
        /// LineItemDeleteCanDelete refuses. parentForReturn is needed only to clear return flags on
        /// source lines.
        /// </summary>
        private void DeleteItemPrivate(clsQuotation quote, clsLineItemMaster line, clsQuotation parentForReturn, EditItemSharedResults results)
		{
			m_oAppObject.GetQuoteDirtyData(quote);

			if (!m_oProgrammingPoints.BeforeDeleteLineItem(quote, line, m_oAppObject))
			{
				return;
			}

            LineItemMasterRelatedParams desiredLimParams = new LineItemMasterRelatedParams(m_oAppObject, quote, line);
			// Contract adjustments and return lines may be deleted even when locked or missing
			// their PK. For other lines, a missing PK can be allowed by a hook.
			if (line.ContractAdjustment == false && line.ReturnLIM == ReturnLIMTypes.NONE)
			{
				if (line.IsLocked || line.MissingPK)
				{
                    bool canDelete = false;
                    if (line.MissingPK)
                    {
                        canDelete = m_oProgrammingPoints.LineItemMissingPKCanDelete(desiredLimParams);
                    }
                    if (!canDelete)
                    {
                        ZALDETIABox.Show(HelperClasses.Resources.Strings.TheLineItemMasterIsLocked, Strings.DeleteLineCaption);
	                    return ;
                    }
				}
			}
			if (line.LineItems.Count > 0 && ((clsLineItem)line.LineItems[0]).ConfiguratorType == ConfiguratorTypes.ManualLineType && !m_oAppObject.User.ValidateSecurity("CustomLineItem"))
			{
				ZALDETIABox.Show(HelperClasses.Resources.Strings.PermissionDenied, Strings.DeleteLineCaption);
				return ;
			}
			else if (line.LineItems.Count > 0 && (((clsLineItem)line.LineItems[0]).ConfiguratorType == ConfiguratorTypes.Install || ((clsLineItem)line.LineItems[0]).ConfiguratorType == ConfiguratorTypes.ChargeLine))
			{
				ZALDETIABox.Show(HelperClasses.Resources.Strings.PermissionDenied, Strings.DeleteLineCaption);
				return ;
			}
			else if (ZALDETIA.HelperClasses.LineItemMasterHelper.IsServiceLineFromAnotherOrganization(line, m_oAppObject))
			{
				ZALDETIABox.Show(Strings.YouCannotDeleteAServiceLineCreatedByAnotherOrganization, Strings.DeleteLineCaption);
				return ;
			}
			else if (ZALDETIA.HelperClasses.LineItemMasterHelper.IsChargeLineFromAnotherOrganization(line, m_oAppObject))
			{
				ZALDETIABox.Show(Strings.YouCannotDeleteAChargeLineCreatedByAnotherOrganization, Strings.DeleteLineCaption);
				return ;
			}
			else if (line.ContractAdjustment && !m_oAppObject.User.ValidateSecurity("DeleteContractAdjustments"))
			{
				ZALDETIABox.Show(Strings.YouDoNotHaveSecurityToDeleteContractAdjustmentLineItems, Strings.DeleteLineCaption);
				return ;
			}

			bool hardDeleted = false;

			var refreshMargin = m_oProgrammingPoints.LineItemDeleteCanDelete(desiredLimParams);
			if (refreshMargin)
			{
				hardDeleted = true;
				LineItemMasterHelper.DeleteItemGuts(quote, line, false, m_oAppObject.AppConfig.ResetNumberAfterDelete);
			}
			else
			{
				foreach (clsLineItem lineItem in line.LineItems)
				{
					lineItem.Deleted = true;
				}
			}
			DeleteLineItemInfo deleteLineItemInfo = new DeleteLineItemInfo(m_oAppObject, quote);
			deleteLineItemInfo.DeletedLIM = line;
			m_oProgrammingPoints.LineItemDeleteBeforeScreenRefresh(deleteLineItemInfo);
			results.DisplayQuote = true;
			// Only removed lines are reported as deleted. Flagged lines stay in the quote.
			if (hardDeleted)
			{
				results.DeletedLines.Add(line.LineItemMasterID);	
			}

			// A veto here leaves the deletion done but skips repricing and return handling.
			if (!m_oProgrammingPoints.AfterDeleteLineItem(quote,  m_oAppObject))
			{
				return ;
			}

			DoesTieredPricingExistForBrandParameters tpParameters = new DoesTieredPricingExistForBrandParameters(quote, line.BrandID);
			if(m_oProgrammingPoints.DoesTieredPricingExistForBrand(tpParameters))
			{
				bool useCustomerListPriceCodes = m_oAppObject.UseCustomerListPriceCodes(quote.ClientID);
				LineItemMasterList limsQuote = quote.GetLineItemMastersToReprice(line.BrandID);
                HelperClasses.PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, quote, m_oAppObject, useCustomerListPriceCodes, limsQuote, line.BrandID, true);
				results.RefreshAllLines = true;
				results.UpdatePricingTotals = true;
			}
			
			if (line.ReturnLIM == ReturnLIMTypes.ReturnLIM)
			{
				// Deleting a return line resets the order type to the default.
				var defaultOrderType = quote.GetHardcodedOrderType(m_oAppObject.DataAccess.GetOrderTypes());
				if (defaultOrderType != null)
				{
					if (quote.OrderType != defaultOrderType.ID)
					{
						quote.OrderType = defaultOrderType.ID;
						results.OrderTypeChanged = true;
					}
				}
				if (line.SourceLineItemMaster != Guid.Empty && parentForReturn != null)
				{
					foreach (clsLineItem otherLine in line.LineItems)
					{
						foreach (clsLineItemMaster oLIM in parentForReturn.LineItemMasters)
						{
							foreach (clsLineItem childLine in oLIM.LineItems)
							{
								if (otherLine.SourceLineItem == childLine.LineItemID)
								{
									bool sourceLineStillByReturn = false;
									// The source line keeps its return flag while another child
									// quote, other than this one, still returns it. Each sibling
									// child quote is loaded from storage for every matching source
									// line.
									foreach (QuoteRelationShip qRel in parentForReturn.ChildQuotes)
									{
										if (qRel.ChildID != quote.QuotationID)
										{
											clsQuotation qVerify = new SimpleQuoteOperations(m_oAppObject).LoadQuote(qRel.ChildID, false, false, m_oAppObject.AppConfig.ApplicationName, false);
											foreach (clsLineItemMaster limVerify in qVerify.LineItemMasters)
											{
												if (limVerify.ReturnLIM == ReturnLIMTypes.ReturnLIM)
												{
													foreach (clsLineItem lineVerify in limVerify.LineItems)
													{
														if (lineVerify.LineItemID != otherLine.LineItemID && lineVerify.SourceLineItem == childLine.LineItemID)
														{
															sourceLineStillByReturn = true;
														}
													}
												}
											}
										}
									}
									if (!sourceLineStillByReturn)
									{
										oLIM.ReturnLIM = ReturnLIMTypes.NONE;
									}
								}
							}
						}
					}
				}
			}
			if(m_oProgrammingPoints.RefreshQuote)
			{
				results.DisplayQuote = true;
			}
			results.QuoteSetDirty = true;
		}

		/// <summary>
		/// Copies a line through the configurator and adds it. Every path past the two early
		/// returns ends in AfterCopyLineItemAttempt.
		/// </summary>
		private bool CopyItemPrivate(clsQuotation quote, clsLineItemMaster lineToCopy, bool import, bool updatePK, ref Guid newLIMID, bool copyAndInsert, int newLineNumber, ref string errorMessage, bool calledFromPurchaseView, float customerDiscount, bool calledFromAssessmentView, EditItemSharedResults results)
		{
			m_oAppObject.GetQuoteDirtyData(quote);
			var copyLineEnabled = CopyLineHelper.LineCanBeCopiedReactive(quote, lineToCopy, m_oAppObject);
			// A non-empty message means the line cannot be copied and is shown as is.
			if (!string.IsNullOrEmpty(copyLineEnabled))
			{
				ZALDETIABox.Show(copyLineEnabled, Strings.CopyLineCaption);
				return false;
			}

			if (!m_oProgrammingPoints.BeforeCopyLineItem(quote, lineToCopy, m_oAppObject))
			{
				return false;
			}

			bool success = false;
			clsLineItemMaster limReturn = null;

			// An empty line copies nothing unless importing. success then stays false.
			if (import || lineToCopy.LineItems.Count != 0)
			{
				bool resetSpecialOrderBOM = SpecialOrderShared.RemoveSpecialOrderApprovalOnCopy(lineToCopy, m_oAppObject);
				bool approveManufacturers = SpecialOrderShared.ResetSpecialOrderBOMOnCopy(lineToCopy.HasSpecialOrderUnit(), m_oAppObject);
				limReturn = CopyLineHelper.CloneLineToBeginCopy(quote, lineToCopy, m_oAppObject, copyAndInsert,
					newLineNumber, calledFromPurchaseView, calledFromAssessmentView, resetSpecialOrderBOM, approveManufacturers);
				// The assessment configuration is dropped from copies made outside the assessment
				// view unless the line has an assessment without configuration.
				if (!calledFromAssessmentView && limReturn.TouchQuote.HasAssessmentUnitConfiguration() &&
				    !limReturn.HasAssessmentWithoutConfiguration())
				{
					limReturn.TouchQuote.RemoveAssessmentUnitConfiguration();
				}

				var beforeUpdateParameters = new DuringCopyLineItemBeforeUpdateParameters(limReturn, quote, m_oAppObject);
				bool keepCustomerPrices;
				bool keepPrices;
				// When the hook hides the price-override form, copies never keep overridden
				// prices.
				if (m_oProgrammingPoints.DuringCopyLineItemBeforeUpdateWithOutput(beforeUpdateParameters).HidePriceOverrideForm)
				{
					keepCustomerPrices = false;
					keepPrices = false;
				}
				else
				{
					var canModifyPricing = m_oAppObject.User.ValidateSecurity("EditDlrPrice") ||
					                       m_oAppObject.User.ValidateSecurity("EditCustomPriceMods");
					var result = FormPriceOverRide.DetermineIfKeepOverridePricesLine(lineToCopy,
						m_oAppObject.User.ApplicationPreferences, m_oAppObject.AppConfig, canModifyPricing, m_oParentControl, false,
						out keepPrices, out keepCustomerPrices);

					if (result != DialogResult.OK)
					{
						m_oProgrammingPoints.AfterCopyLineItemAttempt(new CopyLineItemInfo(m_oAppObject, quote, lineToCopy, limReturn, success));
						return success;
					}
						
				}
				IntPtr? ownerHandle= null;
				if (m_oParentControl != null)
				{
					ownerHandle = m_oParentControl.Handle;
				}
				errorMessage = CopyLineHelper.RunConfiguratorForCopyLine(ref limReturn, quote, m_oAppObject,
					m_oProgrammingPoints, keepPrices, keepCustomerPrices, false, updatePK, true, ownerHandle);
				// An empty error message from the configurator run means success.
				success = string.IsNullOrEmpty(errorMessage);

				if (success)
				{
					if (CopyLineHelper.AddCopiedLine(quote, lineToCopy, limReturn, m_oAppObject,
						m_oProgrammingPoints, customerDiscount, out var applyWorkFlowValues, out var pricingTotalsChanged) == false)
					{
						success = false;
					}
					if (success)
					{
						if (AddPerformanceDataStatic.AddPerformanceDataObject != null)
						{
							if (limReturn.LineItems.Count != 0)
							{
								AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(OperationType.Configure,
									true, limReturn.FirstLineOrNull.ConfiguratorType, null, false, string.Empty, limReturn.BrandID);
							}
						}
						foreach (clsLineItem specOrderLine in limReturn)
						{
							if (specOrderLine.InstallationCharges.Count > 0 && AddPerformanceDataStatic.AddPerformanceDataObject != null)
							{
								AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(OperationType.ChargeLine,
									true, ConfiguratorTypes.None, null, false, string.Empty, limReturn.BrandID);
							}
						}
						newLIMID = limReturn.LineItemMasterID;
						results.AddedLines.Add(limReturn.LineItemMasterID);
						results.QuoteSetDirty = true;
						if (applyWorkFlowValues)
						{
							results.DisplayQuote = true;
							results.LineToSelect = limReturn.LineItemMasterID;
						}
						else if (pricingTotalsChanged)
						{
							results.RefreshAllLines = true;
						}
					}
				}
			}

			m_oProgrammingPoints.AfterCopyLineItemAttempt(new CopyLineItemInfo(m_oAppObject, quote, lineToCopy, limReturn, success));
			return success;
		}

		private bool SetLineCancelledStatusPrivate(clsQuotation quote, clsLineItemMaster line,
			CanceledStatus cancelledStatus, bool suppressUI, bool customerCancel, EditItemSharedResults results)
		{
			string captionText;
			var confirmationPrompt = LineItemMasterHelper.GetCancelConfirmationPrompt(line, m_oAppObject,
				cancelledStatus == CanceledStatus.Canceled, out captionText);
			// The confirmation is asked only when the UI is not suppressed. Declining changes
			// nothing.
			if (!suppressUI && MessageBox.Show(confirmationPrompt, captionText, MessageBoxButtons.YesNo,
				MessageBoxIcon.None) != DialogResult.Yes)
			{
				return false;
			}

			bool cancelStatusSet = false;
			var cancelHelperParams = new SetLineCanceledParams()
			{
				Quote = quote,
				LIM = line,
				CancelledStatus = cancelledStatus,
				SuppressUI = suppressUI,
				HardDeleted = false,
				CustomerCancel = customerCancel,
				AppObject = m_oAppObject,
				ShowCancelFee = CancelFee.ShowCancelFee,
				CanceledFeeLIM = null,
				SecondMeasure = false,
				ProgrammingPoints = m_oProgrammingPoints
			};

			cancelStatusSet = LineItemMasterHelper.SetLineCancelledStatus(cancelHelperParams);
			bool hardDeleted = cancelHelperParams.HardDeleted;
			clsLineItemMaster lim = cancelHelperParams.CanceledFeeLIM;
			if (!cancelStatusSet)
			{
				if (cancelHelperParams.FailureMessage != null)
				{
					MessageBox.Show(cancelHelperParams.FailureMessage, captionText);
				}
				return cancelStatusSet;
			}

			// A cancel fee line added by the helper is reported so the screen can show it.
			if (lim != null)
			{
				results.AddedCancelFeeLines.Add(lim.LineItemMasterID);
			}

			if (!suppressUI)
			{
				var canceledProdLine = false;
				foreach (clsLineItem lineItem in line.LineItems)
				{
					if (lineItem.Canceled == CanceledStatus.Canceled && lineItem.ConfiguratorType == ConfiguratorTypes.ServiceOrder)
					{
						canceledProdLine = true;
						break;
					}
				}
				var limsWithActiveAppt = new List<clsLineItemMaster>();
				if (CancellationHelper.CheckCanceledLinesForActiveAppointments(quote, cancelledStatus, cancelHelperParams.AppObject, limsWithActiveAppt, canceledProdLine))
				{
					ZALDETIABox.Show(Strings.UserMayNeedToCancelApptAfterServiceLineCancelMessage, Strings.UserMayNeedToCancelApptAfterServiceLineCancelHeader, MessageBoxButtons.OK);
				}
			}

			// Only a hard-deleted line is reported as deleted. Every successful call is also
			// reported as a cancellation.
			if (hardDeleted)
			{
				results.DisplayQuote = true;
				results.DeletedLines.Add(line.LineItemMasterID);
			}

			results.QuoteSetDirty = true;
			results.CanceledLines.Add(new Tuple<Guid, CanceledStatus>(line.LineItemMasterID, cancelledStatus));
			return cancelStatusSet;
		}

		/// <summary>
		/// Reconciles an LIM to fNewQuantity. oldQuantities must hold the LIM ID, every line ID
		/// and, when PO functionality is on, every PO line ID, as produced by SaveOffQuantities.
		/// Quotes started as a PO are never touched here.
		/// </summary>
		private void RunChangeQuantity(clsLineItemMaster oLIM, clsQuotation oQuote, Dictionary<Guid, float> oldQuantities, float fNewQuantity, bool bNewLine, bool forceRun, float customerDiscount, bool cancelLineEnabled, bool calledFromPurchaseView, EditItemSharedResults results)
		{
			float originalLIMQuantity = oldQuantities[oLIM.LineItemMasterID];
			
			// forceRun makes this run even when the LIM total is unchanged. Callers pass it when
			// the maximum quantity changed.
			if (fNewQuantity != originalLIMQuantity | forceRun)
			{
				if (!oQuote.StartedAsPO)
				{
					// A new line with a nonzero quantity keeps its quantities as they stand.
					// Existing lines, and any line going to zero, are first rolled back to the
					// original LIM quantity.
					if (fNewQuantity == 0 || !bNewLine)
					{
						oLIM.Quantity = originalLIMQuantity;
						foreach (object o in oLIM.LineItems)
						{
							if (o is clsLineItem)
							{
								clsLineItem oLI = (clsLineItem)o;
								// Rescales each line back to the pre-change base so ChangeQuantity
								// sees the full difference. Example: the LIM went from 2 to 4 and
								// the line holds 8, so 2 * (8 / 4) puts the line back at 4.
								oLI.Quantity = originalLIMQuantity*(oLI.Quantity/fNewQuantity);
							}
						}
					}
					bool valueToRet = true;
					// The LIM-level change covers the first line item. The loop starts at index 1
					// and separately resets and changes only the service-order lines after it,
					// because those carry their own quantity.
					if (!bNewLine && fNewQuantity > 0)
					{
						valueToRet = ChangeQuantity(oQuote, fNewQuantity, oLIM, null, customerDiscount, cancelLineEnabled, results);
						for (int i = 1; i < oLIM.LineItems.Count; i++)
						{
							clsLineItem lItem = (clsLineItem)oLIM.LineItems[i];
							if (lItem.ConfiguratorType == ConfiguratorTypes.ServiceOrder)
							{
								lItem.Quantity = originalLIMQuantity;
								valueToRet &= ChangeQuantity(oQuote, fNewQuantity, oLIM, lItem, customerDiscount, cancelLineEnabled, results);
							}
						}
					}
					// Reached when ChangeQuantity refused or the maximum-quantity split failed.
					// Evaluation short-circuits, so the split is not attempted once valueToRet is
					// already false.
					if (!valueToRet || !ChangeQuantityWithMaxCheckPrivate(oQuote, fNewQuantity, oLIM, null, forceRun, customerDiscount, cancelLineEnabled, calledFromPurchaseView, results))
					{
						// The difference is applied additively to each line. Example: LIM 2 to 5
						// gives a difference of 3, so a line that was 2 becomes 5.
						float quantityDifference = fNewQuantity - oldQuantities[oLIM.LineItemMasterID];
						oLIM.Quantity = fNewQuantity;
						// With this flag set, the ChangeQuantity call below goes through
						// configurator validation instead of a plain quantity set.
						oLIM.CallConfiguratorOnQtyChange = true;
						Stack<clsLineItem> lines = new Stack<clsLineItem>();
						foreach (clsLineItem l in oLIM.LineItems)
						{
							lines.Push(l);
						}
						while (lines.Count > 0)
						{
							clsLineItem line = lines.Pop();
							if (oldQuantities.ContainsKey(line.LineItemID) && !line.IsPKGenerated)
							{
								line.Quantity = quantityDifference + oldQuantities[line.LineItemID];
								// The multiplier is the line's share of the original LIM quantity.
								// Example: line 4 and LIM 2 give a multiplier of 2.
								line.Multiplier = oldQuantities[line.LineItemID]/oldQuantities[oLIM.LineItemMasterID];
								if (m_oAppObject.AppConfig.EnablePOFunctionality)
								{
									line.POLineItem.OrderQty = quantityDifference + oldQuantities[line.POLineItem.POLineItemID];
								}
							}
							else if (line.IsPKGenerated)
							{
								// Lines generated by product knowledge are zeroed rather than
								// adjusted, so the configurator can regenerate them for the new
								// quantity.
								line.Quantity = 0;
								if (m_oAppObject.AppConfig.EnablePOFunctionality)
								{
									line.POLineItem.OrderQty = 0;
								}
							}
							foreach (clsLineItem l in line.LineItems)
							{
								lines.Push(l);
							}
						}
						// At this point oLIM.Quantity equals fNewQuantity, so asking for
						// originalLIMQuantity is a real change. When that value is nonzero, it is
						// pushed through the configurator because CallConfiguratorOnQtyChange is
						// set.
						ChangeQuantity(oQuote, originalLIMQuantity, oLIM, null, customerDiscount, cancelLineEnabled, results);
					}
				}
			}
		}

		/// <summary>
		/// Applies newQuantity, splitting it over copies of the line when the first line item has a
		/// maximum quantity enabled. Example: maximum 10 and a request for 25 gives lines of 10, 10
		/// and 5.
		/// </summary>
		private bool ChangeQuantityWithMaxCheckPrivate(clsQuotation quote, float newQuantity, clsLineItemMaster lineItemMaster, clsLineItem lineItem, bool forceChange, float customerDiscount, bool cancelLineEnabled, bool calledFromPurchaseView, EditItemSharedResults results)
		{
			bool isLine = lineItem != null;
			float quantityLeft = 0;
			float currentQuantity = 1;
			bool success = true;
			clsLineItem checkLineItem = lineItem;
			if (!isLine && lineItemMaster.LineItems.Count != 0)
			{
				checkLineItem = (clsLineItem) lineItemMaster.LineItems[0];
			}
			if (checkLineItem != null && checkLineItem.MaximumQtyEnabled)
			{
				currentQuantity = checkLineItem.MaximumQty;
				// Only quantities above the maximum trigger a split. Anything at or below it goes
				// straight to ChangeQuantity.
				if (currentQuantity < newQuantity)
				{
					// An enabled maximum of zero or less cannot be split into copies, so the
					// change is refused outright.
					if (currentQuantity > 0)
					{
						MessageBoxButtons xbuttons = MessageBoxButtons.OKCancel;
						// With forceChange set, the user gets only OK, so the split cannot be
						// declined.
						if (forceChange)
						{
							xbuttons = MessageBoxButtons.OK;
						}
						if (DialogResult.Cancel == ZALDETIABox.Show(string.Format(Strings.MaxQuantityWillCopyMessage,
							currentQuantity.ToString()),
							Strings.InvalidQuantity, xbuttons))
						{
							return false;
						}
						quantityLeft = newQuantity - currentQuantity;
						newQuantity = currentQuantity;
					}
					else
					{
						ZALDETIABox.Show(string.Format(Strings.MaxQuantityMessage,
							checkLineItem.MaximumQty.ToString()),
							Strings.InvalidQuantity);
						return false;
					}
				}
			}
			
			success = ChangeQuantity(quote, newQuantity, lineItemMaster, lineItem, customerDiscount, cancelLineEnabled, results);
			// Each pass copies the original line and gives the copy at most one maximum. The loop
			// stops on the first failed copy or change, leaving the lines already made in the
			// quote.
			while (success && quantityLeft > 0)
			{
				string errorMessage = string.Empty;
				Guid newLimId = Guid.Empty;
				success = CopyItemPrivate(quote, lineItemMaster, false, false, ref newLimId, false, -1, ref errorMessage, calledFromPurchaseView, customerDiscount, false, results);

				clsLineItemMaster newLim = null;
				if (success)
				{
					newLim = quote.GetLineItemMaster(newLimId);
					success = newLim != null;
				}

				if (success)
				{
					clsLineItem newLineItem = null;
					// A line-level change targets the copy's single line item only when the copy
					// has exactly one. Otherwise the copy's quantity is changed at LIM level.
					if (isLine)
					{
						if (newLim.LineItems.Count == 1)
						{
							newLineItem = (clsLineItem) newLim.LineItems[0];
						}
					}
					// Example: 5 left with a maximum of 10 gives a last copy of 5. quantityLeft
					// then drops to -5 and the loop ends.
					float newQty = (float) Math.Min(quantityLeft, currentQuantity);
					success = ChangeQuantity(quote, newQty, newLim, newLineItem, customerDiscount, cancelLineEnabled, results);
				}
				quantityLeft -= currentQuantity;
			}
			return success;
		}

		/// <summary>
		/// Changes the quantity of an LIM, or of one line item when oLI is given. Returns false on
		/// any refusal, and the After...QuantityChangeAttempt hook runs on every path that gets
		/// past the early refusals.
		/// </summary>
		private bool ChangeQuantity(clsQuotation quote, float fNewQuantity, clsLineItemMaster oLIM, clsLineItem oLI, float customerDiscount, bool cancelLineEnabled, EditItemSharedResults results)
		{
			bool isLine = oLI != null;
			float originalQuantity = (isLine) ? oLI.Quantity : oLIM.Quantity;
			// An unchanged quantity counts as success without running hooks or touching results.
			if (originalQuantity == fNewQuantity)
			{
				return true;
			}
			// An unset revision date (MinValue) never counts as passed. A revision date of today
			// is not yet passed either, since the check is strictly before today.
			bool lrdPassed = (oLIM.EarliestLastRevisionDate != DateTime.MinValue && oLIM.EarliestLastRevisionDate < DateTime.Today);
			if (!m_oAppObject.User.ValidateSecurity("CanChangeOrderAfterLRD") & lrdPassed)
			{
				ZALDETIABox.Show("This line is past LRD so the quantity cannot be changed.", "Change Quantity");
				return false;
			}
			// Locked rapid-response lines refuse silently, with no message.
			if (oLIM.IsLocked && oLIM.RapidResponse)
			{
				return false;
			}
			// Before the revision date, locked or missing-PK lines may only be zeroed. Once past
			// it, this restriction is skipped and only the permission check above applies.
			if (!lrdPassed)
			{
				if ((oLIM.IsLocked || oLIM.MissingPK))
				{
					if (fNewQuantity != 0)
					{
						return false;
					}
				}
			}

			bool valueToRetU = true;
			if (isLine)
			{
				valueToRetU = m_oProgrammingPoints.BeforeLIQuantityChange(quote, oLIM, m_oAppObject, fNewQuantity);
			}
			else
			{
				valueToRetU = m_oProgrammingPoints.BeforeLIMQuantityChange(quote, oLIM, m_oAppObject);
			}

			if (!valueToRetU)
			{
				return false;
			}

			// The fee prompt applies only to reductions to a nonzero quantity after the revision
			// date, and not on quotes started as a PO.
			if (m_oAppObject.AppConfig.PromptForCancelFeeIfPastLRD && oLIM.EarliestLastRevisionDate != DateTime.MinValue && oLIM.EarliestLastRevisionDate < DateTime.Today && fNewQuantity != 0 && fNewQuantity < originalQuantity && !quote.StartedAsPO)
			{
				string limNumber = oLIM.NumberForDisplay.ToString();
				// Repeats until the user declines to continue, adds a positive fee, or confirms
				// waiving the fee. Cancelling the fee dialog and then refusing the waiver asks
				// again.
				for (;;)
				{
					if (MessageBox.Show(Strings.LineIsPastLRDAndFeesWillBeAppliedDoYouWantToContinue, Strings.CancelLineCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
					{
						valueToRetU = false;
						break;
					}
					double currentAmount = 0;
					foreach (clsLineItem line in oLIM.LineItems)
					{
						currentAmount += line.CustomerPrice;
					}
					// The suggested fee is the sum of customer prices times the quantity removed.
					// Example: prices 100 and 50 with the quantity going from 5 to 3 give 150 * 2
					// = 300.
					var dialog = new CancelFee(m_oAppObject.AppConfig.ApplicationIconActual, currentAmount*(originalQuantity - fNewQuantity));
					if (dialog.ShowDialog() == DialogResult.OK && dialog.Amount > 0)
					{
						var newLim = new clsLineItemMaster(quote.NextLineItemMasterNumber);
						clsLineItem newLine = new clsLineItem();
						newLine.Quantity = 1;
						newLine.CustomerPrice = dialog.Amount;
						newLine.CustomerListPrice = dialog.Amount;
						newLine.CustomerExtendedPrice = dialog.Amount;
						newLine.ListPrice = dialog.Amount;
						newLine.ConfiguratorType = ConfiguratorTypes.CancellationFee;
						newLine.Description = "Cancellation Fee for line " + limNumber;
						// Number -1 is a placeholder. Renumbering below happens only for quotes
						// never ordered and never booked; otherwise the fee LIM keeps the number
						// it was created with.
						newLine.Number = -1;
						newLim.AddLineItem(newLine);
						quote.AddLineItemMaster(newLim);
						results.AddedCancelFeeLines.Add(newLim.LineItemMasterID);
						if (!(quote.FirstOrderDate == DateTime.MinValue) || quote.WasBooked)
						{
							break;
						}

						quote.ResetLineItemMasterNumber();
						break;
					}
					if (MessageBox.Show(Strings.AreYouSureThatYouWouldLikeToWaiveTheFees, Strings.CancelLineCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					{
						break;
					}
				}
			}

			// Configurator-driven quantity changes skip the zero-quantity rules below. A zero
			// target with the flag set falls to the else branch.
			if (valueToRetU && oLIM.CallConfiguratorOnQtyChange && fNewQuantity != 0)
			{
				ConfiguratorStruct configVersion = m_oAppObject.LocalDataAccess.GetVersionInfo(oLIM.ConfiguratorVersion);
				if (configVersion != null && configVersion.ConfiguratorID != System.Guid.Empty)
				{
					// Runs on a worker thread behind a wait box. A missing or empty configurator
					// version counts as failure.
					valueToRetU = ValidateQuantityChange(quote, ref oLIM, fNewQuantity, configVersion);
				}
				else
				{
					valueToRetU = false;
				}
				if (valueToRetU)
				{
					if (LineItemMasterHelper.AfterConfiguratorQtyUpdate(quote, m_oAppObject, oLIM, oLI, m_oProgrammingPoints, customerDiscount, originalQuantity))
					{
						results.QuantityChangedLines.Add(oLIM.LineItemMasterID);
					}
                    results.DisplayQuote = true;
					results.QuoteSetDirty = true;
				}
			}
			else if (valueToRetU)
			{
				if (fNewQuantity == 0)
				{
                    // A zero quantity on a manufacturer-installed line, with installation lines
                    // enabled, is set directly. Otherwise zero means cancel the line, or refuse
                    // when zero-quantity cancel is off or not enabled for this caller.
                    if (!(m_oAppObject.AppConfig.InstallationLinesEnabled && oLI != null && oLI.Installable == Installable.ManufacturerInstalled))
					{
						if (m_oAppObject.AppConfig.EnableLineItemZeroQtyCancel && cancelLineEnabled)
						{
							valueToRetU = SetLineCancelledStatusPrivate(quote, oLIM, CanceledStatus.Canceled, false, false, results);	
						}
						else
						{
							valueToRetU = false;
						}
					}
				}

				if (valueToRetU)
				{
					LineItemMasterHelper.SetLineItemMasterQuantity(oLIM, oLI, fNewQuantity, m_oAppObject, quote, m_oProgrammingPoints);
					results.QuantityChangedLines.Add(oLIM.LineItemMasterID);
					if (m_oProgrammingPoints.RefreshQuote)
					{
                        m_oProgrammingPoints.RefreshQuote = false;
						results.DisplayQuote = true;
					}
					else
					{
						results.UpdatePricingTotals = true;
					}
					results.QuoteSetDirty = true;
				}

			}
			if (isLine)
			{
				m_oProgrammingPoints.AfterLIQuantityChangeAttempt(quote, oLIM, m_oAppObject, valueToRetU);
			}
			else
			{
				m_oProgrammingPoints.AfterLIMQuantityChangeAttempt(quote, oLIM, m_oAppObject, valueToRetU);
			}

			if (valueToRetU)
			{
				results.DisplayQuote = true;
			}
			return valueToRetU;
		}
		
		private void ValidateQuantityChangeThread(object args)
		{
			// Runs on the worker thread. Exceptions are caught into ErrorMessage so the caller can
			// show them rather than let them escape the thread.
			ValidateQuantityChangeThreadParams threadArgs = args as ValidateQuantityChangeThreadParams;
			try
			{
				threadArgs.Success = HelperClasses.LineItemMasterHelper.RunConfiguratorForLineItemMasterQuantityChange(
					threadArgs.Quote, ref threadArgs.LIM, m_oAppObject, m_oProgrammingPoints, threadArgs.NewQuantity,
					threadArgs.CS, null, null, default(WebConfiguratorContext), out threadArgs.ErrorMessage);
			}
			catch(Exception e)
			{
				threadArgs.ErrorMessage = e.Message;
				threadArgs.Success = false;
			}
		}

		private bool LIMHasRapidResponse(clsLineItemMaster LIM)
		{
			bool hasRapidResponse = false;
			foreach (clsLineItem li in LIM.LineItems)
			{
				hasRapidResponse = LIHasRapidResponse(li);
				if (hasRapidResponse)
				{
					break;
				}
			}
			return hasRapidResponse;
		}

		private bool LIHasRapidResponse(clsLineItem LI)
		{
			bool hasRapidResponse = false;
			if (LI.POLineItem != null && LI.POLineItem.RapidResponse)
			{
				hasRapidResponse = true;
			}
			if (!hasRapidResponse)
			{
				foreach (clsLineItem childLI in LI.LineItems)
				{
					if (LIHasRapidResponse(childLI))
					{
						hasRapidResponse = true;
						break;
					}
				}
			}
			return hasRapidResponse;
		}

		private bool IsSpecialOrderUnit( clsLineItemMaster oLIM)
		{
			/* Check to see if the unit is a Special Order Unit, either by the
			Special Order flag on the first line or on its first child line. */
			if (oLIM.LineItems.Count > 0)
			{
				clsLineItem tempLINew = (clsLineItem)oLIM.LineItems[0];
				if (tempLINew != null && tempLINew.SpecialOrderUnit == true)
				{
					return true;
				}
                if (tempLINew.LineItems.Count > 0 &&
tempLINew.LineItems[0] != null &&
tempLINew.LineItems[0].SpecialOrderUnit == true)
                {
                    return true;
                }

			}
			return false;
		}

		private bool IsLineApproved(clsLineItemMaster oLIM, clsLineItem oLI)
		{
			bool isLineApproved = false;
			if (oLIM.SpecialOrderLineCount() == 1 || oLI == null)
			{
				if ((clsLineItem)oLIM.LineItems[0] != null)
				{
					isLineApproved = ((clsLineItem)oLIM.LineItems[0]).SpecialOrderApproval;
				}
			}
			else
			{
				isLineApproved = oLI.SpecialOrderApproval;
			}
			return isLineApproved;
		}

		/// <summary>
		/// With special-order quotes off, a failure means non-empty not-approved changes. With them
		/// on, it means the process is complete but not approved.
		/// </summary>
		private bool IsLineApprovalFailed(clsLineItemMaster oLIM, clsLineItem oLI)
		{
			bool isLineApprovalFailed = false;
			if (!m_oAppObject.AppConfig.SpecialOrderQuotes)
			{
				if (oLIM.SpecialOrderLineCount() == 1 || oLI == null)
				{
					if ((clsLineItem)oLIM.LineItems[0] != null && !(((clsLineItem)oLIM.LineItems[0]).SpecialOrderChangesNotApproved == null) && (((clsLineItem)oLIM.LineItems[0])).SpecialOrderChangesNotApproved.Length > 0)
					{
						isLineApprovalFailed = true;
					}
				}
				else if (oLI.SpecialOrderChangesNotApproved != null && oLI.SpecialOrderChangesNotApproved.Length > 0)
				{
					isLineApprovalFailed = true;
				}
			}
			else
			{
				if (oLIM.SpecialOrderLineCount() == 1 || oLI == null)
				{
					if ((clsLineItem)oLIM.LineItems[0] != null && ((clsLineItem)oLIM.LineItems[0]).IsSpecialOrderProcessComplete(m_oAppObject.AppConfig.GenerateWorkflowTasksForLineItemChildLines) && !((clsLineItem)oLIM.LineItems[0]).SpecialOrderApproval)
					{
						isLineApprovalFailed = true;
					}
				}
				else if (oLI.IsSpecialOrderProcessComplete(m_oAppObject.AppConfig.GenerateWorkflowTasksForLineItemChildLines) && !oLI.SpecialOrderApproval)
				{
					isLineApprovalFailed = true;
				}
			}
			return isLineApprovalFailed;
		}

		private bool CanEditSpecialOrderUnit()
		{
			return SpecialOrderHelper.CanEditSpecialOrderUnit(m_oAppObject);
		}

		private void CopyLineItemIDs(clsLineItem oLINew, clsLineItem oLIOld)
		{
			if (oLINew != null && oLIOld != null)
			{
				oLINew.LineItemID = oLIOld.LineItemID;
				for (int j = 0; j < oLINew.LineItems.Count; j++)
				{
					if (oLIOld.LineItems.Count > j)
					{
						CopyLineItemIDs(((clsLineItem)oLINew.LineItems[j]), ((clsLineItem)oLIOld.LineItems[j]));
					}
				}
			}
		}

		private bool CheckLocking(Guid QuoteID)
		{
			bool success = true;
			LockReason lr = m_oAppObject.RemoteDataAccessSQL.QuoteLocked(QuoteID);

			if (lr == LockReason.Verified)
			{
				success = false;

				string strUsername = m_oAppObject.RemoteDataAccessSQL.GetLockUserName(QuoteID);
				DateTime dtTime = m_oAppObject.RemoteDataAccessSQL.GetLockTime(QuoteID);

				ZALDETIABox.Show(Strings.ThisQuoteIsBeingEditedBy + strUsername + Strings.ItWasLockedAt + dtTime.ToString() + ".\n", Strings.Locked);
			}
			else if (lr == LockReason.BeingProcessed)
			{
				success = false;
				ZALDETIABox.Show(Strings.TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments, Strings.Notification);
			}
			return success;
		}

		private ICustomProcess CreateCustomForm()
		{
			/* Create an instance of the specialorder form to modify the line */
			ICustomProcess sof = null;
			// Any load or cast failure is ignored, and the base form is used instead.
			if (m_oAppObject.AppConfig.SpecialOrderAssembly.Length > 0 &&
				m_oAppObject.AppConfig.SpecialOrderClass.Length > 0)
			{
				try
				{
					string saName = m_oAppObject.AppConfig.SpecialOrderAssembly;
					string sfName = m_oAppObject.AppConfig.SpecialOrderClass;
					Assembly a = Assembly.Load(saName);
					if (a != null)
					{
						sof = (ICustomProcess)a.CreateInstance(sfName, true);
					}
				}
				catch
				{
				}
			}
			if (sof == null)
			{
				sof = new BaseSpecialOrder();
			}

			return sof;
		}
		private void GetStepsDynamic(ArrayList alSteps, CustomProcessConfiguration cpc)
		{
			foreach (KeyValuePair<int, CustomProcessStepDynamic> kvp in cpc.DynamicSteps)
			{
				CustomProcessStepDynamic step = kvp.Value;
				// Users are matched by the hash of their lowercased user name, so Users must hold
				// hashes computed the same way.
				if ((step.UseEngineerGroupForSecurity && m_oAppObject.User.ValidateSecurity("Engineer")) ||
				    step.Users.Contains(m_oAppObject.User.UserName.ToLower().GetHashCode()))
				{
					StatusDataDynamic sd = new StatusDataDynamic();
					sd.status = step.WaitingStatus;
					sd.name = step.WaitingName;
					sd.Step = step;

					alSteps.Add(sd);
				}
			}
		}
		private void GetSteps(ArrayList alSteps, CustomProcessConfiguration cpc)
		{
			/* Iterate through the steps available and see if the user has permission
			 * to view the steps. */
			foreach (DictionaryEntry de in cpc.Steps)
			{
				CustomProcessStep step = (CustomProcessStep)de.Value;
				if ((step.UseEngineerGroupForSecurity && m_oAppObject.User.ValidateSecurity("Engineer")) ||
				    step.Users.Contains(m_oAppObject.User.UserName.ToLower().GetHashCode()))
				{
					StatusData sd = new StatusData();
					sd.status = step.WaitingStatus;
					sd.name = step.WaitingName;
					sd.Step = step;

					alSteps.Add(sd);
				}
			}
		}
		private ICustomProcessReadOnly CreateCustomFormReadOnly()
		{
			/* Create an instance of the specialorder form to view the line */
			ICustomProcessReadOnly sof = null;
			if (m_oAppObject.AppConfig.SpecialOrderAssembly.Length > 0 &&
				m_oAppObject.AppConfig.SpecialOrderReadOnlyClass.Length > 0)
			{
				try
				{
					string saName = m_oAppObject.AppConfig.SpecialOrderAssembly;
					string sfName = m_oAppObject.AppConfig.SpecialOrderReadOnlyClass;
					Assembly a = Assembly.Load(saName);
					if (a != null)
					{
						sof = (ICustomProcessReadOnly)a.CreateInstance(sfName, true);
					}
				}
				catch
				{ // If the custom assembly fails to load, just create the base class
				}
			}
			if (sof == null)
			{
				sof = new BaseSpecialOrderReadOnly();
			}

			return sof;
		}

		private bool IsLIMOutOfDate(clsLineItemMaster line, clsQuotation quote,
			ConfiguratorStruct latestVersion)
		{
			var isOutOfDate = false;
			// Only standard configurator lines that are not locked and have their PK are checked.
			// The assessment PK is checked before the line's own.
			if (!line.IsLocked && !line.MissingPK && latestVersion.ConfiguratorType == (int) ConfiguratorTypes.WindowAndDoor)
			{
				if (line.TouchQuote.HasAssessmentUnitConfiguration())
				{
					if (m_oAppObject.LinePKVersionIsNotLatest(quote.ClientID, latestVersion,
						line.TouchQuote.AssessmentBrandID,
						line.TouchQuote.AssessmentConfiguratorVersion, line.TouchQuote.AssessmentProductKnowledgeVer))
					{
						return true;
					}
				}
				if (!line.HasAssessmentWithoutConfiguration())
				{
					if (m_oAppObject.LinePKVersionIsNotLatest(quote.ClientID, latestVersion, line.BrandID,
						line.ConfiguratorVersion, line.ProductKnowledgeVer))
					{
						return true;
					}
				}
			}
			return isOutOfDate;
		}

		private bool IsLIMInvalidDueToProductGroupDates(clsLineItemMaster oLIM)
		{
			bool isInvalid = false;
			if (m_oAppObject.AppConfig.UseProductGroupDates || m_oAppObject.AppConfig.EnforceLineItemDates)
			{
				// A LIM with at least one line not canceled or deleted that its PK filtered out
				// (not useable) is invalid; the date checks run for the rest.
				if (oLIM.AllLinesCanceledOrDeleted() == false &&
				    oLIM.UseablePermission != UseablePermissions.Useable &&
				    oLIM.LineItemCount() > 0)
				{
					isInvalid = true;
				}
				if (!isInvalid)
				{
					foreach (clsLineItem line in oLIM.LineItems)
					{
						DateTime today = DateTime.Today;
						var hasExpand = line.HasStartStopDates();
						DateTime expandStopShip = DateTime.MinValue, expandStartShip = DateTime.MinValue, expandShipDate = DateTime.MinValue,
							expandStopOrder = DateTime.MinValue, expandStartOrder = DateTime.MinValue, expandStopQuote = DateTime.MinValue,
							expandStartQuote = DateTime.MinValue;
						if (hasExpand)
						{
							expandStartQuote = line.GetStartQuoteDate();
							expandStopQuote = line.GetStopQuoteDate();
							expandStartOrder = line.GetStartOrderDate();
							expandStopOrder = line.GetStopOrderDate();
							expandStartShip = line.GetStartShipDate();
							expandStopShip = line.GetStopShipDate();
							expandShipDate = line.GetShipDate();
						}

						if (hasExpand)
						{
							// Start dates are inclusive and stop dates exclusive, so a stop date
							// of today already counts as past. MinValue means unset.
							if (today < expandStartQuote)
							{
								isInvalid = true;
							}
							else if (expandStopQuote != DateTime.MinValue && today >= expandStopQuote)
							{
								isInvalid = true;
							}
							else if (expandStartOrder != DateTime.MinValue && today < expandStartOrder)
							{
								isInvalid = true;
							}
							else if (expandStopOrder != DateTime.MinValue && today >= expandStopOrder)
							{
								isInvalid = true;
							}
							else if (expandStartShip != DateTime.MinValue && expandShipDate != DateTime.MinValue &&
							         expandShipDate < expandStartShip)
							{
								isInvalid = true;
							}
							else if (expandStopShip != DateTime.MinValue && expandShipDate != DateTime.MinValue &&
							         expandShipDate >= expandStopShip)
							{
								isInvalid = true;
							}
						}
					}
				}
			}

			return isInvalid;
		}

		private bool IsLIMPastProductGroupQuoteDates(clsLineItemMaster oLIM)
		{
			var isInvalid = false;
			if (m_oAppObject.AppConfig.UseProductGroupDates || m_oAppObject.AppConfig.EnforceLineItemDates)
			{
				var expandStopQuote = oLIM.GetStopQuoteDate();
				var expandStartQuote = oLIM.GetStartQuoteDate();
				// Without a start date, the stop date is ignored too.
				if (expandStartQuote != DateTime.MinValue)
				{
					if (DateTime.Today < expandStartQuote)
					{
						isInvalid = true;
					}
					else if (expandStopQuote != DateTime.MinValue && DateTime.Today >= expandStopQuote)
					{
						isInvalid = true;
					}
				}
			}

			return isInvalid;
		}

		private bool IsLIMPastProductGroupShipDates(clsLineItemMaster oLIM)
		{
			var isInvalid = false;
			if (m_oAppObject.AppConfig.UseProductGroupDates || m_oAppObject.AppConfig.EnforceLineItemDates)
			{
				var expandStopShip = oLIM.GetStopShipDate();
				var expandStartShip = oLIM.GetStartShipDate();
				var expandShipDate = oLIM.GetShipDate();
				// Ship checks need both a start ship date and a ship date.
				if (expandStartShip != DateTime.MinValue && expandShipDate != DateTime.MinValue)
				{
					if (expandShipDate < expandStartShip)
					{
						isInvalid = true;
					}
					else if (expandStopShip != DateTime.MinValue && expandShipDate >= expandStopShip)
					{
						isInvalid = true;
					}
				}
			}

			return isInvalid;
		}

		private bool IsLIMPastProductGroupOrderDates(clsLineItemMaster oLIM)
		{
			var isInvalid = false;
			if (m_oAppObject.AppConfig.UseProductGroupDates || m_oAppObject.AppConfig.EnforceLineItemDates)
			{
				var expandStopOrder = oLIM.GetStopOrderDate();
				var expandStartOrder = oLIM.GetStartOrderDate();
				if (expandStartOrder != DateTime.MinValue)
				{
					if (DateTime.Today < expandStartOrder)
					{
						isInvalid = true;
					}
					else if (expandStopOrder != DateTime.MinValue && DateTime.Today >= expandStopOrder)
					{
						isInvalid = true;
					}
				}
			}

			return isInvalid;
		}

		private String BuildUpdateQuotePreferencesDictionaryKey(clsPreferences oPrefernece)
		{
			if (oPrefernece == null)
			{
				return string.Empty;
			}
			// Example key: brand 12, group "Glass", name "Tint" gives "12|Glass|Tint".
			return oPrefernece.BrandID.ToString() + "|" + oPrefernece.GroupName + "|" + oPrefernece.Name;
		}

		/// <summary>
		/// Fields, not properties, because LIM and ErrorMessage are passed by ref and out.
		/// </summary>
		private class ValidateQuantityChangeThreadParams
		{
			public clsQuotation Quote;
			public clsLineItemMaster LIM;
			public float NewQuantity;
			public ConfiguratorStruct CS;
			public string ErrorMessage;
			public bool Success;
		}
	}
}
