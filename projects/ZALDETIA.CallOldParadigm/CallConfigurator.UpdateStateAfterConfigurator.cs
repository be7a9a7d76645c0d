/*
 * Wraps calls into a configurator so that quote and line-item work can run on a chosen
 * product-knowledge version. Each operation follows the same order: ObtainConfiguratorStruct picks
 * the version, RetrieveConfigurator supplies a configurator and sometimes an AppDomain,
 * SetupConfigurator prepares it, one configurator method runs, UpdateStateAfterConfigurator copies
 * performance data, test codes and the special-order-approval flag back, and cleanup follows. When
 * the IConfigurator variant comes back, line item masters cross the call as serialization strings
 * and are rebuilt from the returned string; otherwise the IConfiguratorNoDomain object is handed
 * them by ref. The shared fields m_oQuote, oCS, m_bUseLatestPK and sPerformanceData tie these
 * methods together, and the rest of the code reads shipping IDs from quote header XML and applies
 * value-add global changes.
 */
namespace ZALDETIA.CallOldParadigm
{
	using System;
	using System.Collections.Generic;
	using TormeVex;
	using TormeVex.NameValue;
	using TormeVex.Preferences;
	using TormeVex.Quotation;
	using TormeVex.StockUnits;
	using ZALDETIA.IDataAccess;
	using ZALDETIA.ApplicationConfiguration;
	using ZALDETIA.ApplicationObject;
	using ZALDETIA.LocalDataAccess;
	using ZALDETIA.User;
	using ZALDETIA.ApplicationPreferences;
	using System.Windows.Forms;
	using System.Xml;
	using System.Drawing;
	using WeltaRia.ProgrammingPoints;
	using WeltaRia.ProgrammingPoints.Translations;
	using WeltaRia;

	public partial class CallConfigurator: IDisposable
	{
		/// <summary>
		/// Copies results back from an IConfiguratorNoDomain after a call. Performance data is only
		/// replaced when the configurator has some, so an earlier serialization survives a call
		/// that produced none. The quote's SpecialOrderApproval changes only when the caller asks
		/// for it, a quote exists, and the configurator reports SetToFalse or SetToTrue; any other
		/// value leaves it as it was. Every call in this file passes false, so only the first two
		/// steps take effect here.
		/// </summary>
		private void UpdateStateAfterConfigurator(IConfiguratorNoDomain configurator, bool checkForceQuoteSpecialOrderApproval)
		{
			if (configurator.PerformanceInfoNoDomain != null)
			{
				sPerformanceData = configurator.PerformanceInfoNoDomain.GetSerialization();
			}
			MergeTestCodes(configurator);

			if (checkForceQuoteSpecialOrderApproval && m_oQuote != null)
			{
				if (configurator.ForceQuoteSpecialOrderApproval == QuoteSpecialOrderApprovalChanges.SetToFalse)
				{
					m_oQuote.SpecialOrderApproval = false;
				}
				else if (configurator.ForceQuoteSpecialOrderApproval == QuoteSpecialOrderApprovalChanges.SetToTrue)
				{
					m_oQuote.SpecialOrderApproval = true;
				}
			}
		}

		/// <summary>
		/// Same steps as the IConfiguratorNoDomain overload, except that PerformanceInfo is
		/// assigned with no null check, so a null from the configurator clears sPerformanceData.
		/// </summary>
		private void UpdateStateAfterConfigurator(IConfigurator configurator, bool checkForceQuoteSpecialOrderApproval)
		{
			sPerformanceData = configurator.PerformanceInfo;
			MergeTestCodes(configurator);
			if (checkForceQuoteSpecialOrderApproval && m_oQuote != null)
			{
				if (configurator.ForceQuoteSpecialOrderApproval == QuoteSpecialOrderApprovalChanges.SetToFalse)
				{
					m_oQuote.SpecialOrderApproval = false;
				}
				else if (configurator.ForceQuoteSpecialOrderApproval == QuoteSpecialOrderApprovalChanges.SetToTrue)
				{
					m_oQuote.SpecialOrderApproval = true;
				}
			}
		}

		/// <summary>
		/// Returns the Clone() of currentVersion, or, when useLatestPK is set and
		/// m_oConfiguratorsToVersions has an entry for its ConfiguratorID, the Clone() of that
		/// entry. ClassToLoad is then set on the returned struct and not on currentVersion or the
		/// map entry themselves. Example: currentVersion has ID 7, useLatestPK is true and the map
		/// holds 7; the result is a clone of the mapped struct with the requested class.
		/// </summary>
		private ConfiguratorStruct ObtainConfiguratorStruct(ConfiguratorStruct currentVersion, bool useLatestPK, ConfiguratorClasses configuratorClassToLoad)
		{
			var ret = currentVersion.Clone();
			// A null map or useLatestPK false keeps the clone of the current version.
			if (m_oConfiguratorsToVersions != null && useLatestPK)
			{
				var configID = ret.ConfiguratorID;
				if (m_oConfiguratorsToVersions.ContainsKey(configID))
				{
					// Map entries are cast, so a value that is not a ConfiguratorStruct throws
					// InvalidCastException here.
					ret = ((ConfiguratorStruct)m_oConfiguratorsToVersions[configID]).Clone();
				}
			}
			ret.ClassToLoad = configuratorClassToLoad;
			return ret;
		}

