/*
 * Most public methods here drive a configurator through one sequence: build a ConfiguratorStruct,
 * either from oCS for central configurator work or from the version info of a line item master,
 * then retrieve it, call SetupConfigurator, run one operation, call UpdateStateAfterConfigurator
 * and finally CleanupIfNeeded in a finally block. RetrieveConfigurator yields either an
 * IConfigurator, possibly hosted in a separate AppDomain, or an IConfiguratorNoDomain. The
 * IConfigurator path exchanges data as serialized strings passed by ref and reloaded afterward,
 * while the no-domain path passes live objects. The PK data, costing, BOM and lead time methods
 * strip service lines from the line item master first and restore them afterward. Private helpers
 * walk the line item tree depth-first to attach cost lists or find a line's BOM XML.
 */
using System;
using System.CodeDom;
using System.Linq;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Xml.Serialization;

using TormeVex;
using TormeVex.NameValue;
using TormeVex.CommonData.MiscData;
using TormeVex.Inventory;
using TormeVex.Quotation;
using TormeVex.CentralizedProductFiltering;
using WeltaRia;
using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;
using ZALDETIA.ApplicationPreferences;

namespace ZALDETIA.CallOldParadigm
{
    public partial class CallConfigurator : IDisposable
    {
        /// <summary>
        /// Builds a no-domain configurator from oCS with an empty ConfiguratorClasses and returns
        /// it already set up. Nothing here cleans it up: ownership passes to the caller, who must
        /// hand it back to ReleaseCustomUseConfigurator when finished.
        /// </summary>
        public IConfiguratorNoDomain CreateCustomUseConfiguratorNoDomain(Guid clientID, int brandID, string overridePath, CentralizedProductFilterRuleSets overrideCPFRs)
        {
            // A null overridePath is turned into an empty string, so null never travels past this
            // line.
            if (overridePath == null) { overridePath = String.Empty; }

            // Assigned to the OverrideCPFRs property before the struct is obtained and the
            // configurator is retrieved and set up.
            this.OverrideCPFRs = overrideCPFRs;

            ConfiguratorStruct theCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, new ConfiguratorClasses()); //Pass in empty class, since this is for central configurator

            // Only PK versions with an incremental PK type can run without a separate app domain;
            // a version whose IncrementalPKType is None throws an ApplicationException naming its
            // PK version instead of returning a configurator.
            if ((IncrementalPKTypes)theCS.IncrementalPKType == IncrementalPKTypes.None)
            {
                throw new ApplicationException(string.Format(
                    "Cannot CreateCustomUseConfiguratorNoDomain for PK version {0} since that version predates " +
                        "incremental PK and thus requires a separate app domain.", theCS.PKVersion.ToString()));
            }

            // The single-result overload always returns the no-domain interface, so no AppDomain
            // is tracked for this configurator.
            IConfiguratorNoDomain oConfig = RetrieveConfigurator(theCS);
            // Setup gets the caller's client ID and brand but no line item master,
            // DateTime.MinValue as the last-modified time and every flag false.
            SetupConfigurator(oConfig, theCS, clientID, false, false, false, false, DateTime.MinValue,
                brandID, false, false, null, null, false);

            return oConfig;
        }

        /// <summary>
        /// Releases a custom configurator that was created via the CreateCustomUseConfiguratorNoDomain function of this object.
        /// </summary>
        /// <param name="configurator">the custom configurator to release.</param>
        public void ReleaseCustomUseConfigurator(IConfiguratorNoDomain configurator)
        {
            // Single-argument Cleanup, matching the no-domain configurator, which has no app
            // domain to pass.
            Cleanup(configurator);
        }

        /// <summary>
        /// Reads its inputs from Params, runs the quick-code operation on whichever configurator
        /// kind is retrieved, and writes the resulting line item master and error message back onto
        /// Params. Params.LineItemMaster must be non-null on entry, because its ConfiguratorClass
        /// is read before the configurator is chosen.
        /// </summary>
        public bool NewLineItemMasterFromQuickCode(CallConfiguratorNewParams Params)
        {
            // Inputs are copied into locals; LineItemMaster and ErrorMessage are written back to
            // Params only at the end, after post-processing.
            TormeVex.Quotation.clsLineItemMaster oNewLIM = Params.LineItemMaster;
            bool bSpecialOrder = Params.SpecialOrder;
            string sQuickCode = Params.QuickCode;
            string sErrorMessage = Params.ErrorMessage;
            bool bIsDealerQuoteLine = Params.IsDealerQuoteLine;

            DisplayRemoteWarning();
            // The wait cursor covers struct lookup, retrieval and setup; each branch resets it to
            // Default just before the configurator operation runs.
            Cursor.Current = Cursors.WaitCursor;
            bool bRet = false;
			// The line item master's ConfiguratorClass selects which configurator struct is used.
			ConfiguratorStruct theCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oNewLIM.ConfiguratorClass);
			ConfiguratorLineItemMasterParams objCnfLineItemMasterParams = new ConfiguratorLineItemMasterParams();

