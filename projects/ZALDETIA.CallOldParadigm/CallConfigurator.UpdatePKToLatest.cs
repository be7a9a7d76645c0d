using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
//classes from other solutions
using TormeVex;
using TormeVex.Brands;
using TormeVex.ConfiguratorAndEditor;
using TormeVex.PKConformanceRules;
using TormeVex.Quotation;
using ZALDETIA.CommonUI;
using ZALDETIA.IDataAccess;
using WeltaRia;
using IConfiguratorNoDomain = WeltaRia.IConfiguratorNoDomain;
namespace ZALDETIA.CallOldParadigm
{
	/// <summary>
	/// Summary description for clsConfigCaller.
	/// the old intent of this class was to allow calls to several different types
	/// of configurator singletons, using different method names for the same 
	/// action, without the rest of the VB6 code having to know that.
	/// this was a sort of adapter pattern.
	/// The new intent of this class is to allow calls to the same configurator singleton
	/// over and over, using new domains for Copy and CreateNewLine, hence the
	/// name change from ConfigCaller to Configurator.
	///
	/// Also, the singletons are not only manipulated, but also obtained - with the
	/// need to switch between different types (very key for the BaseUnitConfigurator),
	/// and the need to switch new domains.  This has all raised the level of
	/// difficulty in designing this enough that I think a lot more structure is
	/// appropriate.
	/// </summary>
	public partial class CallConfigurator: IDisposable
	{
		/// <summary>
		/// Method returns true if any updates were made to the LineItemMaster.
		/// Check for messages that inform the user of polite or serious errors
		/// in pk conversion.
		/// The UpdatePKToLatest takes are of updates done to LIM passed to it. Line items manually
		/// marked for proposal will NOT be updated as the customers chose to keep the old line item PK. These manually
		/// marked for PK update, will need to be updated at time of reconfigure (non-proposal).
		/// If custom PK functions are being used,
		/// 1. The custom function should ideally not modify PK in proposal, its ok, you cannot stop.
		/// 2. The custom function should not do a reconfigure of the unit for above. Just do a normal reconfigure
		/// in User.cs (user app) later after PK update (if IsDirty==true).
		/// </summary>
		/// <param name="mainParams"></param>
		/// <param name="useLatestPK">if true ignore version locking for passed in line item(s)</param>
		/// <returns></returns>
		public bool UpdatePKToLatest(CallConfiguratorUpdatePKToLatestParams mainParams, bool useLatestPK)
		{
			// need to unpack
			clsLineItemMaster oIM = mainParams.LineItemMaster;
			string strChangesXML = mainParams.ChangesXml ?? string.Empty;
			PKConformanceRuleList conformanceRuleResults = new PKConformanceRuleList();

			bool bMinorLevelTest = false;
			bool bIsDirty = false;
			bool bAnyPassDirty = false;


			// A manufacturer price lock overrides the caller's flags. They are written back into
			// mainParams so the caller and every later pass see both keep flags set.
			if (oIM.HasManufacturerPriceLock())
			{
				mainParams.KeepPrices = true;
				mainParams.KeepCustomerPrices = true;
			}

			TransformationPKInfoList transformationList = mainParams.TransformationPKInfoList;
			// Fetched at most once and reused by every pass of the loop below.
			if (transformationList == null)
				transformationList = oDA.GetTransformationPKInfo();

			bool bRunTransformation = true;
			XmlDocument overallMessagesXDoc = null;
			while (bRunTransformation)
			{

				// Cleared on every pass and set again only when an intermediate version is chosen,
				// so the loop ends after a pass that goes straight to the target PK.
				bRunTransformation = false;
				// check for data errors; eventually we need to be specific; we are protecting
				//   a weak link here across InfoGroups and WSIs, if one is not available.
				if (ValidData(oIM, AssessmentModes.Purchase))
				{
					// Target for this pass; the transformation loop below may lower it to an
					// intermediate version.
					ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct(oCS, useLatestPK,
						oIM.ConfiguratorClass);


					//Transformation logic will find the applicable transformation between where
					// we are and where we are going. If we are going to a very new pk,we will find any
                    //transformations we need to do in between.
					if (!oIM.HasAssessmentWithoutConfiguration())
					{
						foreach (TransformationPKInfo info in transformationList)
						{
							// Only transformations for this line's brand whose version lies
							// strictly between the line's PK and the target PK qualify. For
							// example, with the line at 5, the target at 9 and a transformation at
							// 7, this pass goes to 7 and the next pass goes on from there. The
							// first match in list order is taken.
							if (info.BrandID == oIM.BrandID && info.PKVersion > oIM.ProductKnowledgeVer && info.PKVersion < oCurUnitCS.PKVersion)
							{
								// In this mode each intermediate release has to be present in the
								// local store before it can be run.
								if (DataAccessMode == ConfiguratorDataAccessModes.NoAppDomainReallyPoorHackForSSOP)
								{
									if (!VerifyPKIsAvailable(info.PKVersion, info.BrandID, oCS.ConfiguratorID, oCS.VersionNumber))
									{
										// On a missing release, ChangesXml holds only this error,
										// messages merged from earlier passes are dropped, and the
										// line item master is not written back.
										string missingReleaseMessage = string.Format(CallParadigmResources.Strings.MissingTransformationReleaseMessage, info.PKVersion);
										mainParams.ChangesXml = ConfiguratorUtilities.GenerateErrorXml(missingReleaseMessage,
											PKConversionErrorLevelsCommonLibrary.Error, missingReleaseMessage);
										return false;
									}
								}

								// Retargets this pass at the intermediate version instead of the
								// newest one.
								Guid guidSubsequentPK = oDA.GetVersionID(info.PKVersion, (ConfiguratorTypes)oCS.ConfiguratorType);
								oCurUnitCS = oDA.GetVersionInfo(guidSubsequentPK, oIM.ConfiguratorClass);
								bRunTransformation = true;
								break;
							}
						}
					}

					// call configurator
					IConfigurator oAppDomainConfigurator;
					IConfiguratorNoDomain oNonDomainConfigurator;
					AppDomain oAppDomain = null;
					// Exactly one of the two configurator references is expected to be set; the
					// branches below choose by whether the app domain one is present.
					RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
						out oAppDomainConfigurator, out oAppDomain);
					//PreEdit the LIM
					PreEditLineItemMaster oPel = new PreEditLineItemMaster(oIM,
						mainParams.KeepPrices, mainParams.KeepCustomerPrices);
					ParadigmPlus.UpdateProductKnowledgeParams input = new ParadigmPlus.UpdateProductKnowledgeParams(oIM, strChangesXML,
					                                                                            mainParams.IgnoreChangedPKData, mainParams.RunNomenclaturePKTest, mainParams.ForCopy, mainParams.CalculateQASnapshot, mainParams.InputQASnapshotSerialized, mainParams.AnswerUnansweredQuestions);
					try
					{
						// the LinesVal indicator is going to get built into the LIM
						if (oAppDomainConfigurator != null)
						{
							SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
								GetQuoteClientID(), false, mainParams.KeepPrices, mainParams.KeepCustomerPrices,
								true, oIM.UnitConfigLastModified, oIM.GetBrandIDForUpdates(), oIM.IsDealerQuoteLine,
								oAppDomain != null, null, oIM, mainParams.RunNomenclaturePKTest, false,
								mainParams.AvailableBrands, mainParams.ClientInfoPassedToConfigurator,
								mainParams.ActivePKVendors, mainParams.PKVendorClientMapping);
							oAppDomainConfigurator.ParentConfiguratorType = mainParams.ParentConfiguratorType;
							if (mainParams.OverriddenMinorLineNumber > -1)
								oAppDomainConfigurator.NextMinorLineNumber = mainParams.OverriddenMinorLineNumber;
							//set some parameters
							string dummy = oIM.GetSerialization();

							oAppDomainConfigurator.AllowPerformanceDataToBeWritten = true;
							if (mainParams.ConformanceRulesToRun != null && mainParams.ConformanceRulesToRun.Count > 0)
							{
								oAppDomainConfigurator.PKConformanceRulesSerialized = mainParams.ConformanceRulesToRun.GetSerialization();
							}
							string serializedInput = input.GetSerialization();
							// In the app domain path only strings cross the boundary. The ref
							// string carries the results back, and input is swapped for the loaded
							// copy so the result reads below work in both paths.
							bIsDirty = oAppDomainConfigurator.UpdateProductKnowledge(ref serializedInput);
							ParadigmPlus.UpdateProductKnowledgeParams UpdateOutput = new ParadigmPlus.UpdateProductKnowledgeParams();
							UpdateOutput.LoadSerialization(serializedInput);
							input = UpdateOutput;
						}
						else
						{
							SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
								GetQuoteClientID(), false, mainParams.KeepPrices, mainParams.KeepCustomerPrices,
								true, oIM.UnitConfigLastModified, oIM.GetBrandIDForUpdates(), oIM.IsDealerQuoteLine,
								false, null, oIM, mainParams.RunNomenclaturePKTest, false,
								mainParams.AvailableBrands, mainParams.ClientInfoPassedToConfigurator,
								mainParams.ActivePKVendors, mainParams.PKVendorClientMapping);
							oNonDomainConfigurator.ParentConfiguratorType = mainParams.ParentConfiguratorType;
							if (mainParams.OverriddenMinorLineNumber > -1)
								oNonDomainConfigurator.NextMinorLineNumber = mainParams.OverriddenMinorLineNumber;
							oNonDomainConfigurator.AllowPerformanceDataToBeWritten = true;
							if (mainParams.ConformanceRulesToRun != null && mainParams.ConformanceRulesToRun.Count > 0)
							{
								oNonDomainConfigurator.PKConformanceRulesSerialized = mainParams.ConformanceRulesToRun.GetSerialization();
							}
							// In this path input is passed directly and its result fields are read
							// from the same instance afterwards.
							bIsDirty = oNonDomainConfigurator.UpdateProductKnowledge(input);
						}

						//Reset state of all configurators that were called
						UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);
						mainParams.SerializedNomenclaturePKTestData = input.SerializedNomenclaturePKTestData;
						mainParams.OutputQASnapshotSerialized = input.OutputQASnapshotSerialized;
						mainParams.OutputQADifferences = input.OutputQADifferences;
						if (!string.IsNullOrEmpty(input.SerializedConformanceRuleResults))
							conformanceRuleResults.LoadSerialization(input.SerializedConformanceRuleResults);
						// The master is replaced only when the configurator returned one;
						// otherwise the one passed in is kept.
						if (!string.IsNullOrEmpty(input.SerializedLineItemMaster))
						{
							oIM = new clsLineItemMaster();
							oIM.LoadSerialization(input.SerializedLineItemMaster);
						}
						// On the first pass an empty result leaves the previous value of strChangesXML
						// in place; on later passes it leaves no messages for this pass.
						if (!string.IsNullOrEmpty(input.ChangesXML))
						{
							strChangesXML = input.ChangesXML;
						}
						else if (overallMessagesXDoc != null)
						{
							strChangesXML = string.Empty;
						}
					}
					finally
					{
						// Runs even when the configurator throws, so a created app domain is
						// always handed to cleanup.
						CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
					}
					// A dirty update always counts. A clean one counts only when messages exist
					// and none of them is at Error level.
					bAnyPassDirty |= bIsDirty;
					bMinorLevelTest = true;
					if (oIM != null && !bIsDirty)
					{
						bMinorLevelTest = strChangesXML.Length > 0 && !ConfiguratorUtilities.HasMessage(strChangesXML, PKConversionErrorLevelsCommonLibrary.Error);
					}
					AfterUpdateLineItemMaster(oIM, oPel,
						oIM != null && bMinorLevelTest, GetQuoteClientID(),
						mainParams.KeepPrices, mainParams.KeepCustomerPrices, mainParams.IgnoreOtherConfigTypes, false);
				}
				#region merge xml

				// XmlDocument.LoadXml throws on an empty string, so an empty result becomes an
				// empty messages root.
				if (string.IsNullOrEmpty(strChangesXML))
					strChangesXML = "<messages></messages>";
				// The first pass's document becomes the accumulator. Messages from later passes
				// are appended under its root in pass order.
				if (overallMessagesXDoc == null)
				{
					overallMessagesXDoc = new XmlDocument();
					overallMessagesXDoc.LoadXml(strChangesXML);
				}
				else
				{
					
					XmlDocument changesXmlThisTime = new XmlDocument();
					changesXmlThisTime.LoadXml(strChangesXML);
					XmlNode messagesNode = overallMessagesXDoc.SelectSingleNode("messages");
					foreach (XmlNode node in changesXmlThisTime.SelectSingleNode("messages").ChildNodes)
					{
						// Nodes from another XmlDocument must be imported, here deeply, before
						// they can be appended.
						XmlNode importedNode = overallMessagesXDoc.ImportNode(node, true);
						messagesNode.AppendChild(importedNode);
					}
					
				}
				#endregion
			} // while (bRunTransformation)
			// The loop body always runs at least once, so the accumulator is set by now.
			mainParams.ChangesXml = overallMessagesXDoc.OuterXml;
			mainParams.ConformanceRuleResults = conformanceRuleResults;
			mainParams.LineItemMaster = oIM;
			// True when any pass made updates.
			return bAnyPassDirty;
		}

		// create window group out of vanilla layout with specified WSID's scaled to the next highest size and 
		//  with prompts, not links. Should only be called only for brand-new unit configs like "CC2RT20GRECV2"
		//  or "CC2---20GRHCV2"
        public bool NewWindowGroupForWSIDAndLayout(int WSID, int brandID)
        {
            // Uses oCS as it is, with no ObtainConfiguratorStruct lookup for a latest version.
            ConfiguratorStruct UnitCS = oCS;
            AppDomain oNewAppDomainToUse;
            IConfigurator oAppDomainConfigurator;
            IConfiguratorNoDomain oNonDomainConfigurator;
            RetrieveConfigurator(UnitCS, out oNonDomainConfigurator,
                out oAppDomainConfigurator, out oNewAppDomainToUse);
            //configureup the configurator
			if (oAppDomainConfigurator != null)
			{
				// No client, no modified date and no line item master are passed; only the brand
				// is supplied.
				SetupConfigurator(oAppDomainConfigurator, UnitCS,
					Guid.Empty, false, false, false, false,
					DateTime.MinValue, brandID, false, false, null, null, false);
				oAppDomainConfigurator.NewWindowGroupFromWSIDAndLayout(WSID);
			}
			else
			{
				SetupConfigurator(oNonDomainConfigurator, UnitCS,
					Guid.Empty, false, false, false, false,
					DateTime.MinValue, brandID, false, false, null, null, false);
				oNonDomainConfigurator.NewWindowGroupFromWSIDAndLayout(WSID);
			}
            // Always returns true.
            return true;
        }

        /// <summary>
		/// Asks Configurator to reconstruct configuration given a serialized LIM.
		/// This is used to validate configration in Copy. The configurator will
		/// paranoidly validate that a proper unit configuration can be generated from
		/// the existing values.
		/// The serialized LIM represents the state of the LIM at the time of copy.
		/// This is not the state of the target quote
		/// </summary>
		/// <param name="mainParams"></param>
		/// <returns></returns>
		public PKTestingReconstructConfigurationOutput ReconstructConfiguration(CallConfiguratorUpdatePKToLatestParams mainParams)
		{
			clsLineItemMaster oIM = mainParams.LineItemMaster;
			// check for data errors; eventually we need to be specific; we are protecting
			//   a weak link here across InfoGroups and WSIs, if one is not available.
			PKTestingReconstructConfigurationOutput output = null;
			// Checked without an assessment mode, unlike UpdatePKToLatest.
			if (ValidData(oIM))
			{
				ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct(oCS, false,
					oIM.ConfiguratorClass);

				// call configurator
				IConfigurator oAppDomainConfigurator;
				IConfiguratorNoDomain oNonDomainConfigurator;
				AppDomain oAppDomain = null;
				RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
					out oAppDomainConfigurator, out oAppDomain);

				// Starts with no prior change messages.
				ParadigmPlus.UpdateProductKnowledgeParams input = new ParadigmPlus.UpdateProductKnowledgeParams(oIM, "",
				                                                                            mainParams.IgnoreChangedPKData, mainParams.RunNomenclaturePKTest, mainParams.ForCopy, mainParams.CalculateQASnapshot, mainParams.InputQASnapshotSerialized, mainParams.AnswerUnansweredQuestions);
				try
				{
					// the LinesVal indicator is going to get built into the LIM
					if (oAppDomainConfigurator != null)
					{
						SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
							GetQuoteClientID(), false, mainParams.KeepPrices, mainParams.KeepCustomerPrices,
							true, oIM.UnitConfigLastModified, oIM.BrandID,
							oIM.IsDealerQuoteLine, oAppDomain != null, null, oIM, mainParams.RunNomenclaturePKTest);
						oAppDomainConfigurator.ParentConfiguratorType = mainParams.ParentConfiguratorType;
						if (mainParams.OverriddenMinorLineNumber > -1)
							oAppDomainConfigurator.NextMinorLineNumber = mainParams.OverriddenMinorLineNumber;
						//set some parameters
						string lim = oIM.GetSerialization();

						oAppDomainConfigurator.AllowPerformanceDataToBeWritten = true;
						if (mainParams.ConformanceRulesToRun != null && mainParams.ConformanceRulesToRun.Count > 0)
						{
							oAppDomainConfigurator.PKConformanceRulesSerialized = mainParams.ConformanceRulesToRun.GetSerialization();
						}
						string serializedInput = input.GetSerialization();
						output = oAppDomainConfigurator.ReconstructConfiguration(serializedInput);
					}
					else
					{
						SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
							GetQuoteClientID(), false, mainParams.KeepPrices, mainParams.KeepCustomerPrices,
							true, oIM.UnitConfigLastModified, oIM.BrandID,
							oIM.IsDealerQuoteLine, false, null, oIM, mainParams.RunNomenclaturePKTest);
						oNonDomainConfigurator.ParentConfiguratorType = mainParams.ParentConfiguratorType;
						if (mainParams.OverriddenMinorLineNumber > -1)
							oNonDomainConfigurator.NextMinorLineNumber = mainParams.OverriddenMinorLineNumber;
						oNonDomainConfigurator.AllowPerformanceDataToBeWritten = true;
						if (mainParams.ConformanceRulesToRun != null && mainParams.ConformanceRulesToRun.Count > 0)
						{
							oNonDomainConfigurator.PKConformanceRulesSerialized = mainParams.ConformanceRulesToRun.GetSerialization();
						}
						output = oNonDomainConfigurator.ReconstructConfiguration(input);

					}

				}
				finally
				{
					CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
				}
			}
			// Null when ValidData rejects the line item master.
			return output;
		}

		/// <summary>
		/// checks the local data store for the given PK version of the brand
		/// </summary>
		private bool VerifyPKIsAvailable(int pkVersionNumber, int brandID, Guid configuratorID, int configuratorVersionNumber)
		{
			bool isAvailable = false;
			// Without a local data access object the version counts as unavailable, so the check
			// in UpdatePKToLatest then fails.
			if (oLDA != null)
			{
				isAvailable = oLDA.CheckForPKVersion(configuratorID, pkVersionNumber, true, false, new List<int>() { brandID });
			}
			return isAvailable;
		}


		/// <summary>
		/// run a custom pricing function out of a custom PK library
		/// </summary>
		/// <param name="brandID">which Brand library to run the code in</param>
        /// <param name="libraryId">LibraryID in the CBOMPKLibrary table</param>
        /// <param name="functionName">the function we are allowed to run out of that library</param>
        /// <param name="createWindowgroupFromFirstParameter"></param>
        /// <param name="parameters">anything you want to pass in - it is opaque to the boundary objects, and is up to the Pricing DLL author to control</param>
		/// <returns>anything you want to return from the call - also opaque.</returns>
        public object RunCustomPKFunction(int brandID, int libraryId, string functionName, bool createWindowgroupFromFirstParameter, object[] parameters)
		{
			object retval = null;
			ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK,
				ConfiguratorClasses.UnitConfigurator);

			// call configurator
			IConfigurator oAppDomainConfigurator;
			IConfiguratorNoDomain oNonDomainConfigurator;
			AppDomain oAppDomain = null;
			RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
				out oAppDomainConfigurator, out oAppDomain);
			try
			{
				// Only the non app domain configurator runs the function; with an app domain
				// configurator the result stays null.
				if (oNonDomainConfigurator != null)
				{
					SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
						System.Guid.Empty, false, false, false, false,
						DateTime.MinValue, brandID, false, false, null, null, false);
					retval = oNonDomainConfigurator.RunCustomPKFunction(libraryId, functionName, createWindowgroupFromFirstParameter, parameters);
				}
				//Reset state of all configurators that were called
				UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);

			}
			finally
			{
				CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
			}
			return retval;
		}

		/// <summary>
		/// Generates a BOM from the data and dependants from the earlier generation of the unit.
		/// This method only generates the dependants, this LIM is then merged with the LIM in User.
		/// </summary>
		/// <returns></returns>
		public bool GenerateBOMFromUnitConfiguration(ref clsLineItemMaster oIM, Guid clientID)
		{
			bool retval = false;
			ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK,
				oIM.ConfiguratorClass);

			// call configurator
			IConfigurator oAppDomainConfigurator;
			IConfiguratorNoDomain oNonDomainConfigurator;
			AppDomain oAppDomain = null;
			RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
				out oAppDomainConfigurator, out oAppDomain);
			try
			{
				// The ref parameter is replaced by a fresh master loaded from the returned
				// serialization.
				if (oAppDomainConfigurator != null)
				{
					SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
						clientID, false, false, false, false, oIM.UnitConfigLastModified,
						oIM.BrandID, false, oAppDomain != null, null, oIM, false);
					string serializedLim = oIM.GetSerialization();
					retval = oAppDomainConfigurator.GenerateBOMForUnitConfig(ref serializedLim);
					oIM = new clsLineItemMaster();
					oIM.LoadSerialization(serializedLim);
				}
				else
				{
					SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
						clientID, false, false, false, true, oIM.UnitConfigLastModified,
						oIM.BrandID, false, false, null, oIM, false);
					retval = oNonDomainConfigurator.GenerateBOMForUnitConfig(ref oIM);
				}

				//Reset state of all configurators that were called
				UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);
			}
			finally
			{
				CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
			}
			//cause just the regeneration to fire off on the LIs
			if (retval && oIM != null)
			{
				UpdateLIs(oIM, clientID, false, false);
			}

			return retval;
		}


		public TranslatorReturnCodes TranslateLineItemDescription(CallConfiguratorTranslateLineItemDescriptionParams mainParams)
		{
			
			// Stays TranslationImpossible unless the configurator returns a code.
			TranslatorReturnCodes retVal = TranslatorReturnCodes.TranslationImpossible;
			// Translation always keeps both stored and customer prices.
			bool bKeepPrices = true;
			bool bKeepCustomerPrices = true;
			
			// call configurator
			// bring in the latest pk
			ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, 
				mainParams.LineItemMaster.ConfiguratorClass);
			IConfigurator oAppDomainConfigurator;
			IConfiguratorNoDomain oNonDomainConfigurator;
			AppDomain oAppDomain = null;
			RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
				out oAppDomainConfigurator, out oAppDomain);
			try
			{
				if (oAppDomainConfigurator != null)
				{
					SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
						mainParams.ClientID, false, bKeepPrices, bKeepCustomerPrices,
						true, mainParams.LineItemMaster.UnitConfigLastModified,
						mainParams.LineItemMaster.BrandID, mainParams.LineItemMaster.IsDealerQuoteLine, oAppDomain != null,
						null, mainParams.LineItemMaster, false);
					oAppDomainConfigurator.ParentConfiguratorType = mainParams.ParentConfiguratorType;
					// The whole parameter object makes the round trip, so results land back in
					// mainParams.
					string lim = mainParams.GetSerialization();
					retVal = oAppDomainConfigurator.TranslateLineItemDescription(ref lim);
					mainParams.LoadSerialization(lim);
				}
				else
				{
					SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
						mainParams.ClientID, false, bKeepPrices, bKeepCustomerPrices,
						true, mainParams.LineItemMaster.UnitConfigLastModified,
						mainParams.LineItemMaster.BrandID, mainParams.LineItemMaster.IsDealerQuoteLine, false,
						null, mainParams.LineItemMaster, false);
					oNonDomainConfigurator.ParentConfiguratorType = mainParams.ParentConfiguratorType;
					retVal = oNonDomainConfigurator.TranslateLineItemDescription(mainParams);
				}

				//Reset state of all configurators that were called
				UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);
			}
			finally
			{
				CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
			}
			return retVal;
		}


        /// <summary>
        /// updates a quote line when a unit is copied
		/// 
        /// NOTE: If using the UI when calling this method, this method should be done within a threaded process, 
		/// 
		/// </summary>
        /// <param name="copyParams">pass in the params- are serializable - pass in through the threaded dialog</param>
        /// <returns>success or failure</returns>
        public bool UpdateLIMForCopy(CallConfiguratorCopyParams copyParams)
        {
            bool retval = false;
            if (ValidData(copyParams.LineItemMaster, AssessmentModes.Purchase))
            {
                // The dialog runs the worker thread and returns when it ends; results come back
                // through copyParams in both paths.
                if (copyParams.UseThreadedDialog)
                {
                    // create thread, start, then wait
                    Thread oThread = new Thread(new ParameterizedThreadStart(UpdateLIMForCopyThread));
                    oThread.Name = "UpdateLIMForCopyThread";
                    ASITBox.Show(oThread, CallParadigmResources.Strings.CopyingLineItem, AppName, copyParams);

                }
                else
                {
                    UpdateLIMForCopyThread(copyParams);
                }
                // Success is judged only by a non-null master, because the worker sets it to null
                // on every failure it handles.
                if (copyParams.LineItemMaster != null)
                    retval = true;
            }
            else
            {
                copyParams.ErrorMessage = CallParadigmResources.Strings.FailedToAddLineItemCauseMissingUnitConfig;
            }
            return retval;
        }


		/// <summary>
		/// The detailed version of UpdateLIs, this is exposed from one of the
		/// overloads, where you get more details. In particular, you have the
		/// option of skipping updates for a given LI. One scenario for this is
		/// back integration, where we are passing in a tlm that represents an
		/// exploded order that was multiquoted. In that case, we probably want
		/// to update most of the lines, but not the unit. (if we did the whole
		/// thing, the results would be undefineable.)  It is not enough to
		/// just provide a UpdateLI switch off on the unit, because the unit
		/// needs the data it has to resolve transformations and other types of
		/// things. Then the client LIs and dependants all depend on the unit's
		/// PK in order to update.
		/// </summary>
		/// <param name="oLI"></param>
		/// <param name="gClientID"></param>
		/// <param name="KeepCustomerPrices"></param>
		/// <param name="iBrandID"></param>
		/// <param name="ParentLine"></param>
		/// <returns></returns>
		private bool UpdateLI(ref clsLineItem oLI, Guid gClientID,
			                     bool KeepPrices, bool KeepCustomerPrices,
			                     int iBrandID,
			                     clsLineItem ParentLine)
        {
            bool retval = false;
			// UpdateLine gates only the configurator call for this line; its children are walked
			// below either way.
			if (oLI.UpdateLine)
			{
				// Uses the newest version of the line's own configurator, read from the local
				// store when one exists.
				ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetNewestVersion(oLI.ConfiguratorID), m_bUseLatestPK,
					ConfiguratorClasses.UnitConfigurator);

				// call configurator
				IConfigurator oAppDomainConfigurator;
				IConfiguratorNoDomain oNonDomainConfigurator;
				AppDomain oAppDomain = null;
				RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
					out oAppDomainConfigurator, out oAppDomain);
				try
				{
					//do the following to try to set as many accessible properties as possible at this moment 
					//these 2 calls are way over complex for what I am trying to do, but they currently don't
					//work on available information ( need a QW, need correctedlocalization, etc. ).
					//and I dont want to depreciate them yet. Ultimately, this function should 
					//probably obsolete these calls.
					if (oAppDomainConfigurator != null)
					{
						SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
							gClientID, oLI.SpecialOrderUnit, 
							KeepPrices, KeepCustomerPrices,
							false, DateTime.MinValue, iBrandID, 
							false, oAppDomain != null, null, null, false);
						// no LIM or connection string will be available to the app
						string serializedLi = oLI.GetSerialization();
						if (ParentLine != null)
						{
							// The parent line is passed on a best-effort basis; if the
							// configurator does not implement IValueAdd, the failed cast is
							// swallowed and the update goes on.
							try
							{
								((IValueAdd)oAppDomainConfigurator).ParentLineItemSerial = ParentLine.GetSerialization();
							}
							catch
							{
							}
						}
						// The line is replaced by a fresh object loaded from the returned
						// serialization.
						retval = oAppDomainConfigurator.UpdateLineItem(ref serializedLi, oLI.CalculatePrice);
						oLI = new clsLineItem();
						oLI.LoadSerialization(serializedLi);
					}
					else
					{
						SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
							gClientID, oLI.SpecialOrderUnit,
							KeepPrices, KeepCustomerPrices,
							false, DateTime.MinValue, iBrandID,
							false, false, null, null, false);
						// no LIM or connection string will be available to the app
						if (ParentLine != null)
						{
							try
							{
								((IValueAdd)oNonDomainConfigurator).ParentLineItemSerial = ParentLine.GetSerialization();
							}
							catch
							{
							}
						}
						retval = oNonDomainConfigurator.UpdateLineItem(ref oLI, oLI.CalculatePrice);
					}

					//Reset state of all configurators that were called
					UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);
				}
				finally
				{
					CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
				}

			}

			for (int i = 0; i < oLI.LineItems.Count; i++)
			{
				clsLineItem oChildLI = oLI.LineItems[i];
				if ( oChildLI.UpdateLine)
				{
					// UpdateLI may hand back a new object through ref, so the child is removed and
					// the result is inserted at the same index to keep the order.
					oLI.LineItems.Remove(oChildLI);
					retval |= UpdateLI(ref oChildLI, gClientID,
						                   KeepPrices, KeepCustomerPrices,  
						                   iBrandID, oLI);
					// Exception type lines keep their UpdateLine flag after updating.
					if (oChildLI.ConfiguratorType != ConfiguratorTypes.Exception)
					{
						oChildLI.UpdateLine = false;
					}
					oLI.LineItems.Insert(i, oChildLI);
				}
				else
				{

					// Children not flagged are still walked so that flagged descendants further
					// down get updated.
					retval |= UpdateLI(ref oChildLI, gClientID,
						                   KeepPrices, KeepCustomerPrices,
						                   iBrandID, oLI);

				}
			}

			return retval;
		}

        /// <summary>
        /// update the LIM for copying to the target quote. You can use threads. this method will take care
		/// 
        /// of using it if you pass in "UseThreadedDialog".
        /// 
        /// </summary>
        /// <param name="args"></param>
        private void UpdateLIMForCopyThread(object args)
        {
            // The thread entry point takes object, so missing parameters are reported by throwing.
            if (args == null)
            {
                throw new Exception(CallParadigmResources.Strings.LineItemMasterCopyParamNotSet);
            }
            CallConfiguratorCopyParams copyParams = (CallConfiguratorCopyParams)args;
            bool retval = false;
            clsLineItemMaster oLim = copyParams.LineItemMaster;
            bool bKeepPrices = copyParams.KeepPrices;
            bool bKeepCustomerPrices = copyParams.KeepCustomerPrices;
            // The configurator version is taken from the line item master being copied.
            Guid newestVersion = oLim.GetConfiguratorVersionForUpdates();
            ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(newestVersion), m_bUseLatestPK,
                oLim.ConfiguratorClass);

            IConfigurator oAppDomainConfigurator;
            IConfiguratorNoDomain oNonDomainConfigurator;
            AppDomain oAppDomain = null;
            RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
                out oAppDomainConfigurator, out oAppDomain);

            //PreEdit the LIM
            PreEditLineItemMaster oPel = new PreEditLineItemMaster(oLim,
                                                    bKeepPrices, bKeepCustomerPrices);
            try
            {
                if (oAppDomainConfigurator != null)
                {
                    SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
                        GetQuoteClientID(), false, bKeepPrices, bKeepCustomerPrices,
                        false, DateTime.MinValue, oLim.GetBrandIDForUpdates(),
                        oLim.IsDealerQuoteLine, oAppDomain != null, null, oLim, false);
                    // The master travels inside copyParams into the configurator call.
                    copyParams.LineItemMaster = oLim;
                    oAppDomainConfigurator.ParentConfiguratorType = copyParams.ParentConfiguratorType;
                    string serializedCopyParams = copyParams.GetSerialization();
                    // Cleared so the master is null unless the call succeeds and a result is
                    // loaded.
                    oLim = null;
                    retval = oAppDomainConfigurator.UpdateLineItemMasterForCopy(ref serializedCopyParams);
                    if (retval)
                    {
                        CallConfiguratorCopyParams resultParams = new CallConfiguratorCopyParams();
                        resultParams.LoadSerialization(serializedCopyParams);
                        oLim = resultParams.LineItemMaster;
                    }
                    else
                    {
                        oLim = null;
                        copyParams.ErrorMessage = oAppDomainConfigurator.ReturnCodeSupplement;
                    }

                }
                else
                {
                    SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
                        GetQuoteClientID(), false, bKeepPrices, bKeepCustomerPrices,
                        false, DateTime.MinValue, oLim.GetBrandIDForUpdates(),
                        oLim.IsDealerQuoteLine, false, null, oLim, false);
                    copyParams.LineItemMaster = oLim;
                    oNonDomainConfigurator.ParentConfiguratorType = copyParams.ParentConfiguratorType;
                    retval = oNonDomainConfigurator.UpdateLineItemMasterForCopy(copyParams);
                    if (!retval)
                    {
                        oLim = null;
                        copyParams.ErrorMessage = oNonDomainConfigurator.ReturnCodeSupplement;
                    }
                    else
                    {
                        oLim = copyParams.LineItemMaster;
                    }
                }

                //Reset state of all configurators that were called
                UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);
            }
            catch (MissingPKException ex)
            {
                // PK's removed-- notify client and abort quote copy
                oLim = null;
                // Missing PK aborts the copy: the master stays null and the message goes back to
                // the caller.
                copyParams.ErrorMessage = ex.Message;
            }
            finally
            {
                CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
            }

            // Runs on failure as well, with a null master and a false success flag.
            AfterUpdateLineItemMaster(oLim, oPel,
                oLim != null && retval, GetQuoteClientID(), bKeepPrices, bKeepCustomerPrices, false, true);

            // A null master here tells UpdateLIMForCopy that the copy failed.
            copyParams.LineItemMaster = oLim;
            
        }

        #region ApplyQuantityChange
        /// <summary>
        /// Quantity changes always keep both stored and customer prices.
        /// </summary>
        public bool ApplyQuantityChange(ref clsLineItemMaster oIM, float NewQuantity, ref string ErrorMessage)
        {
            bool retval = false;
            bool KeepPrices = true, KeepCustomerPrices = true;
            // check for data errors; eventually we need to be specific; we are protecting
            //   a weak link here across InfoGroups and WSIs, if one is not available.
            if (!ValidData(oIM))
                return false;
            // Resolves the configurator from the master's own configurator version.
            ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(oIM.ConfiguratorVersion),  m_bUseLatestPK,
                oIM.ConfiguratorClass);

            IConfigurator oAppDomainConfigurator;
            IConfiguratorNoDomain oNonDomainConfigurator;
            AppDomain oAppDomain = null;
            RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
                out oAppDomainConfigurator, out oAppDomain);

            //PreEdit the LIM
            PreEditLineItemMaster oPel = new PreEditLineItemMaster(oIM,
                                                    KeepPrices, KeepCustomerPrices);
            try
            {
                if (oAppDomainConfigurator != null)
                {
                    SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
                        GetQuoteClientID(), false, 
                        KeepPrices, KeepCustomerPrices,
                        false, oIM.UnitConfigLastModified, oIM.BrandID,
                        oIM.IsDealerQuoteLine, oAppDomain != null, null, oIM, false);
                    string serializedLim = oIM.GetSerialization();
                    retval = oAppDomainConfigurator.ApplyQuantityChange(
                        ref serializedLim, NewQuantity, ref ErrorMessage);
                    oIM = new clsLineItemMaster();
                    oIM.LoadSerialization(serializedLim);
                }
                else
                {
                    SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
                        GetQuoteClientID(), false, 
                        KeepPrices, KeepCustomerPrices,
                        false, oIM.UnitConfigLastModified, oIM.BrandID,
                        oIM.IsDealerQuoteLine, false, null, oIM, false);
                    retval = oNonDomainConfigurator.ApplyQuantityChange(
                        ref oIM, NewQuantity, ref ErrorMessage);
                }

                //Reset state of all configurators that were called
                UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);

            }
            finally
            {
                CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
            }

            AfterUpdateLineItemMaster(oIM, oPel,
                    oIM != null && retval, GetQuoteClientID(),
                    KeepPrices, KeepCustomerPrices, false, true);

            return retval;
        }
        #endregion ApplyQuantityChange

        #region ApplyGlobalChangesSeries
        public bool ApplyGlobalChangesSeries(ref clsLineItemMaster oIM, string Change, string serieslist,
			ref string ErrorMessage, bool KeepPrices, bool KeepCustomerPrices,
			out string ResultXML, bool ApplyPreferences, int SpecificWSID,
			bool DoUpdateLinesLogic, out string PKUpdateMessages, bool ShowAdditionalInfo)
        {
            bool retval = false;
            ResultXML = string.Empty;
            PKUpdateMessages = string.Empty;
            // check for data errors; eventually we need to be specific; we are protecting
            //   a weak link here across InfoGroups and WSIs, if one is not available.
            if (!ValidData(oIM))
                return false;
            // Always requests the unit configurator class, whatever class the master holds.
            ConfiguratorStruct oCurUnitCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(oIM.ConfiguratorVersion, oIM.ConfiguratorClass), m_bUseLatestPK,
                ConfiguratorClasses.UnitConfigurator);

            ParadigmPlus.GlobalChangesSeriesParameters parameters = new ParadigmPlus.GlobalChangesSeriesParameters(
                oIM, Change, serieslist, SpecificWSID, DoUpdateLinesLogic, ShowAdditionalInfo);
            // Messages are shown when preferences are applied, or when the update lines logic runs
            // and the app configuration asks for PK update warnings.
            bool bDisplaySomePKMessages = ApplyPreferences || (DoUpdateLinesLogic && m_oAppConfig.DisplayWarningsOnPKUpdate);

            IConfigurator oAppDomainConfigurator;
            IConfiguratorNoDomain oNonDomainConfigurator;
            AppDomain oAppDomain = null;
            RetrieveConfigurator(oCurUnitCS, out oNonDomainConfigurator,
                out oAppDomainConfigurator, out oAppDomain);

            //PreEdit the LIM
            PreEditLineItemMaster oPel = new PreEditLineItemMaster(oIM,
                                                    KeepPrices, KeepCustomerPrices);
            try
            {
                if (oAppDomainConfigurator != null)
                {
                    SetupConfigurator(oAppDomainConfigurator, oCurUnitCS,
                        GetQuoteClientID(), false,
                        KeepPrices, KeepCustomerPrices,
                        bDisplaySomePKMessages, oIM.UnitConfigLastModified,
                        oIM.BrandID, oIM.IsDealerQuoteLine, oAppDomain != null, null, oIM, false);
                    string serializedParameters = parameters.GetSerialization();
                    retval = oAppDomainConfigurator.ApplyGlobalChangesSeries(ref serializedParameters);
                    parameters.LoadSerialization(serializedParameters);
                }
                else
                {
                    SetupConfigurator(oNonDomainConfigurator, oCurUnitCS,
                        GetQuoteClientID(), false,
                        KeepPrices, KeepCustomerPrices,
                        bDisplaySomePKMessages, oIM.UnitConfigLastModified,
                        oIM.BrandID, oIM.IsDealerQuoteLine, false, null, oIM, false);
                    retval = oNonDomainConfigurator.ApplyGlobalChangesSeries(parameters);
                }

                //Reset state of all configurators that were called
                UpdateStateAfterConfigurator(oNonDomainConfigurator, oAppDomainConfigurator, false);
            }
            finally
            {
                CleanupIfNeeded(oNonDomainConfigurator, oAppDomainConfigurator, oAppDomain);
            }

            // The master is replaced only on success. Messages and result XML are copied back
            // either way.
            if (retval)
            {
                oIM = parameters.LIM;
            }
            ErrorMessage = parameters.ErrorMessage;
            ResultXML = parameters.ResultXml;
            PKUpdateMessages = parameters.PKUpdateMessages;

            AfterUpdateLineItemMaster(oIM, oPel,
                oIM != null && retval, GetQuoteClientID(),
                KeepPrices, KeepCustomerPrices, false, true);

            return retval;
        }
        #endregion ApplyGlobalChangesSeries
	}
}