		/// <summary>
		/// Checks the line's own configuration, with assessment mode off.
		/// </summary>
		private bool ValidData(clsLineItemMaster oLIM)
		{
			return ValidData(oLIM, AssessmentModes.Off);
		}

		/// <summary>
		/// Returns false for a null line. Otherwise it finds the configurator version that the line
		/// or its assessment uses and reads its version info, preferring oLDA when it is set. Only
		/// WindowSet configurators are checked. They fail when the unit configuration needed for
		/// the mode is missing. Any other type, or a null version lookup, passes.
		/// </summary>
		private bool ValidData(clsLineItemMaster oLIM, AssessmentModes ForAssessment)
		{
			if (oLIM == null)
			{
				return false;
			}
			// An assessment that has no configuration forces assessment mode, but only when the
			// caller passed Off; other modes are kept.
			if (oLIM.HasAssessmentWithoutConfiguration() && ForAssessment == AssessmentModes.Off)
			{
				ForAssessment = AssessmentModes.On;
			}

			var Valid = true;

			//See if its a window
			var ConfigID = ForAssessment.IsTrue() ? oLIM.TouchQuote.AssessmentConfiguratorVersion : oLIM.ConfiguratorVersion;

			//Check the type of said config
			ConfiguratorStruct CS;
			if (oLDA != null)
			{
				CS = oLDA.GetVersionInfo(ConfigID);
			}
			else
			{
				CS = oDA.GetVersionInfo(ConfigID);
			}

			//If it is a window
			if (CS != null && CS.ConfiguratorType == (int)ConfiguratorTypes.WindowSet)
			{
				bool xmlException;
				if (ForAssessment.IsTrue())
				{
					xmlException = !oLIM.TouchQuote.HasAssessmentUnitConfiguration();
				}
				else
				{
					// Example: UnitConfigurationNative of length 0 marks the line invalid, the
					// same as null.
					xmlException = oLIM.UnitConfigurationNative == null || oLIM.UnitConfigurationNative.Length == 0;
				}

				if (xmlException)
				{
					Valid = false;
				}
			}

			return Valid;
		}
		/// <summary>
		/// Gets an xml data string that is created internally. 
		/// </summary>
		/// <param name="oLIM">The clsLineIteamMaster (subtotal) that is being used in the Quote</param>
		/// <returns>The xml string that contains the report data (WindowRequest)</returns>
		public string GetWindowGroupReportXML(clsLineItemMaster oLIM)
		{
			// Invalid lines return an empty string without creating a configurator.
			if (!ValidData(oLIM))
			{
				return string.Empty;
			}

			string sXmlConfig = null;

			// Service lines are taken off only for the serialization, so the report XML leaves
			// them out, and they are put back so that oLIM ends as it began.
			var Services = oLIM.RemoveServiceLines();
			sXmlConfig = oLIM.GetSerialization();
			oLIM.RestoreServiceLines(Services);
			var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oLIM.ConfiguratorClass);
			AppDomain CurrentAppDomain = null;
			var Configurator = RetrieveConfigurator(ConfigStruct, ref CurrentAppDomain);

			// Runs with an empty client Guid, and the last argument tells setup whether an
			// AppDomain came back.
			SetupConfigurator(Configurator, ConfigStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, oLIM.BrandID, false, CurrentAppDomain != null);

			var ret = Configurator.GetWindowGroupReportingXML(sXmlConfig);
			UpdateStateAfterConfigurator(Configurator, false);

			// With caching enabled the configurator is not cleaned up here.
			if (!ConfiguratorCachingEnabled)
			{
				Cleanup(Configurator, CurrentAppDomain);
			}