            AppDomain appDomain = null;
			IConfigurator oConfig = null;
			IConfiguratorNoDomain oConfigNoDomain;
			// Fills exactly the outputs used below: the code treats a non-null oConfig as the
			// IConfigurator path and otherwise uses oConfigNoDomain; a non-null appDomain means
			// oConfig lives in a separate domain.
			RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);

			// Set before the branch because both paths send this same params object to the
			// configurator.
			objCnfLineItemMasterParams.ConfiguratorCalledFromPurchaseView = Params.ConfiguratorCalledFromPurchaseView;

            try
            {
				if (oConfig != null)
				{
					// The appDomain != null argument tells SetupConfigurator whether the
					// configurator sits in a separate domain.
					SetupConfigurator(oConfig, theCS, GetQuoteClientID(), bSpecialOrder, false, false, true, oNewLIM.UnitConfigLastModified,
										oNewLIM.BrandID, bIsDealerQuoteLine, appDomain != null, null, oNewLIM, false);

                    oConfig.ParentConfiguratorType = Params.ParentConfiguratorType;
                    // Only a string can be sent on this path, so preferences go as their XML
                    // serialization; when PreferenceConfiguration is null nothing is assigned.
                    if (Params.PreferenceConfiguration != null)
                        oConfig.PreferenceGroupsConfigurationXML = Params.PreferenceConfiguration.GetSerialization();
                    // The sync runs before the error message is assigned, so the caller's message
                    // is the one that ends up in the serialized params.
                    Params.SyncToLineItemMasterParams(objCnfLineItemMasterParams);
                    objCnfLineItemMasterParams.ErrorMessage = sErrorMessage;  //refs defect 6397
					// The whole params object, including the line item master, travels as one
					// serialized string.
					string sLIM = objCnfLineItemMasterParams.GetSerialization();
					Cursor.Current = Cursors.Default;

					// sLIM is passed by ref: the configurator returns updated serialized params,
					// which are loaded back into the same object, so oNewLIM becomes a freshly
					// deserialized master rather than the caller's original instance.
					bRet = oConfig.NewLineItemMasterFromQuickCode(ref sLIM);
                    objCnfLineItemMasterParams.LoadSerialization(sLIM);
					oNewLIM = objCnfLineItemMasterParams.LineItemMaster;
                    Params.SyncFromLineItemMasterParams(objCnfLineItemMasterParams);
                    sErrorMessage = objCnfLineItemMasterParams.ErrorMessage;  
				}
				else
				{
                    // UpdatedPreferences is set only on the no-domain path; the serialized path
                    // does not assign it.
                    objCnfLineItemMasterParams.UpdatedPreferences = Params.UpdatedPreferences;
                    SetupConfigurator(oConfigNoDomain, theCS, GetQuoteClientID(), bSpecialOrder, false, false, true, oNewLIM.UnitConfigLastModified,
                                        oNewLIM.BrandID, bIsDealerQuoteLine, false, null, oNewLIM, false);
                    oConfigNoDomain.ParentConfiguratorType = Params.ParentConfiguratorType;
                    // Passed as the live object, which may be null, unlike the XML string used on
                    // the other path.
                    oConfigNoDomain.PreferenceGroupsConfiguration = Params.PreferenceConfiguration;
                    Params.SyncToLineItemMasterParams(objCnfLineItemMasterParams);
                    objCnfLineItemMasterParams.ErrorMessage = sErrorMessage; //refs defect 6397
					Cursor.Current = Cursors.Default;
					// The configurator works on objCnfLineItemMasterParams directly, so its
					// LineItemMaster and ErrorMessage are read straight back afterward without
					// deserialization.
					bRet = oConfigNoDomain.NewLineItemMasterFromQuickCode(objCnfLineItemMasterParams);
                    oNewLIM = objCnfLineItemMasterParams.LineItemMaster;
                    Params.SyncFromLineItemMasterParams(objCnfLineItemMasterParams);
                    sErrorMessage = objCnfLineItemMasterParams.ErrorMessage; 
				}

                // Reached only if the configurator call did not throw; cleanup below runs in
                // either case.
                UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
            }
			finally 
			{ 
				// Receives all three handles so it can deal with whichever configurator kind, and
				// any app domain, was retrieved.
				CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain); 
			}

            // The PK modification time is stamped only when the operation succeeded and a master
            // came back.
            if (oNewLIM != null && bRet)
            {
                oNewLIM.LastPKModification = GetCurrentTime();
            }
            // UpdateLIs runs whatever bRet is, so line items are refreshed even after a failed or
            // cancelled call.
            UpdateLIs(oNewLIM, GetQuoteClientID(), false, false);
            // Managed accessories are applied only when a quote is loaded and it has at least one.
            if (m_oQuote != null && m_oQuote.ManagedAccessories.Count > 0)
            {
                ManagedAccessoryHelpers.SetMangedAccessories(oNewLIM, m_oQuote.ManagedAccessories, m_oQuote);
            }

            // Written back whether or not the call succeeded, so Params always reflects the master
            // returned by the configurator.
            Params.LineItemMaster = oNewLIM;
            Params.ErrorMessage = sErrorMessage;
			return bRet;
        }


        /// <summary>
        /// Same flow as NewLineItemMasterFromQuickCode but calls the window-set-ID operation and
        /// does not read Params.QuickCode; Params.LineItemMaster must again be non-null on entry.
        /// </summary>
        public bool NewLineItemMasterFromWindowSetID(CallConfiguratorNewParams Params)
        {
            TormeVex.Quotation.clsLineItemMaster oNewLIM = Params.LineItemMaster;
            bool bSpecialOrder = Params.SpecialOrder;
            string sErrorMessage = Params.ErrorMessage;
            bool bIsDealerQuoteLine = Params.IsDealerQuoteLine;

            DisplayRemoteWarning();
            Cursor.Current = Cursors.WaitCursor;
            bool bRet = false;
            ConfiguratorStruct theCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, oNewLIM.ConfiguratorClass);
            ConfiguratorLineItemMasterParams objCnfLineItemMasterParams = new ConfiguratorLineItemMasterParams();

            AppDomain appDomain = null;
            IConfigurator oConfig = null;
            IConfiguratorNoDomain oConfigNoDomain;
            // As above, a non-null oConfig selects the serialized path and appDomain marks a
            // separate-domain configurator.
            RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);
          
            objCnfLineItemMasterParams.ConfiguratorCalledFromPurchaseView = Params.ConfiguratorCalledFromPurchaseView;

            try
            {
                if (oConfig != null)
                {
                    SetupConfigurator(oConfig, theCS, GetQuoteClientID(), bSpecialOrder, false, false, true, oNewLIM.UnitConfigLastModified,
                                        oNewLIM.BrandID, bIsDealerQuoteLine, appDomain != null, null, oNewLIM, false);
                    oConfig.ParentConfiguratorType = Params.ParentConfiguratorType;
                    if (Params.PreferenceConfiguration != null)
                        oConfig.PreferenceGroupsConfigurationXML = Params.PreferenceConfiguration.GetSerialization();
                    Params.SyncToLineItemMasterParams(objCnfLineItemMasterParams);
                    // Assigned after the sync so the caller's message is what the configurator
                    // receives.
                    objCnfLineItemMasterParams.ErrorMessage = sErrorMessage;
                    string sLIM = objCnfLineItemMasterParams.GetSerialization();
                    Cursor.Current = Cursors.Default;

                    // The ref string comes back holding updated params and is reloaded, so oNewLIM
                    // is replaced by the deserialized master.
                    bRet = oConfig.NewLineItemMasterFromWindowSetID(ref sLIM);
                    objCnfLineItemMasterParams.LoadSerialization(sLIM);
                    oNewLIM = objCnfLineItemMasterParams.LineItemMaster;
                    Params.SyncFromLineItemMasterParams(objCnfLineItemMasterParams);
                    sErrorMessage = objCnfLineItemMasterParams.ErrorMessage;
                }
                else
                {
                    // Only the no-domain path carries UpdatedPreferences.
                    objCnfLineItemMasterParams.UpdatedPreferences = Params.UpdatedPreferences;
                    SetupConfigurator(oConfigNoDomain, theCS, GetQuoteClientID(), bSpecialOrder, false, false, true, oNewLIM.UnitConfigLastModified,
                                        oNewLIM.BrandID, bIsDealerQuoteLine, false, null, oNewLIM, false);
                    oConfigNoDomain.ParentConfiguratorType = Params.ParentConfiguratorType;
                    oConfigNoDomain.PreferenceGroupsConfiguration = Params.PreferenceConfiguration;
                    Params.SyncToLineItemMasterParams(objCnfLineItemMasterParams);
                    objCnfLineItemMasterParams.ErrorMessage = sErrorMessage;
                    Cursor.Current = Cursors.Default;
                    // The params object is passed directly and updated in place.
                    bRet = oConfigNoDomain.NewLineItemMasterFromWindowSetID(objCnfLineItemMasterParams);
                    oNewLIM = objCnfLineItemMasterParams.LineItemMaster;
                    Params.SyncFromLineItemMasterParams(objCnfLineItemMasterParams);
                    sErrorMessage = objCnfLineItemMasterParams.ErrorMessage;
                }

                UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
            }
            finally
            {
                // Runs even when the configurator call or setup throws.
                CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
            }

            // Stamped only on success with a non-null master; UpdateLIs below runs regardless.
            if (oNewLIM != null && bRet)
            {
                oNewLIM.LastPKModification = GetCurrentTime();
            }
            UpdateLIs(oNewLIM, GetQuoteClientID(), false, false);
            if (m_oQuote != null && m_oQuote.ManagedAccessories.Count > 0)
            {
                ManagedAccessoryHelpers.SetMangedAccessories(oNewLIM, m_oQuote.ManagedAccessories, m_oQuote);
            }

            // Written back unconditionally, mirroring the quick-code method.
            Params.LineItemMaster = oNewLIM;
            Params.ErrorMessage = sErrorMessage;
            
            return bRet;
        }

        /// <summary>
        /// Edits BOM XML through the central configurator built from oCS with an empty class.
        /// BomXML is passed by ref on both paths, so the caller receives whatever XML the
        /// configurator leaves in it; setup uses Guid.Empty for the client and no line item master,
        /// with only the brand supplied.
        /// </summary>
        public bool ModifyBOM(ref string BomXML, Guid LineItemID, int iBrandID)
        {
            Cursor.Current = Cursors.WaitCursor;
            bool bRet = false;
            ConfiguratorStruct theCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, new ConfiguratorClasses()); //Pass in empty class, since this is for central configurator
            AppDomain appDomain = null;
            IConfigurator oConfig = null;
            IConfiguratorNoDomain oConfigNoDomain;
            RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);
            try
            {
                if (oConfig != null)
                {
                    SetupConfigurator(oConfig, theCS, Guid.Empty, false, false, false, false, DateTime.MinValue,
                                        iBrandID, false, appDomain != null, null, null, false);
                    Cursor.Current = Cursors.Default;
                    // LineItemID names the line whose BOM is being modified; the XML itself
                    // travels in the ref string.
                    bRet = oConfig.ModifyBom(ref BomXML, LineItemID);
                }
                else
                {
                    SetupConfigurator(oConfigNoDomain, theCS, Guid.Empty, false, false, false, false, DateTime.MinValue,
                                        iBrandID, false, false, null, null, false);
                    Cursor.Current = Cursors.Default;
                    bRet = oConfigNoDomain.ModifyBom(ref BomXML, LineItemID);
                }

                // Skipped if ModifyBom throws, while cleanup still runs in the finally block.
                UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
            }
            finally
            {
                CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
            }
            return bRet;
        }

        /// <summary>
        /// Uses oCS directly without ObtainConfiguratorStruct, and unlike the other methods never
        /// calls UpdateStateAfterConfigurator. Returns whatever array the configurator produces;
        /// sRet starts as null.
        /// </summary>
        public string[] GetBomItemNames(int brandID, ConfiguratorBomItemTypes itemType)
        {
            string[] sRet = null;

            IConfiguratorNoDomain oConfigNoDomain;
            IConfigurator oConfig;
            AppDomain appDomain;
            RetrieveConfigurator(oCS, out oConfigNoDomain, out oConfig, out appDomain);

            try
            {
                if (oConfig != null)
                {
                    SetupConfigurator(oConfig, oCS, Guid.Empty, false, false, false, false, DateTime.MinValue,
                                        brandID, false, appDomain != null, null, null, false);
                    sRet = oConfig.GetBomItemNames(itemType);
                }
                else
                {
                    // The no-domain call passes one extra trailing false argument, so it resolves
                    // to a different SetupConfigurator overload than the others in this file.
                    SetupConfigurator(oConfigNoDomain, oCS, Guid.Empty, false, false, false, 
                                        false, DateTime.MinValue, brandID, false, false, null, null, false, false);
                    sRet = oConfigNoDomain.GetBomItemNames(itemType);
                }
            }
            finally
            {
                CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
            }

            return sRet;
        }
        /// <summary>
        /// Returns null when ValidData rejects oIM; otherwise a new list loaded from the
        /// configurator's output. namevalues is serialized before validation, so it must be
        /// non-null even for invalid data, and the caller's list object is not reloaded.
        /// </summary>
        public NameGuidValueList GetPKData(clsLineItemMaster oIM, NameGuidValueList namevalues)
        {
            // The wait cursor is reset at the end on both the valid and the invalid path.
            Cursor.Current = Cursors.WaitCursor;
            string sPKData = namevalues.GetSerialization();
            NameGuidValueList ret = null;
            if (ValidData(oIM))
            {
                ConfiguratorStruct theCS;
                AppDomain appDomain;
                IConfigurator oConfig;
                IConfiguratorNoDomain oConfigNoDomain;

                //always test for the right config version for GetPKData
                theCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(oIM.ConfiguratorVersion), m_bUseLatestPK, oIM.ConfiguratorClass);
                
                // The struct comes from oIM's ConfiguratorVersion, looked up through oLDA when it
                // is non-null and through oDA otherwise.
                RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);

                // remove serive lines, since configurator does not property expect that. 
                // They will be factored in with the getpkdata call below
                var serviceLineLIs = oIM.RemoveServiceLines();
                // Service lines are taken off before the try and put back after the finally block.
                try
                {
                    if (oConfig != null)
                    {
                        SetupConfigurator(oConfig, theCS, GetQuoteClientID(), false, true, true, false, oIM.UnitConfigLastModified,
                                            oIM.BrandID, oIM.IsDealerQuoteLine, appDomain != null, null, oIM, false);
						string sLIM = oIM.GetSerialization(); // must serialize because lim levels changed above
						// sPKData carries the serialized input list in and the configurator's
						// result out through the same ref string.
						oConfig.GetPKData(sLIM, ref sPKData);
                        ret = new NameGuidValueList();
						ret.LoadSerialization(sPKData);
                    }
                    else
                    {
                        SetupConfigurator(oConfigNoDomain, theCS, GetQuoteClientID(), false, true, true, false, oIM.UnitConfigLastModified,
                                                oIM.BrandID, oIM.IsDealerQuoteLine, false, null, oIM, false);
                        // The no-domain configurator takes oIM itself, with service lines already
                        // removed, instead of a serialized copy.
                        oConfigNoDomain.GetPKData(oIM, ref sPKData);
						ret = new NameGuidValueList();
						ret.LoadSerialization(sPKData);
					}

                    UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
                }
                finally
                {
                    // Cleanup happens before the service lines are restored, so the configurator
                    // is released while oIM still lacks them.
                    CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
                }

                // restore service LIs
                oIM.RestoreServiceLines(serviceLineLIs);
            }
            Cursor.Current = Cursors.Default;
            return ret;

        }

        /// <summary>
        /// Computes line-level cost data and stores it on oLIM's line items. It returns true in
        /// every case: the BOM step's result only decides whether costs are computed and applied,
        /// and invalid data simply skips all work.
        /// </summary>
        public bool GenerateCosting(clsLineItemMaster oLIM, DateTime orderDate)
        {
            Cursor.Current = Cursors.WaitCursor;
            clsLineItemMaster oCostedLIM = null; 
            if (ValidData(oLIM))
            {
                bool bRet = false;
                // remove service lines, since configurator does not property expect that.
                var serviceLineLIs = oLIM.RemoveServiceLines();

                // The struct comes from oLIM's ConfiguratorVersion, looked up through oLDA if
                // non-null, else through oDA.
                ConfiguratorStruct theCS = this.ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(oLIM.ConfiguratorVersion), m_bUseLatestPK, oLIM.ConfiguratorClass);

                // Only PK and Resource configurators are run; SIGN and DecorationLegacy take the
                // copy path below, and any other type leaves bRet false so no costing happens.
                if (theCS.ConfiguratorType == (int)ConfiguratorTypes.PK
                    || theCS.ConfiguratorType == (int)ConfiguratorTypes.Resource)
                {
                    AppDomain appDomain = null;
                    // Uses the ref-AppDomain overload, which returns only the IConfigurator
                    // interface, so there is no no-domain branch here and no try/finally.
                    IConfigurator oConfig = RetrieveConfigurator(theCS, ref appDomain);
                    this.SetupConfigurator(oConfig, theCS, GetQuoteClientID(),
                                            false, true, true, false, oLIM.UnitConfigLastModified,
                                            oLIM.BrandID, oLIM.IsDealerQuoteLine, appDomain != null, null, oLIM, false);
                    string serializedLIM = oLIM.GetSerialization();
                    // The BOM is generated into a serialized copy; oLIM itself is not replaced,
                    // and costs reach it only through the line-ID lookups below.
                    bRet = oConfig.GenerateBOM(ref serializedLIM);
                    if (bRet)
                    {
                        oCostedLIM = new clsLineItemMaster();
                        oCostedLIM.LoadSerialization(serializedLIM);
                    }
                    UpdateStateAfterConfigurator(oConfig, false);
                    // With caching enabled the configurator is left alive for reuse instead of
                    // being cleaned up.
                    if (!ConfiguratorCachingEnabled)
                    {
                        this.Cleanup(oConfig, appDomain);
                    }
                }
                else if (theCS.ConfiguratorType == (int)ConfiguratorTypes.SIGN
                         || theCS.ConfiguratorType == (int)ConfiguratorTypes.DecorationLegacy)
                {
                    // SIGN configurator does not generate BOM information, instead it just turns around and
                    // fires off the GenerateCost code in clsBuildLineItemMasterFromBOM
                    // Since we are now gitting line level costing, we will do that here until we get a chance to
                    // refactor it out of that class
                    //
                    // all other cases (other than PK and SIGN--e.g., T4W) have the same problem with BOM generation
                    // supporting line-level costing. ok, lets fake it here in the meantime, like what was done for SIGN.
                    // presumably, we will eventually get around to supporting line-level BOM costing in these other
                    // configurators, and then we would remove this work around.
                    oCostedLIM = new clsLineItemMaster();
                    // Serializing and reloading gives an independent copy whose existing BOM data
                    // is costed as is, with no configurator call.
                    oCostedLIM.LoadSerialization(oLIM.GetSerialization());
                    bRet = true;
                }

                if (bRet)
                {
                    // Call the algorithm that will turn the BOM information into Cost and Weight Information
                    MultiLevelBOMFlatListByLine oBOMInfoByLine = new MultiLevelBOMFlatListByLine();
                    // GenerateCostInformation fills oBOMInfoByLine with one flat BOM list per line
                    // item ID, using the SQL Server connection string and the order date.
                    MultiLevelBOMFlatList.GenerateCostInformation(oCostedLIM, m_oAppConfig.SQLServerConnectionString,
                                                        orderDate,
                                                        oBOMInfoByLine);
                    foreach (var lineItemBOMMap in oBOMInfoByLine.BOMInfoByLine)
                    {
                        // Each key is matched against oLIM's line tree; keys with no matching line
                        // are ignored and the first match receives the cost list.
                        this.SetLineItemPartCost(oLIM, lineItemBOMMap.Key, lineItemBOMMap.Value);
                    }
                }
                // Service lines go back on only after costs have been applied, so service lines
                // never get cost information here.
                oLIM.RestoreServiceLines(serviceLineLIs);
                Cursor.Current = Cursors.Default;
            }
            return true;
        }

        /// <summary>
        /// Returns the BOM XML of the first line item, searched depth-first, that matches
        /// lineItemID or, when pkGeneratedLineID is non-empty, a PK-generated line with that
        /// generated ID; returns an empty string when the data is invalid or nothing matches.
        /// </summary>
        public string GenerateBOM(clsLineItemMaster lineItemMaster, Guid lineItemID, string pkGeneratedLineID)
        {
            string bomXml = "";
            Cursor.Current = Cursors.WaitCursor;
            if (ValidData(lineItemMaster))
            {
                ConfiguratorStruct theCS;
                AppDomain appDomain;
                IConfigurator oConfig;
                IConfiguratorNoDomain oConfigNoDomain;

                // The struct is looked up from the master's ConfiguratorVersion through oLDA when
                // available, else oDA.
                theCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(lineItemMaster.ConfiguratorVersion), m_bUseLatestPK, lineItemMaster.ConfiguratorClass);

                RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);

                // remove service lines, since configurator does not property expect that. 
                var serviceLineLIs = lineItemMaster.RemoveServiceLines();

                try
                {
                    if (oConfig != null)
                    {
                        SetupConfigurator(oConfig, theCS, GetQuoteClientID(), false, true, true, false, lineItemMaster.UnitConfigLastModified,
                                            lineItemMaster.BrandID, lineItemMaster.IsDealerQuoteLine, appDomain != null, null, 
                                            lineItemMaster, false);
                        string serializedLIM = lineItemMaster.GetSerialization();
                        // The generated BOM is read from the reloaded copy; the caller's
                        // lineItemMaster is not changed on this path.
                        oConfig.GenerateBOM(ref serializedLIM);
                        clsLineItemMaster lim = new clsLineItemMaster();
                        lim.LoadSerialization(serializedLIM);

                        // Stops at the first top-level line whose subtree yields non-empty XML; a
                        // matching line with empty BOMXML does not stop the search.
                        foreach(var li in lim)
                        {
                            bomXml = GetBOMForLineItem(li, lineItemID, pkGeneratedLineID);

                            if (bomXml != "")
                            {
                                break;
                            }
                        }
                    }
                    else
                    {
                        SetupConfigurator(oConfigNoDomain, theCS, GetQuoteClientID(), false, true, true, false, lineItemMaster.UnitConfigLastModified,
                                                lineItemMaster.BrandID, lineItemMaster.IsDealerQuoteLine, false, null,  
                                                lineItemMaster, false);
                        // Passed by ref, so the configurator may replace the lineItemMaster
                        // reference; the search and the later service-line restore use whatever it
                        // holds afterward.
                        oConfigNoDomain.GenerateBOM(ref lineItemMaster);

                        foreach (var li in lineItemMaster)
                        {
                            bomXml = this.GetBOMForLineItem(li, lineItemID, pkGeneratedLineID);
                            if (bomXml != "")
                            {
                                break;
                            }
                        }
                    }
                    UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
                }
                finally
                {
                    // Cleanup runs before the service lines are restored.
                    CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
                }

                // restore service lines
                lineItemMaster.RestoreServiceLines(serviceLineLIs);
                Cursor.Current = Cursors.Default;
            }
            return bomXml;
        }

		/// <summary>
		/// Depth-first search below one line: returns true as soon as this line or any descendant
		/// has the given ID and has received partCost, and only that first match is changed.
		/// </summary>
		private bool SetLineItemPartCost(clsLineItem li, Guid lineItemID, MultiLevelBOMFlatList partCost)
		{
			bool retVal = false;
			if (li.LineItemID == lineItemID)
			{
				li.CostInformation = partCost;
				retVal = true;
			}
			else
			{
				// Children are tried in order and the loop ends at the first subtree that reports
				// a match.
				foreach (clsLineItem subLI in li.LineItems)
				{
					retVal = this.SetLineItemPartCost(subLI, lineItemID, partCost);
					if (retVal)
					{
						break;
					}
				}
			}
			return retVal;
		}

		/// <summary>
		/// Entry point over a master's top-level lines: each top-level line is checked first, then
		/// its children recursively, and the method returns after the first match, so at most one
		/// line receives partCost.
		/// </summary>
		private void SetLineItemPartCost(clsLineItemMaster lim, Guid lineItemID, MultiLevelBOMFlatList partCost)
		{
			foreach (clsLineItem li in lim.LineItems)
			{
				if (li.LineItemID == lineItemID)
				{
					li.CostInformation = partCost;
					return;
				}
				foreach (clsLineItem subLI in li.LineItems)
				{
					if (this.SetLineItemPartCost(subLI, lineItemID, partCost))
					{
						return;
					}
				}
			}
		}

		/// <summary>
		/// Depth-first search returning the BOMXML of the first line that matches by LineItemID, or
		/// by PKGeneratedLineID when the line is PK-generated and pkGeneratedLineID is non-empty;
		/// an empty pkGeneratedLineID disables the second test. Returns an empty string when
		/// nothing matches.
		/// </summary>
		private string GetBOMForLineItem(clsLineItem oLineItem, Guid IDToFind, string pkGeneratedLineID)
        {
            //return name from supplied itemID if it matches current LineID 
            if (oLineItem.LineItemID == IDToFind || 
                (oLineItem.IsPKGenerated && !String.IsNullOrEmpty(pkGeneratedLineID) && pkGeneratedLineID == oLineItem.PKGeneratedLineID))
            {
                return oLineItem.BOMXML;
            }
            else   //otherwise check for each subitem 
            {
                string sRet = "";
                // Each child subtree is searched in turn, and the first non-empty result is
                // returned at once.
                foreach (clsLineItem oPrice in oLineItem.LineItems)
                {
                    sRet = GetBOMForLineItem(oPrice, IDToFind, pkGeneratedLineID);
                    if (sRet != "") { return sRet; }
                }
                return sRet;
            }
        }

        //Generate a BOM of all the line items for an order
        public string GenerateBOM(clsLineItemMaster oLIM)
        {
            // Returns the multi-level BOM XML for every line of the master, or an empty string
            // when ValidData rejects it.
            string bomXML = "";
            Cursor.Current = Cursors.WaitCursor;
            if (ValidData(oLIM))
            {
                // remove service lines, since configurator does not property expect that. 
                var serviceLineLIs = oLIM.RemoveServiceLines();

                ConfiguratorStruct theCS;
                AppDomain appDomain;
                IConfigurator oConfig;
                IConfiguratorNoDomain oConfigNoDomain;

                theCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(oLIM.ConfiguratorVersion), m_bUseLatestPK
                                                 , oLIM.ConfiguratorClass);
                // An empty ConfiguratorID from the version lookup falls back to the central struct
                // oCS.
                if (theCS.ConfiguratorID == Guid.Empty) //This is for product configurator, pass empty class
                {
                    theCS = oCS;
                }
                RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);

                try
                {
                    if (oConfig != null)
                    {
                        SetupConfigurator(oConfig, theCS, GetQuoteClientID(), false, true, true, false, oLIM.UnitConfigLastModified,
                                            oLIM.BrandID, oLIM.IsDealerQuoteLine, appDomain != null, null, oLIM, false);
                        string serializedLIM = oLIM.GetSerialization();
                        // The BOM is generated into a serialized copy, and the XML is built from
                        // the reloaded copy, not from oLIM.
                        oConfig.GenerateBOM(ref serializedLIM);
                        clsLineItemMaster lim = new clsLineItemMaster();
                        lim.LoadSerialization(serializedLIM);
                        bomXML = TormeVex.ConfiguratorAndEditor.ConfiguratorUtilities.GetMultiLevelBomXml(lim);
                    }
                    else
                    {
                        SetupConfigurator(oConfigNoDomain, theCS, GetQuoteClientID(), false, true, true, false, oLIM.UnitConfigLastModified,
                                                oLIM.BrandID, oLIM.IsDealerQuoteLine, false, null, oLIM, false);
                        // Here oLIM is passed by ref and the XML is built from whatever master the
                        // configurator leaves in it.
                        oConfigNoDomain.GenerateBOM(ref oLIM);
                        bomXML = TormeVex.ConfiguratorAndEditor.ConfiguratorUtilities.GetMultiLevelBomXml(oLIM);
                    }
                    UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
                }
                finally
                {
                    CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
                }

                // restore service lines
                oLIM.RestoreServiceLines(serviceLineLIs);
            }
            // The cursor is reset on both the valid and the invalid path.
            Cursor.Current = Cursors.Default;
            return bomXML;
        }

        /// <summary>
        /// Returns the configurator's lead-time string for the master, or an empty string when
        /// ValidData rejects it.
        /// </summary>
        public string GenerateLeadTimes(clsLineItemMaster lim)
        {
            string sRet = String.Empty;

            if (ValidData(lim))
            {
                // remove service lines, since configurator does not property expect that.
                List<clsLineItem> serviceLineLIs = null;

                ConfiguratorStruct theCS;
                AppDomain appDomain;
                IConfigurator oConfig;
                IConfiguratorNoDomain oConfigNoDomain;

                // The struct comes from the master's ConfiguratorVersion, with an empty
                // ConfiguratorID falling back to oCS below.
                theCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(lim.ConfiguratorVersion), m_bUseLatestPK, lim.ConfiguratorClass);

                if (theCS.ConfiguratorID == Guid.Empty) //This is for product configurator, pass empty class
                {
                    theCS = oCS;
                }

                RetrieveConfigurator(theCS, out oConfigNoDomain, out oConfig, out appDomain);

                try
                {
                    // Service lines are removed inside the try so the finally block restores them
                    // even when setup or the lead-time call throws.
                    serviceLineLIs = lim.RemoveServiceLines();

                    if (oConfig != null)
                    {
                        SetupConfigurator(oConfig, theCS, GetQuoteClientID(), false, true, true, false, lim.UnitConfigLastModified,
                                                lim.BrandID, lim.IsDealerQuoteLine, appDomain != null, null, lim, false);

                        // The serialized master is passed by value, so nothing the configurator
                        // does to it comes back to lim.
                        sRet = oConfig.GetLeadTime(lim.GetSerialization());
                    }
                    else
                    {
                        SetupConfigurator(oConfigNoDomain, theCS, GetQuoteClientID(), false, true, true, false, lim.UnitConfigLastModified,
                                                lim.BrandID, lim.IsDealerQuoteLine, false, null, lim, false);
                        sRet = oConfigNoDomain.GetLeadTime(lim);
                    }

                    UpdateStateAfterConfigurator(oConfigNoDomain, oConfig, false);
                }
                finally
                {
                    // restore service lines
                    lim.RestoreServiceLines(serviceLineLIs);
                    // Unlike the BOM methods, service lines are restored before the configurator
                    // is cleaned up.
                    CleanupIfNeeded(oConfigNoDomain, oConfig, appDomain);
                }
            }
            return sRet;
        }

        /// <summary>
        /// Returns a boolean indicating whether the user chose "done".
        /// </summary>
        /// <param name="oIM">On entry, the line item master to pass to the configurator; on exit, a
        /// modified line item master.</param>
        /// <param name="KeepPrices">Indicates that the call to the configurator should not make any price adjustments.</param>
        /// <param name="ReadOnly">Indicates that the user is not allowed to modify the configuration.</param>
        /// <param name="LockMullType">Indicates that the user may not change any options that determine the 
        /// type of mull.</param>
        /// <param name="KeepCustomerPrices">Indicates that the call to the configurator should keep customer prices
        /// and not make any price adjustments.</param>
        /// <returns>True if the user chose "done"</returns>
        /// <remarks>Used by the Quote Editor.</remarks>
        public bool CallConfiguratorEditLineItemMaster(ref TormeVex.Quotation.clsLineItemMaster oIM,
                                                        bool KeepPrices, bool ReadOnly, bool LockMullType, bool KeepCustomerPrices)
        {
            // Packs the individual arguments into a CallConfiguratorEditParams and delegates to
            // the params overload.
            CallConfiguratorEditParams Params = new CallConfiguratorEditParams()
                                                {
                                                    KeepCustomerPrices = KeepCustomerPrices,
                                                    KeepPrices = KeepPrices,
                                                    LineItemMaster = oIM,
                                                    LockMullType = LockMullType,
                                                    ReadOnly = ReadOnly
                                                };
            bool bRet = CallConfiguratorEditLineItemMaster(Params);
            // The ref argument receives whatever master the overload left on Params, which may be
            // a different instance.
            oIM = Params.LineItemMaster;
            // Params.ReadOnly after the call, not the value passed in, is stored in m_bReadOnly,
            // so any change made by the overload is kept on this object.
            m_bReadOnly = Params.ReadOnly;
            return bRet;
        }
    }
}