			return ret;
		}
		/// <summary>
		/// Acts only on a service child quote whose app config has EditServiceLinesWithOriginalPK
		/// set, and only when the line's ConfiguratorVersion differs from the latest version. In
		/// every other case it returns true and leaves oLIM untouched. Otherwise a separate copy is
		/// priced through UpdatePrice, and only on success are its service data synced back into
		/// oLIM.
		/// </summary>
		private bool AcquireDataFromLatestPK(clsLineItemMaster oLIM, bool KeepPrices, bool KeepCustomerPices)
		{
			var Valid = true;
			//Is the quote valid for these operations eg. Service quote (on edit that generated this quote)
			if (oLIM != null && m_oQuote != null && m_oQuote.ChildType == ChildQuoteTypes.Service && m_oAppConfig != null && m_oAppConfig.EditServiceLinesWithOriginalPK)
			{
				// Passes true for the latest-version lookup whatever m_bUseLatestPK holds.
				var Struct = ObtainConfiguratorStruct(oCS, true, ConfiguratorClasses.WindowOrDoor);

				//Compare if the PK is different than the one used on the original config
				if (oLIM.ConfiguratorVersion != Struct.Version)
				{
					var lineItemMasterHolder = new clsLineItemMaster();
					// Rebuilding from the serialization gives UpdatePrice, which takes its line by
					// ref, a separate instance to work on and replace, so oLIM itself changes only
					// through SyncServiceData.
					lineItemMasterHolder.LoadSerialization(oLIM.GetSerialization());

					//Get the data from the latest PK
					lineItemMasterHolder.SetOriginalID();

					string LockXML = null;
					Valid = UpdatePrice(ref lineItemMasterHolder, KeepPrices, KeepCustomerPices, true, ref LockXML);

					//Add the service attempt number and other info back to the fresh LIM
					if (Valid)
					{
						oLIM.SyncServiceData(lineItemMasterHolder);
					}

				}


			}

			return Valid;
		}
		/// <summary>
		/// Runs the stock-unit creation through whichever configurator variant is returned. A line
		/// that fails ValidData returns false and no configurator is retrieved.
		/// </summary>
		public bool NewLineItemMasterFromStockUnit(ref clsLineItemMaster oIM, bool UseLocalSKUDataAccess, string SKUDataAccessSetupString)
		{
			var Return = false;


			if (ValidData(oIM))
			{
				var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oIM.ConfiguratorClass);

				// Exactly one of cfg and cfgWithoutDomain is expected to be used below; the branch
				// tests cfgWithoutDomain first.
				RetrieveConfigurator(ConfigStruct, out IConfiguratorNoDomain cfg, out IConfigurator cfgWithoutDomain, out AppDomain CurrentAppDomain);
				try
				{
					if (cfgWithoutDomain != null)
					{
						SetupConfigurator(cfgWithoutDomain, ConfigStruct, GetQuoteClientID(), false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, CurrentAppDomain != null);
						var sLIM = oIM.GetSerialization();
						Return = cfgWithoutDomain.NewLineItemMasterFromStockUnit(ref sLIM);
						// On the serialized path the caller's reference is replaced by a line
						// rebuilt from the returned string, even when the call returned false.
						oIM = new clsLineItemMaster();
						oIM.LoadSerialization(sLIM);

					}
					else
					{
						SetupConfigurator(cfg, ConfigStruct, GetQuoteClientID(), false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, false);
						Return = cfg.NewLineItemMasterFromStockUnit(ref oIM);
					}
					// Sits inside try, so state is copied back only when the operation did not
					// throw, while the finally block cleans up in either case.
					UpdateStateAfterConfigurator(cfg, cfgWithoutDomain, false);
				}
				finally
				{
					CleanupIfNeeded(cfg, cfgWithoutDomain, CurrentAppDomain);
				}
				if (oIM != null && Return)
				{
					// Only a successful result gets LastPKModification stamped with the current
					// time.
					oIM.LastPKModification = GetCurrentTime();
				}
			}




			return Return;
		}

		/// <summary>
		/// Unlike the creation method above, it performs no ValidData check, and oIM must not be
		/// null because its ConfiguratorClass is read first. On the serialized path both oIM and
		/// HashCodes are replaced only when the call succeeds; on failure HashCodes stays null and
		/// oIM is the caller's original.
		/// </summary>
		public bool NewStockUnitLineItemMaster(ref clsLineItemMaster oIM, out StockUnitHashCodeList HashCodes)
		{
			var Return = false;
			HashCodes = null;


			var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oIM.ConfiguratorClass);

			RetrieveConfigurator(ConfigStruct, out IConfiguratorNoDomain cfg, out IConfigurator cfgWithoutDomain, out AppDomain CurrentAppDomain);

			try
			{
				if (cfgWithoutDomain != null)
				{
					SetupConfigurator(cfgWithoutDomain, ConfigStruct, GetQuoteClientID(), false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, CurrentAppDomain != null);
					var sLIM = oIM.GetSerialization();
					string sHashCodes;
					Return = cfgWithoutDomain.NewStockUnitLineItemMaster(ref sLIM, out sHashCodes);

					if (Return)
					{
						HashCodes = new StockUnitHashCodeList();
						HashCodes.LoadSerialization(sHashCodes);
						oIM = new clsLineItemMaster();
						oIM.LoadSerialization(sLIM);
					}
				}
				else
				{
					SetupConfigurator(cfg, ConfigStruct, GetQuoteClientID(), false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, false);
					Return = cfg.NewStockUnitLineItemMaster(ref oIM, out HashCodes);

				}
				UpdateStateAfterConfigurator(cfg, cfgWithoutDomain, false);

			}
			finally
			{
				CleanupIfNeeded(cfg, cfgWithoutDomain, CurrentAppDomain);
			}




			return Return;
		}

		/// <summary>
		/// Follows the same flow as NewStockUnitLineItemMaster, but also passes PKVendorID and the
		/// line itself into SetupConfigurator.
		/// </summary>
		public bool EditStockUnitLineItemMaster(ref clsLineItemMaster oIM, out StockUnitHashCodeList HashCodes, int? PKVendorID)
		{
			var Return = false;
			HashCodes = null;
			var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oIM.ConfiguratorClass);

			RetrieveConfigurator(ConfigStruct, out IConfiguratorNoDomain cfg, out IConfigurator cfgWithoutDomain, out AppDomain CurrentAppDomain);

			try
			{
				if (cfgWithoutDomain != null)
				{
					SetupConfigurator(cfgWithoutDomain, ConfigStruct, GetQuoteClientID(), false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, CurrentAppDomain != null, PKVendorID, oIM);
					var sLIM = oIM.GetSerialization();
					string sHashCodes;
					Return = cfgWithoutDomain.EditStockUnitLineItemMaster(ref sLIM, out sHashCodes);

					if (Return)
					{
						HashCodes = new StockUnitHashCodeList();
						HashCodes.LoadSerialization(sHashCodes);
						oIM = new clsLineItemMaster();
						oIM.LoadSerialization(sLIM);
					}
				}
				else
				{
					SetupConfigurator(cfg, ConfigStruct, GetQuoteClientID(), false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, false, PKVendorID, oIM);
					Return = cfg.EditStockUnitLineItemMaster(ref oIM, out HashCodes);

				}
				UpdateStateAfterConfigurator(cfg, cfgWithoutDomain, false);

			}
			finally
			{
				CleanupIfNeeded(cfg, cfgWithoutDomain, CurrentAppDomain);
			}
			return Return;
		}

		/// <summary>
		/// Packs the ref and out arguments into a params object, runs the params-based overload,
		/// then copies every field back. ParentConfiguratorType is never set here, so the overload
		/// receives that property's default.
		/// </summary>
		public bool UpdateStockUnitProductKnowledge(ref clsLineItemMaster oIM, ref string ChangesXML, out StockUnitHashCodeList HashCodes, out clsNameValueVisibleList[] OverridePriceModsPerLine, bool ForceSaveSKUs, int? PKVendorID)
		{
			var mainParams = new CallConfiguratorUpdateStockUnitPKParams()
			{
				LineItemMaster = oIM,
				ChangesXml = ChangesXML,
				PKVendorID = PKVendorID
			};
			var Return = UpdateStockUnitProductKnowledge(mainParams, ForceSaveSKUs);
			oIM = mainParams.LineItemMaster;
			ChangesXML = mainParams.ChangesXml;
			HashCodes = mainParams.HashCodes;
			OverridePriceModsPerLine = mainParams.OverridePriceModsPerLine;
			
			return Return;
		}
		
		/// <summary>
		/// Results reach mainParams only after the configurator call returns without throwing. A
		/// line that fails ValidData leaves mainParams untouched and returns false.
		/// </summary>
		public bool UpdateStockUnitProductKnowledge(CallConfiguratorUpdateStockUnitPKParams mainParams, bool ForceSaveSKUs)
		{
			var sLIM = mainParams.LineItemMaster;
			var Return = false;
			StockUnitHashCodeList HashCodes = null;
			string ChangesXMLLocal = mainParams.ChangesXml;
			clsNameValueVisibleList[] OverridePriceModsPerLine = null;

			if (ValidData(sLIM))
			{
				var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, sLIM.ConfiguratorClass);

				RetrieveConfigurator(ConfigStruct, out IConfiguratorNoDomain cfg, out IConfigurator cfgWithoutDomain, out AppDomain CurrentAppDomain);


				try
				{
					if (cfgWithoutDomain != null)
					{
						SetupConfigurator(cfgWithoutDomain, ConfigStruct, GetQuoteClientID(), false, false, false, true, sLIM.UnitConfigLastModified, sLIM.BrandID, sLIM.IsDealerQuoteLine, CurrentAppDomain != null, mainParams.PKVendorID, sLIM);
						// ParentConfiguratorType is set after setup and before the update, on
						// whichever configurator is used.
						cfgWithoutDomain.ParentConfiguratorType = mainParams.ParentConfiguratorType;
						var sLIMString = sLIM.GetSerialization();
						string sHashCodes;
						string[] OverridePriceModsPerLineHolder;
						Return = cfgWithoutDomain.UpdateStockUnitProductKnowledge(ref sLIMString, ref ChangesXMLLocal, false, out sHashCodes, out OverridePriceModsPerLineHolder);

						if (Return)
						{
							HashCodes = new StockUnitHashCodeList();
							HashCodes.LoadSerialization(sHashCodes);
							// Override price mods come back as an array of serialization strings
							// and are turned into one name-value list per entry.
							var nvList = clsNameValueVisibleList.LoadSerialization(OverridePriceModsPerLineHolder, true);
							OverridePriceModsPerLine = nvList;
							sLIM = new clsLineItemMaster();
							sLIM.LoadSerialization(sLIMString);
						}
					}
					else
					{
						SetupConfigurator(cfg, ConfigStruct, GetQuoteClientID(), false, false, false, true, sLIM.UnitConfigLastModified, sLIM.BrandID, sLIM.IsDealerQuoteLine, false, mainParams.PKVendorID, sLIM);
						cfg.ParentConfiguratorType = mainParams.ParentConfiguratorType;
						Return = cfg.UpdateStockUnitProductKnowledge(ref sLIM, ref ChangesXMLLocal, false, ForceSaveSKUs, out HashCodes, out OverridePriceModsPerLine);

					}
					UpdateStateAfterConfigurator(cfg, cfgWithoutDomain, false);

					mainParams.LineItemMaster = sLIM;
					mainParams.ChangesXml = ChangesXMLLocal;
					mainParams.HashCodes = HashCodes;
					mainParams.OverridePriceModsPerLine = OverridePriceModsPerLine;
				}
				finally
				{
					CleanupIfNeeded(cfg, cfgWithoutDomain, CurrentAppDomain);
				}
			}




			return Return;
		}
		/// <summary>
		/// Always loads the WindowOrDoor configurator class, whatever the line's own class. Hash
		/// codes are built only when the lookup succeeds and returns a non-empty string, so
		/// hashCodes can be null even when the result is true.
		/// </summary>
		public bool DoStockUnitReverseLookup(clsLineItemMaster lineItemMaster, bool generateAllHashCodes, out StockUnitHashCodeList hashCodes)
		{
			var ret = false;
			hashCodes = null;


			var configStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.WindowOrDoor);

			RetrieveConfigurator(configStruct, out IConfiguratorNoDomain configurator, out IConfigurator configuratorWithoutDomain, out AppDomain currentAppDomain);

			try
			{
				var quoteID = GetQuoteClientID();
				if (configuratorWithoutDomain != null)
				{
					SetupConfigurator(configuratorWithoutDomain, configStruct, quoteID, false, false, false, false, DateTime.MinValue, lineItemMaster.BrandID, false, currentAppDomain != null, null, lineItemMaster);
					var lineItemMasterStr = lineItemMaster.GetSerialization();
					string hashCodesStr;
					ret = configuratorWithoutDomain.DoStockUnitReverseLookup(ref lineItemMasterStr, generateAllHashCodes, out hashCodesStr);

					if (ret && !string.IsNullOrEmpty(hashCodesStr))
					{
						hashCodes = new StockUnitHashCodeList();
						hashCodes.LoadSerialization(hashCodesStr);
					}

					// lineItemMaster is a by-value parameter, so the rebuilt line replaces only
					// the local reference.
					lineItemMaster = new clsLineItemMaster();
					lineItemMaster.LoadSerialization(lineItemMasterStr);
				}
				else
				{
					SetupConfigurator(configurator, configStruct, quoteID, false, false, false, false, DateTime.MinValue, lineItemMaster.BrandID, false, false, null, lineItemMaster);
					ret = configurator.DoStockUnitReverseLookup(lineItemMaster, generateAllHashCodes, out hashCodes);

				}
				UpdateStateAfterConfigurator(configurator, configuratorWithoutDomain, false);

			}
			finally
			{
				CleanupIfNeeded(configurator, configuratorWithoutDomain, currentAppDomain);
			}
			return ret;
		}

		/// <summary>
		/// Follows the same flow as NewLineItemMasterFromUnitConfig's siblings, but uses the
		/// supplied gClientID rather than the quote's client ID, and passes the line to setup
		/// through the named oIM argument.
		/// </summary>
		public bool LoadNewLineItemMasterFromUnitConfig(ref clsLineItemMaster oIM, Guid gClientID)
		{
			var Return = false;
			

			if (ValidData(oIM))
			{
				var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oIM.ConfiguratorClass);

			RetrieveConfigurator(ConfigStruct, out IConfiguratorNoDomain cfg, out IConfigurator cfgWithoutDomain, out AppDomain CurrentAppDomain);
			
			try
			{
			if (cfgWithoutDomain != null)
			{
				SetupConfigurator(cfgWithoutDomain, ConfigStruct, gClientID, false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, CurrentAppDomain != null, oIM:oIM);
				var sLIM = oIM.GetSerialization();
				Return = cfgWithoutDomain.LoadNewLineItemMasterFromUnitConfig(ref sLIM);
				oIM = new clsLineItemMaster();
				oIM.LoadSerialization(sLIM);

			}
			else
			{
				SetupConfigurator(cfg, ConfigStruct, gClientID, false, false, false, true, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine, false, oIM:oIM);
				Return = cfg.LoadNewLineItemMasterFromUnitConfig(ref oIM);
			}
			UpdateStateAfterConfigurator(cfg, cfgWithoutDomain, false);
									}
			finally
			{
							CleanupIfNeeded(cfg, cfgWithoutDomain, CurrentAppDomain);
						}
			}




			return Return;
		}

		/// <summary>
		/// Applies value-add global changes to the whole quote and returns the IDs of the line item
		/// masters it changed. It needs m_oQuote to be set, and the configurator must implement
		/// IValueAdd or the cast throws. The wait cursor covers only retrieval and setup.
		/// </summary>
		public List<Guid> DoGlobalChangesVA()
		{
			var ret = new List<Guid>();
			DisplayRemoteWarning();
			Cursor.Current = Cursors.WaitCursor;

			AppDomain CurrentAppDomain = null;
			var obj = RetrieveConfigurator(this.oCS, ref CurrentAppDomain);
			SetupConfigurator(obj, this.oCS, m_oQuote.ClientID, false, false, false, false, DateTime.MinValue, 0, false, CurrentAppDomain != null);

			Cursor.Current = Cursors.Default;

			var oGC = (IValueAdd)obj;
			
			// The returned dictionary is keyed by LineItemMasterID; lines without an entry are
			// skipped.
			var itemsDict = oGC.OpenValueAddConfiguratorInGlobalMode(m_oQuote);
			foreach (clsLineItemMaster oLIM in m_oQuote.LineItemMasters)
			{
				if (itemsDict.ContainsKey(oLIM.LineItemMasterID))
				{
					var services = oLIM.RemoveServiceLines();
					var valueAddItems = oGC.GetValueAddLineItemsFromGlobalMode(oLIM, itemsDict[oLIM.LineItemMasterID]);
					// Old GlobalChanges items are removed from the first line item before the new
					// items are added, so running this twice does not stack them; the line must
					// have at least one line item.
					RemoveAllValueAdd((clsLineItem)oLIM.LineItems[0]);
					var prefinish = false;

					foreach (clsLineItem item in valueAddItems)
					{
						((clsLineItem)oLIM.LineItems[0]).LineItems.Add(item);
						// PreFinished is ORed across the new items. Example: items marked false
						// and true give true, while no items give false, which clears a Unit's
						// flag.
						prefinish |= item.PreFinished;
					}

					if (((clsLineItem)oLIM.LineItems[0]).UnitType == "Unit" || ((clsLineItem)oLIM.LineItems[0]).UnitType == "Composite")
					{
						((clsLineItem)oLIM.LineItems[0]).PreFinished = prefinish;
					}

					oLIM.RestoreServiceLines(services);
					ret.Add(oLIM.LineItemMasterID);
				}
			}

			if (!ConfiguratorCachingEnabled)
			{
				Cleanup(obj, CurrentAppDomain);
			}

			return ret;
		}

		/// <summary>
		/// Resolves a shipping ID in order of precedence: a non-empty ClientChangeShippingID; then
		/// ClientShippingRecordID when the address is not overridden and the ID is non-empty; then
		/// the quote header XML; otherwise Guid.Empty. quote must not be null.
		/// </summary>
		public static Guid GetQuoteClientShippingID(clsQuotation quote)
		{
			var shippingID = Guid.Empty;
			            if (quote.quoteShippingInfo != null && quote.quoteShippingInfo.ClientChangeShippingID != Guid.Empty)
			{
				shippingID = quote.quoteShippingInfo.ClientChangeShippingID;
			            }
			else if (quote.quoteShippingInfo != null && quote.quoteShippingInfo.AddressOverride == false && quote.quoteShippingInfo.ClientShippingRecordID != Guid.Empty)
			{
					shippingID = quote.quoteShippingInfo.ClientShippingRecordID;
			}
			else if (quote.QuoteHeader != null && quote.QuoteHeader.QuoteHeaderXML != null && quote.QuoteHeader.QuoteHeaderXML.Length > 0)
			{
				shippingID = GetShippingID(quote.QuoteHeader.QuoteHeaderXML, true);
			}
			return shippingID;
		}

		/// <summary>
		/// Parses the header XML. When the modifyaddress flag is true and the caller asks for it,
		/// the result is Guid.Empty; otherwise the shipid node's Value attribute is returned. A
		/// flag that fails bool.TryParse counts as false, and a missing shipid node gives
		/// Guid.Empty. Malformed XML makes LoadXml throw XmlException, and a shipid value that is
		/// not a Guid makes the constructor throw FormatException.
		/// </summary>
		private static Guid GetShippingID(string xml, bool returnEmptyGuidIfOverrride)
		{
			var shippingID = Guid.Empty;

			if (xml != null && xml.Length > 0)
			{
				var xmldoc = new XmlDocument();
				xmldoc.LoadXml(xml);


				var modifyAddress = false;
				var xmlNode = xmldoc.SelectSingleNode("/QuoteHeaderXML/Shipping/modifyaddress");
				if (xmlNode != null)
				{
					bool.TryParse(xmlNode.Attributes["Value"].Value, out modifyAddress);
				}

				//if override is onm return an empty guid
				if (returnEmptyGuidIfOverrride && modifyAddress)
				{
					shippingID = Guid.Empty;
				}
				else
				{
					var node = xmldoc.SelectSingleNode("/QuoteHeaderXML/Shipping/ShippingAddress/shipid");
					if (node != null)
					{
						shippingID = new Guid(node.Attributes["Value"].Value);
					}
				}
			}
			return shippingID;
		}

		/// <summary>
		/// Used as the client ID in most setups; Guid.Empty when no quote is loaded.
		/// </summary>
		private Guid GetQuoteClientID()
		{
			if (m_oQuote != null)
			{
				return m_oQuote.ClientID;
			}

			return Guid.Empty;
		}

		/// <summary>
		/// Walks the line item tree depth-first. It removes each GlobalChanges child and recurses
		/// into the other children, and the children of a removed item are not visited. The index
		/// advances only when nothing was removed, so the item that slides into slot i is still
		/// checked. Example: [G, A, G] becomes [A, G] with i at 0, A is searched, i becomes 1, and
		/// the second G is removed, leaving [A].
		/// </summary>
		private void RemoveAllValueAdd(clsLineItem lineItemToClear)
		{
			var i = 0;
			while (i < lineItemToClear.LineItems.Count)
			{
				var lineItem = lineItemToClear.LineItems[i];
				if (lineItem.ConfiguratorType == ConfiguratorTypes.GlobalChanges)
				{
					lineItemToClear.LineItems.RemoveAt(i);
				}
				else
				{
					RemoveAllValueAdd(lineItem);
					i++;
				}
			}
		}
		
		/// <summary>
		/// Uses the WindowOrDoor class of the selected version. The image and name are filled by
		/// the configurator through the ref arguments, and its integer result is returned
		/// unchanged.
		/// </summary>
		public int CallAddFormForWindowsetID(int BrandID, ref Image WindowsetDisplayImage, ref string WindowsetDisplayName)
		{
			//Get the latest version & id
			var ConfigStruct = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.WindowOrDoor);

			AppDomain CurrentAppDomain = null;
			var Configurator = RetrieveConfigurator(ConfigStruct, ref CurrentAppDomain);

			var quoteID = GetQuoteClientID();
			SetupConfigurator(Configurator, ConfigStruct, quoteID, false, false, false, false, DateTime.MinValue, BrandID, false, CurrentAppDomain != null);

			var ret = Configurator.CallAddFormForWindowsetID(ref WindowsetDisplayImage, ref WindowsetDisplayName);
			UpdateStateAfterConfigurator(Configurator, false);

			if (!ConfiguratorCachingEnabled)
			{
				Cleanup(Configurator, CurrentAppDomain);
			}
			return ret;
		}

		/// <summary>
		/// Fills AppObject.ConfiguratorLatestVersions only when it is null, so later calls keep the
		/// first list. Only DoorOrWindow and WindowSet structs count, and each one gets its own
		/// CallConfigurator to ask for the latest version number, recorded against its configurator
		/// type.
		/// </summary>
		public static void EnsureAppObjectConfiguratorLatestVersionsSet(clsApplicationObject AppObject)
		{
			if (AppObject.ConfiguratorLatestVersions == null)
			{
				var CLV = new ConfiguratorLatestVersionList();

				ConfiguratorStructList colConfigurators;
				// Local data access is preferred when present; the remote call takes one fewer
				// argument.
				if (AppObject.LocalDataAccess != null)
				{
					colConfigurators = AppObject.LocalDataAccess.GetAllConfigurators(false, false);
				}
				else
				{
					colConfigurators = AppObject.RemoteDataAccessSQL.GetAllConfigurators(false);
				}

				foreach (ConfiguratorStruct oCS in colConfigurators)
				{
					if (oCS != null && (oCS.ConfiguratorType == (int)ConfiguratorTypes.DoorOrWindow || oCS.ConfiguratorType == (int)ConfiguratorTypes.WindowSet))
					{
						var Configurator = new CallConfigurator(oCS, AppObject, null, null, null);

						var iVersion = Configurator.GetLatestVersionNumber();
						CLV.Add((ConfiguratorTypes)oCS.ConfiguratorType, iVersion);
					}
				}
				AppObject.ConfiguratorLatestVersions = CLV;
			}
		}

		/// <summary>
		/// These overloads default the list to null and the quick code and error message to empty
		/// strings.
		/// </summary>
		private void SetLineItemMasterParams(ConfiguratorLineItemMasterParams Params, clsLineItemMaster LineItemMaster, bool UpdatePreferences, PreferenceGroupList Preferences)
		{
			SetLineItemMasterParams(Params, null, LineItemMaster, UpdatePreferences, Preferences);
		}

		private void SetLineItemMasterParams(ConfiguratorLineItemMasterParams Params, LineItemMasterList LineItemMasterList, clsLineItemMaster LineItemMaster, bool UpdatePreferences, PreferenceGroupList Preferences)
		{
			SetLineItemMasterParams(Params, LineItemMasterList, LineItemMaster, string.Empty, string.Empty, UpdatePreferences, Preferences);
		}

		private void SetLineItemMasterParams(ConfiguratorLineItemMasterParams Params, LineItemMasterList LineItemMasterList, clsLineItemMaster LineItemMaster, string QuickCode, string ErrorMessage, bool UpdatePreferences, PreferenceGroupList Preferences)
		{
			if (Params == null)
			{
				Params = new ConfiguratorLineItemMasterParams();
			}
			else
			{
				// Reset runs before the fields are assigned, so values from an earlier use of the
				// same params object do not carry over.
				Params.Reset();
			}

			Params.LineItemMaster = LineItemMaster;
			Params.LineItemMasterList = LineItemMasterList;
			Params.QuickCode = QuickCode;
			Params.ErrorMessage = ErrorMessage;
			Params.UpdatePreferences = UpdatePreferences;
			Params.PreferenceConfiguration = Preferences;
		}

		/// <summary>
		/// Asks about the WindowOrDoor class of the version chosen by m_bUseLatestPK.
		/// </summary>
		public ManufacturerMeasurementTypes GetMeasurementType(int BrandID)
		{
			var ConfigVersion = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, ConfiguratorClasses.WindowOrDoor);

			return GetMeasurementType(BrandID, ConfigVersion);
		}

		public ManufacturerMeasurementTypes GetMeasurementType(int BrandID, ConfiguratorStruct versioninfo)
		{

			// BackEndType is only the starting value; both branches overwrite it with the
			// configurator's answer.
			var Return = BackEndType;

			var quoteID = GetQuoteClientID();

			RetrieveConfigurator(versioninfo, out IConfiguratorNoDomain cfg, out IConfigurator cfgWithoutDomain, out AppDomain CurrentAppDomain);

			try
			{
			if (cfgWithoutDomain != null)
			{
				SetupConfigurator(cfgWithoutDomain, versioninfo, quoteID, false, false, false, false, DateTime.MinValue, BrandID, false, CurrentAppDomain != null);

				Return = cfgWithoutDomain.GetBackendMeasurementType();
			}
			else
			{
				SetupConfigurator(cfg, versioninfo, quoteID, false, false, false, false, DateTime.MinValue, BrandID, false, false);
				Return = cfg.GetBackendMeasurementType();
			}
						}
			finally
			{
CleanupIfNeeded(cfg, cfgWithoutDomain, CurrentAppDomain);				}
			return Return;
		}


		/// <summary>
		/// Releases the cached configurators: the no-domain one through the single-argument
		/// Cleanup, and the other together with its AppDomain.
		/// </summary>
		public void Dispose()
		{
				if(CurrentConfiguratorNoDomain != null)
				{
				Cleanup(CurrentConfiguratorNoDomain);
				}

				if(CurrentConfigurator != null)
				{
				Cleanup(CurrentConfigurator, AppDomainForCurrentConfigurator);
				}


		}

		/// <summary>
		/// Loads translation data only when UseAppDomainInterface reports false for the chosen
		/// version; otherwise configurator stays null, nothing runs, and Cleanup still receives the
		/// null in finally.
		/// </summary>
		public void LoadTranslationsData()
		{
			ConfiguratorStruct configStruct = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, ConfiguratorClasses.WindowOrDoor);
			bool useDomain = UseAppDomainInterface(configStruct);
			IConfiguratorNoDomain configurator = null;

			if (!useDomain)
			{
				configurator = this.CreateConfigurator(configStruct);
			}

			try
			{
				if (configurator != null)
				{
					// Uses an empty client Guid and brand 0, and passes true as the last argument
					// even though no AppDomain is involved on this path.
					SetupConfigurator(configurator, configStruct, Guid.Empty, false, false, false, false, DateTime.MinValue, 0, false, true);
					configurator.RunForLoadTranslationsData();
				}
			}
			finally
			{
				Cleanup(configurator);
			}
		}
	}
}
