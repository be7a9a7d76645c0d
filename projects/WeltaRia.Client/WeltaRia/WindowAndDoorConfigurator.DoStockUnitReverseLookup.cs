using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Text;
using IASIClassFactory;
using ZALDETIA.ClassFactory;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Brands;
using TormeVex.CalculatedFieldValidations;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Character;
using TormeVex.Controls;
using TormeVex.Controls.Factories;
using TormeVex.Pricing;
using TormeVex.Pricing.Interfaces;
using TormeVex.Properties;
using TormeVex.Quotation;
using TormeVex.Quotation.Factories;
using TormeVex.Quotation.Interfaces;
using TormeVex.StockUnits;
using TormeVex.PerformanceData;
using TormeVex.Quotation.TouchQ;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.ZALRAZO;
using ZALDETIA.WindowAndDoorConfiguratorInterface;

namespace WeltaRia
{
    /// <summary>
    /// The Window and Door Configurator.
    /// </summary>
    public partial class WindowAndDoorConfigurator :
        MarshalByRefObject,
                    IConfigurator,
                    IABTestConsumer,
                    IABTestConsumerInAppDomain,
                    IWindowAndDoorConfigurator,
                    IConfiguratorNoDomain
    {
        /// <summary>
        /// This function will do a stock unit reverse look up
        /// </summary>
        /// <param name="lineItemMaster">lin item master</param>
        /// <param name="generateAllHashCodes">generate hash codes</param>
        /// <param name="hashCodes">hash codes</param>
        /// <returns></returns>
        public bool DoStockUnitReverseLookup(clsLineItemMaster lineItemMaster, bool generateAllHashCodes, out StockUnitHashCodeList hashCodes)
        {
            hashCodes = null;

            Convertor convertor = GetConvertor();
            // Only the existing line is rebuilt here; geo compose setup is skipped because the
            // lookup needs just the bill of material and hash inputs.
            this.windowgroup = ConvertExistingLIMToWG(lineItemMaster, false, TQWinAssessmentTypes.NotAnAssessment, true /*Skip geo compose setup*/);
            // The BOM XML must exist before the reverse lookup, because the lookup works from the
            // group that was just built.
            convertor.GenerateBOMXml(this.windowgroup);
            bool wasStockUnitFound = this.windowgroup.DoStockUnitReverseLookup();

            // The client stock unit ID is written back whether or not a stock unit was found, so a
            // failed lookup leaves whatever value the window group holds.
            lineItemMaster.ClientSKUID = this.windowgroup.ClientStockUnitID;

            // When hash codes are not requested, hashCodes stays null, and callers must check it
            // before use.
            if (generateAllHashCodes)
            {
                hashCodes = new StockUnitHashCodeList();
                // Hash codes are added in a fixed order: Instance, then Composite, then PKSets
                // when the app config enables it. Callers reading the list by position rely on
                // this order.
                hashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.Instance));
                hashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.Composite));

                if (this.windowgroup.ParadigmPlusAppConfig.PKSetsStockUnitHash)
                {
                    hashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.PKSets));
                }
            }

            return wasStockUnitFound;
        }

        /// <summary>
        /// This function will allow a stock unit reverse look up
        /// </summary>
        /// <param name="lineItemMasterSerialized">lin item master</param>
        /// <param name="generateAllHashCodes">generate hash codes</param>
        /// <param name="hashCodesSerialized">hash codes</param>
        /// <returns></returns>
        public bool DoStockUnitReverseLookup(ref string lineItemMasterSerialized, bool generateAllHashCodes, out string hashCodesSerialized)
        {
            // Stays null unless hash codes were requested and produced.
            hashCodesSerialized = null;
            TormeVex.Quotation.clsLineItemMaster lom = new TormeVex.Quotation.clsLineItemMaster();
            lom.LoadSerialization(lineItemMasterSerialized);
            TormeVex.StockUnits.StockUnitHashCodeList hashCodes;
            bool success = DoStockUnitReverseLookup(lom, generateAllHashCodes, out hashCodes);
            // The line is always serialized back, even when the lookup fails, so the caller sees
            // the ClientSKUID update.
            lineItemMasterSerialized = lom.GetSerialization();

            if (generateAllHashCodes && hashCodes != null)
            {
                hashCodesSerialized = hashCodes.GetSerialization();
            }
            return success;
        }
        #region Stockable Functions



        /// <summary>
        /// Called from UI to create a new line for a Stock Order based on a series of selections. This allows the client to set the client stock unit id after the configurator returns.
        /// </summary>
        /// <param name="lom">The lineItemMaster sent to the configurator to be updated. If no value is sent in, the configurator with create the base unit and keep the configs selected.</param>
        /// <param name="HashCodes">The hash codes calculated by the configurator's hash code configurations.</param>
        /// <returns>True successfull. False if not.  ReturnCode has the error code if it failed.  If HashCode is not null, it will contain a string value of the calculated hash code.</returns>
        public bool NewStockUnitLineItemMaster(ref string lom, out string HashCodes)
        {
            clsLineItemMaster oLIM = new clsLineItemMaster();
            oLIM.LoadSerialization(lom);

            StockUnitHashCodeList hashCodes;
            bool success = NewStockUnitLineItemMaster(ref oLIM, out hashCodes);

            // The hash list is always created by the typed overload, so it is never null here. It
            // is empty when configuration failed.
            HashCodes = hashCodes.GetSerialization();

            // The caller's serialized line is replaced only on success, so a cancelled or failed
            // configuration leaves the input string unchanged.
            if (success && oLIM != null)
            {
                lom = oLIM.GetSerialization();
            }

            return success;

        }

        /// <summary>
        /// Called from UI to create a new line for a Stock Order based on a series of selections. This allows the client to set the client stock unit id after the configurator returns.
        /// </summary>
        /// <param name="oLIM">The lineItemMaster sent to the configurator to be updated. If no value is sent in, the configurator with create the base unit and keep the configs selected.</param>
        /// <param name="HashCodes">The hash codes calculated by the configurator's hash code configurations.</param>
        /// <returns>True successfull. False if not.  ReturnCode has the error code if it failed.  If HashCode is not null, it will contain a string value of the calculated hash code.</returns>
        public bool NewStockUnitLineItemMaster(ref clsLineItemMaster oLIM, out StockUnitHashCodeList HashCodes)
        {
            // Client stock units are turned off for this session so the new line is built as a
            // base unit rather than matched to an existing client stock unit.
            this.m_NoClientStockUnits = true;
            // The brand list is reset to the current brand only, so preferences gathered later
            // cover just this brand.
            this.m_lsBrandIDsUsed = new List<int>();
            this.m_lsBrandIDsUsed.Add(m_iCurrentBrandID);

            ConfiguratorLineItemMasterParams oParams = new ConfiguratorLineItemMasterParams();
            oParams.LineItemMaster = oLIM;

            NewLineItemMasterSingle(oParams);

            // The success flag comes from the return code that NewLineItemMasterSingle leaves in
            // m_iReturnCode, not from a return value.
            bool success = (this.m_iReturnCode == ConfiguratorReturnCode.Success);

            // The capacity of 3 matches the largest number of hash methods added below.
            HashCodes = new StockUnitHashCodeList(3);
            if (success)
            {
                // The caller's reference is replaced only on success, so a failed call leaves the
                // original line object in place.
                oLIM = oParams.LineItemMaster;

                // The hashes are read from this.windowgroup, so they describe the group built by
                // the configuration run that just finished.
                HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.Instance));
                HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.Composite));

                if (this.windowgroup.ParadigmPlusAppConfig.PKSetsStockUnitHash)
                {
                    HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.PKSets));
                }
            }


            return success;
        }

        /// <summary>
        /// This function will allow a stock unit line item master to be edited
        /// </summary>
        /// <param name="lom">line item master</param>
        /// <param name="HashCodes">hash codes</param>
        /// <returns></returns>
        public bool EditStockUnitLineItemMaster(ref string lom, out string HashCodes)
        {
            clsLineItemMaster oLIM = new clsLineItemMaster();
            oLIM.LoadSerialization(lom);

            StockUnitHashCodeList hashCodes;
            bool success = EditStockUnitLineItemMaster(ref oLIM, out hashCodes);

            // The list is created by the typed overload, so it is never null even when the edit
            // fails.
            HashCodes = hashCodes.GetSerialization();

            if (success && oLIM != null)
            {
                lom = oLIM.GetSerialization();
            }

            return success;

        }
        /// <summary>
        /// This function will allow a stock unit line item master to be edited
        /// </summary>
        /// <param name="oLIM">line item master</param>
        /// <param name="HashCodes">hash codes</param>
        /// <returns></returns>
        public bool EditStockUnitLineItemMaster(ref clsLineItemMaster oLIM, out StockUnitHashCodeList HashCodes)
        {
            // Turns off client stock units for this edit session, in the same way as the new-line
            // path.
            this.m_NoClientStockUnits = true;
            ConfiguratorLineItemMasterParams oParams = new ConfiguratorLineItemMasterParams();
            oParams.LineItemMaster = oLIM;

            bool success = EditLineItemMaster(oParams);
            // Unlike the new-line path, oLIM is replaced even on failure. A cancelled edit can
            // therefore hand back whatever EditLineItemMaster left in the params, which may be the
            // original line.
            oLIM = oParams.LineItemMaster;

            HashCodes = new StockUnitHashCodeList(3);
            if (success)
            {
                HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.Instance));
                HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.Composite));

                if (this.windowgroup.ParadigmPlusAppConfig.PKSetsStockUnitHash)
                {
                    HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.PKSets));
                }
            }

            return success;
        }

        #endregion

        /// <summary>
        /// Get connection string
        /// </summary>
        /// <param name="serializedLineItemMaster">serialized line item master</param>
        /// <param name="configuratorSecurityXML">configurator security xml</param>
        /// <param name="linePKLatestVersion">line pk latest version</param>
        /// <param name="lineConfiguratorType">line configurator type</param>
        /// <param name="PPConnectionString">pp connection string for this line</param>
        /// <returns>True for success.</returns>
        public bool GetParadigmPlusDatabaseString(string serializedLineItemMaster, string configuratorSecurityXML, int linePKLatestVersion, ConfiguratorTypes lineConfiguratorType, ref string PPConnectionString)
        {
            clsLineItemMaster lineItemMaster = new clsLineItemMaster();
            lineItemMaster.LoadSerialization(serializedLineItemMaster);

            return this.GetParadigmPlusDatabaseString(lineItemMaster, configuratorSecurityXML, linePKLatestVersion, lineConfiguratorType, ref PPConnectionString);
        }

        /// <summary>
        /// Get connection string
        /// </summary>
        /// <param name="lineItemMaster">line item master</param>
        /// <param name="configuratorSecurityXML">configurator security xml</param>
        /// <param name="linePKLatestVersion">line pk latest version</param>
        /// <param name="lineConfiguratorType">line configurator type</param>
        /// <param name="PPConnectionString">pp connection string for this line</param>
        /// <returns>True for success.</returns>
        public bool GetParadigmPlusDatabaseString(clsLineItemMaster lineItemMaster, string configuratorSecurityXML, int linePKLatestVersion, ConfiguratorTypes lineConfiguratorType, ref string PPConnectionString)
        {
            try
            {
                // A null line or a negative PK version returns true and leaves PPConnectionString
                // unchanged.
                if (lineItemMaster != null && lineItemMaster.ProductKnowledgeVer >= 0)
                {
                    //This obtains information from the master table
                    BrandList lstBrands;
                    DBSchemaVersions oDBSchemaVersions;
                    int newBrandID = lineItemMaster.BrandID;

                    ParadigmPlusAppConfig paradigmPlusAppConfig = new ParadigmPlusAppConfig(configuratorSecurityXML);
                    // Brands are read from the database named in the security XML, and the
                    // brand-specific configuration is loaded only after Brands is set, because
                    // loading depends on the brand list.
                    lstBrands = GetBrandsFromRemoteDatabase(paradigmPlusAppConfig.SqlSeverConnectionString, out oDBSchemaVersions);
                    paradigmPlusAppConfig.Brands = lstBrands;
                    paradigmPlusAppConfig.LoadConfigurationFile(newBrandID);

                    //Get info from Brands table.
                    PPConnectionString = paradigmPlusAppConfig.SqlSeverConnectionString;

                    try
                    {
                        // Any failure while finding the brand or swapping the database name is
                        // ignored, and the unbranded connection string is kept.
                        Brand currentBrand = paradigmPlusAppConfig.Brands.Find(newBrandID);
                        if (currentBrand != null)
                        {
                            // Only the database field's value is swapped; other fields are left as they are.
                            PPConnectionString = TormeVex.Brands.BrandsHelper.GetSqlConnectionFromParadigmConnection(PPConnectionString, currentBrand.DatabaseName);
                        }
                    }
                    catch
                    {
                        //ignore.
                    }

                    // The versioned connection string is used only when the line's PK version
                    // differs from the latest, and never for ConfigureExisting. Configuring an
                    // existing line keeps the unversioned database.
                    if (linePKLatestVersion != lineItemMaster.ProductKnowledgeVer && lineConfiguratorType != ConfiguratorTypes.ConfigureExisting)
                    {
                        //Create the version string and concat to the end of it.
                        PPConnectionString = Brand.CreateVersionedParadigmPlusConnectionStringFromUnversionedParadigmPlusConnectionString(PPConnectionString, lineItemMaster.ProductKnowledgeVer);
                    }
                }
            }
            catch
            {
                // Any failure, including brand loading, reports false. PPConnectionString may
                // already have been partly set by then.
                return false;
            }

            return true;
        }
        #region IConfigurator Implementation
        protected void ThisDocument_Close()
        {
            WindowAndDoorConfigurator.WinFormsHelper.Cleanup();
        }


        /// <summary>
        /// Force Quote Spec Approval if present
        /// </summary>
        public TormeVex.QuoteSpecialOrderApprovalChanges ForceQuoteSpecialOrderApproval
        {
            get { return m_oForceQuoteSpecialOrderApproval; }
            set { m_oForceQuoteSpecialOrderApproval = value; }
        }

        /// <summary>
        /// Applies the new quantity on an existing line
        /// </summary>
        /// <param name="lom">ref to LineItemMaster</param>
        /// <param name="NewQuantity">new quantity</param>
        /// <param name="ErrorMessage">error message return</param>
        /// <returns>bool indicating success/fail</returns>
        public bool ApplyQuantityChange(ref TormeVex.Quotation.clsLineItemMaster lom, float NewQuantity, ref string ErrorMessage)
        {
            bool bResult = false;

            // This security right turns off hard limitation checks for the whole call, so every
            // limitation, warnings included, is accepted.
            bool bAllowLimitationBypassForManualLineItems = this.ValidateSecurity("AllowHardLimitations");

            try
            {
                // add XML elements to the returned error message xml
                ModfifyPkErrorXML(true);

                Convertor x = this.GetConvertor();
                AWindowGroup w = ConvertExistingLIMToWG(lom, false, TQWinAssessmentTypes.NotAnAssessment, true);
                w.Quantity = NewQuantity;

                // The group is recalculated after the quantity changes so that the limitations
                // below see values that depend on quantity.
                BusinessLogicQandA.RunUpdateTheWorld(w, true, false, false, false);

                bool bAnyLimitationThrownAndNotBypassed = false;

                System.Collections.ArrayList Limits = w.CalcAllLimitations(true, false);
                if (Limits != null && Limits.Count > 0 && !bAllowLimitationBypassForManualLineItems)
                {
                    foreach (Limitations limit in Limits)
                    {
                        // Warnings never block the change. Every other level is added to
                        // ErrorMessage, one per line.
                        if (limit.LimitationLevel != LimitationLevels.Warning)
                        {
                            // Messages are appended to what the caller passed in, so an
                            // ErrorMessage that was not empty keeps its earlier text.
                            ErrorMessage = ErrorMessage + limit.Message + Environment.NewLine;
                            bAnyLimitationThrownAndNotBypassed = true;
                        }
                    }
                }

                if (bAnyLimitationThrownAndNotBypassed)
                {
                    bResult = false;
                }
                else
                {
                    bResult = true;
                }


                if (bResult)
                {
                    // The line is rewritten only when no blocking limitation was found, so a
                    // rejected quantity leaves lom untouched.
                    lom = ConvertWGToLIMForExistingLine(lom, w, false, true, false, true, false, false, /* FullSync*/true, InitialConfigurationMethods.Direct, false, null, false);
                }
            }
            catch (Exception e)
            {
                // The full exception text, stack trace included, is returned as the error message.
                ErrorMessage = e.ToString();
                bResult = false;
            }
            finally
            {
                ModfifyPkErrorXML(false);
            }

            return bResult;
        }
        #endregion


        #region IConfiguratorNoDomain Implementation


        #region Properties


        /// <summary>
        /// This method is the setter for the Available Discounts list.
        /// </summary>
        public DiscountInfoList AvailableDiscountsNoDomain
        {
            get { return m_AvailableDiscounts; }
            set { m_AvailableDiscounts = value; }
        }

        /// <summary>
        /// This method is the setter for the Available Promotions list.
        /// </summary>
        public PromotionList AvailablePromotionsNoDomain
        {
            get { return m_AvailablePromotions; }
            set { m_AvailablePromotions = value; }
        }

        /// <summary>
        /// This method is the setter for the Centralized Product Filter Rules
        /// </summary>
        public CentralizedProductFilterRuleSets CentralizedProductFilterRulesNoDomain { get; set; }

        /// <summary>
        /// Setter for CentralizedProductFilterRules (see comments in interface)
        /// </summary>
        public string CentralizedProductFilterRules
        {
            get
            {
                if (this.CentralizedProductFilterRulesNoDomain != null)
                {
                    return this.CentralizedProductFilterRulesNoDomain.GetSerialization();
                }
                return string.Empty;
            }

            set
            {
                // The setter always builds a new rule set and its hash table. The getter returns
                // an empty string when no rules are set.
                this.CentralizedProductFilterRulesNoDomain = new CentralizedProductFilterRuleSets();
                this.CentralizedProductFilterRulesNoDomain.LoadSerialization(value);
                this.CentralizedProductFilterRulesNoDomain.BuildFilterRulesHashTable();
            }
        }

        /// <summary>
        /// Client Info setter for no domain
        /// </summary>
        public ClientInfo ClientInfoNoDomain
        {
            get { return oClientInfo; }
            set { oClientInfo = value; }
        }

        public ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration AppConfigNoDomain
        {
            set
            {
                this.m_oAppConfigCP = value;
            }
        }


        #endregion

        #region No Domain Version Of Configurator WinForms Code

        /// <summary>
        /// This function will edit a line item mater
        /// </summary>
        /// <param name="oParams">params object that contains oLIM</param>
        /// <returns>true for success</returns>
        public virtual bool EditLineItemMaster(ConfiguratorLineItemMasterParams oParams)
        {
            // The wait cursor is set again after the dialog closes, because the dialog may have
            // changed it. The finally block always restores the default cursor.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            bool bReturn = false;

            try
            {
                clsLineItemMaster oLIM = oParams.LineItemMaster;
                m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = oParams.UpdatePreferences;

                this.m_lsBrandIDsUsed = new List<int>();
                this.m_lsBrandIDsUsed.Add(m_iCurrentBrandID);
                TQWinAssessmentTypes iAssessmentType = TQWinAssessmentTypes.NotAnAssessment;
                // In assessment mode, a line that already has a TouchQuote product loads as a
                // normal line. Only a line without a product loads as an existing assessment.
                if (oParams.InAssessmentMode.IsTrue())
                {
                    if (oLIM.TouchQuote.ProductId > 0)
                        iAssessmentType = TQWinAssessmentTypes.NotAnAssessment;
                    else
                        iAssessmentType = TQWinAssessmentTypes.ExistingAssessment;
                }

                //Bug #4414 Added logic to adjust the description populated.
                AWindowGroup windowGroupHolder = ConvertExistingLIMToWG(oLIM, false, iAssessmentType, false);

                // if we are working in an assessment pass the state of the quote to the convertor so it knows to load both base unit and category
                if (oParams.InAssessmentMode.IsTrue())
                {
                    // After the conversion, assessment mode is forced to ExistingAssessment
                    // whatever the product ID was.
                    iAssessmentType = TQWinAssessmentTypes.ExistingAssessment;
                }

                // A line with an empty window group cannot be edited when the brand treats empty
                // groups as a custom process.
                if (WindowGroup.IsWindowGroupEmpty(windowGroupHolder) && windowGroupHolder.ParadigmPlusAppConfig.EmptyWindowGroupsAreCustomProcess)
                {
                    ZALDETIABox.Show(windowGroupHolder.ParadigmPlusAppConfig.EditEmptyLineError, Strings.EditLine);
                    return false;
                }

                // the configurator is coming from a parent configurator, set a flag t disable changes on configurator if configurator for this line requires
                this.m_ConfigAppObject.DisableConfiguratorQty = oParams.ConfiguratorCalledFromPurchaseView;

                // Each edit gets a new session ID, so performance records from separate edits are
                // never merged.
                this.m_ConfigAppObject.ConfiguratorSessionID = System.Guid.NewGuid();
                ConfigurationSessionPerformanceData.ConfigurationSessionID = this.m_ConfigAppObject.ConfiguratorSessionID;
                DateTime dtAddFromLibraryUseActionStart = DateTime.Now;

                // this variable to be populated if within the StartConfigurator call the UX configuraotr 
                // is used and the user selects multiple products/line items to be built on new lines
                LineItemMasterList oLineItemMasterList;
                TouchQuoteParameters oTouchQuoteParameters = null;
                if (!(string.IsNullOrEmpty(oParams.TouchQuoteParametersSerialized)))
                {
                    oTouchQuoteParameters = new TouchQuoteParameters();
                    oTouchQuoteParameters.LoadSerialization(oParams.TouchQuoteParametersSerialized);
                }

                //Bug #544
                DecDialogResults iReturnCode;
                ConfigurationStatus iConfigStatus = ConfigurationStatus.Unconfigured;
                bool bRequestingAssessmentOriginTracking = false;
                clsLineItemMaster oWrappedLIM = null;

                // The dialog is chosen in this order: stained glass only, assessment, DEC, then
                // the UX configurator. Only the UX path can return several new lines, and the
                // other paths set the list to null.
                if (windowGroupHolder.ParadigmPlusAppConfig.RunStainedGlassOnly)
                {
                    oLineItemMasterList = null;
                    this.windowgroup = windowGroupHolder;
                    iReturnCode = EditWindowGroupStainedGlass(windowGroupHolder, oLIM, out iConfigStatus);
                }
                else if (oParams.InAssessmentMode.IsTrue())
                {
                    // The assessment and UX paths return their own wrapped line. This flag skips
                    // the performance records and the preference save and conversion below.
                    bRequestingAssessmentOriginTracking = true;
                    oLineItemMasterList = null;

                    iReturnCode = EditWindowGroupAssessment(windowGroupHolder, oLIM, out oWrappedLIM, oParams);
                }
                else if (this.UseUXConfigurator() == false)
                {
                    oLineItemMasterList = null;

                    iReturnCode = this.EditWindowGroupDEC(windowGroupHolder, oLIM, false);
                }
                else
                {
                    bRequestingAssessmentOriginTracking = true;
                    iReturnCode = this.EditWindowGroupUXC(windowGroupHolder, oLIM, out oWrappedLIM, AllowMultiSelect, oParams.BaseLIMObjectForNewLine, out oLineItemMasterList, oTouchQuoteParameters);
                }

                oParams.LineItemMasterList = oLineItemMasterList;

                // Any dialog result other than Cancel counts as success.
                int iReturn = (iReturnCode == DecDialogResults.Cancel) ? (int)ConfiguratorReturnCode.FailureOrCanceled : (int)ConfiguratorReturnCode.Success;
                DateTime dtAddFromLibraryConfigurationEnded = DateTime.Now;

                if (!bRequestingAssessmentOriginTracking && this.m_ConfigAppObject != null && this.m_ConfigAppObject.RecordPerformanceData && AddPerformanceDataStatic.AddPerformanceDataObject != null)
                {
                    AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(dtAddFromLibraryUseActionStart, dtAddFromLibraryConfigurationEnded, TimedInfoOperation.TotalConfigurationTime, true, ConfiguratorTypes.NotSet, Windowset.GetIdentifierForWindowSetList(windowGroupHolder.WindowSets), this.m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), windowGroupHolder.DataAccess.CurrentBrandID);
                    AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(dtAddFromLibraryUseActionStart, dtAddFromLibraryConfigurationEnded, TimedInfoOperation.DevelopmentStyle, true, ConfiguratorTypes.NotSet, Windowset.GetIdentifierForWindowSetList(windowGroupHolder.WindowSets), this.m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), windowGroupHolder.DataAccess.CurrentBrandID);
                }
                if (iReturn == (int)ConfiguratorReturnCode.Success)
                {
                    if (!bRequestingAssessmentOriginTracking)
                    {
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                        BusinessLogicQandA.SavePreferenceChanges(windowGroupHolder, m_ConfigAppObject, PreferenceGroupsConfiguration, PreferenceGroupsConfigurationXML);

                        // Only the stained glass and DEC paths convert the window group back to a
                        // line here.
                        oWrappedLIM = GetConvertor().ConvertWGToLIMForEditLine(oLIM, windowGroupHolder, iConfigStatus, this.m_oAppConfigCP, bKeepOverRidePricing, m_bKeepOverriddenCustomerPricing, this.GetConfiguratorVersion(), this.ShowSpecialOrderForm, DECGraphic.DecGraphicResources.Strings.SpecialDescription, m_iNextMinorLineNumber, InitialConfigurationMethods.Direct, this.DisplayWarrantyInfo);

                        if (!bRequestingAssessmentOriginTracking && this.m_ConfigAppObject != null && this.m_ConfigAppObject.RecordPerformanceData && AddPerformanceDataStatic.AddPerformanceDataObject != null)
                        {
                            AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(dtAddFromLibraryUseActionStart, dtAddFromLibraryConfigurationEnded, TimedInfoOperation.LineItemReturnedToProcess, true, ConfiguratorTypes.NotSet, Windowset.GetIdentifierForWindowSetList(windowGroupHolder.WindowSets), this.m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), windowGroupHolder.DataAccess.CurrentBrandID);
                        }

                        //Bug #6283 Special Order Quotations can be ForceQuote_Approval
                        if (windowGroupHolder.ForceQuoteSpecialOrderApproval != QuoteSpecialOrderApprovalChanges.None)
                        {
                            this.ForceQuoteSpecialOrderApproval = windowGroupHolder.ForceQuoteSpecialOrderApproval;
                        }
                    }

                    // On the assessment and UX paths, oWrappedLIM comes from the dialog call and
                    // may still be null.
                    oParams.LineItemMaster = oWrappedLIM;
                    bReturn = true;

                    if (this.m_bRunNomenclaturePKTesting == true)
                    {
                        oParams.NomenclatureTestResults = this.m_oNomenclaturePKTestData;
                    }
                }

                // Preferences are copied back even when the user cancels.
                oParams.UpdatePreferences = this.m_ConfigAppObject.UpdateConfigurationPreferences;
                // Preferences are collected for every brand recorded in m_lsBrandIDsUsed during
                // the edit.
                oParams.UpdatedPreferences = ((IDataAccess)oDA).GetPreferences(m_lsBrandIDsUsed);
            }
            catch (TormeVex.MissingWindowsetException oMissingWindowsetException)
            {
                bReturn = false;
                ZALDETIABox.Show(oMissingWindowsetException.Message, Strings.EditLine, System.Windows.Forms.MessageBoxButtons.OK, SystemIcons.Error);
            }
            catch (TormeVex.MissingSeriesException oMissingSeriesException)
            {
                bReturn = false;
                ZALDETIABox.Show(oMissingSeriesException.Message, Strings.EditLine, System.Windows.Forms.MessageBoxButtons.OK, SystemIcons.Error);
            }
            catch (WeltaRia.Data.FilteredWindowsetException oFilteredWindowsetException)
            {
                bReturn = false;
                ZALDETIABox.Show(oFilteredWindowsetException.Message, Strings.EditLine, System.Windows.Forms.MessageBoxButtons.OK, SystemIcons.Error);
            }
            finally
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            return bReturn;
        }


        /// <summary>
        /// This function will return the email messages for the current configuration
        /// </summary>
        public TormeVex.EmailMessageGroup EmailMessagesNoDomain
        {
            get
            {
                DateTime dtAddFromLibraryDisplayedAndComparedPricing;

                EmailMessageGroup groupEmailMessages = new EmailMessageGroup();

                if (this.windowgroup != null)
                {
                    // One message list is made per mull window group, and the lists stay in the
                    // order GetMullWindowGroups returns them.
                    foreach (AMullWindowGroup myMullWindowGroup in this.windowgroup.GetMullWindowGroups(true))
                    {
                        // Bug #6604
                        EmailMessageList listEmailMessages = new EmailMessageList();

                        // Bug #6604
                        myMullWindowGroup.CommonDLL.CalcLimitations();

                        dtAddFromLibraryDisplayedAndComparedPricing = DateTime.Now;
                        myMullWindowGroup.CommonDLL.Pricing();
                        if (this.m_ConfigAppObject != null && this.m_ConfigAppObject.RecordPerformanceData && AddPerformanceDataStatic.AddPerformanceDataObject != null)
                        {
                            AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(dtAddFromLibraryDisplayedAndComparedPricing, DateTime.Now, TimedInfoOperation.PricingTime, true, ConfiguratorTypes.NotSet, Windowset.GetIdentifierForWindowSetList(myMullWindowGroup.CommonDLL.WindowSets), this.m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), myMullWindowGroup.DataAccess.CurrentBrandID);
                        }

                        // BUG#3992 
                        myMullWindowGroup.GenerateBOM();
                        myMullWindowGroup.CommonDLL.GenerateDescriptions();

                        foreach (object myEmailMessage in myMullWindowGroup.CommonDLL.EmailMessages)
                        {
                            listEmailMessages.Add(myEmailMessage);
                        }

                        foreach (object myEmailMessage in myMullWindowGroup.CommonDLL.LibraryObject.EmailMessages)
                        {
                            listEmailMessages.Add(myEmailMessage);
                        }

                        foreach (object myEmailMessage in myMullWindowGroup.WrappingDLL.EmailMessages)
                        {
                            listEmailMessages.Add(myEmailMessage);
                        }

                        //Need to Grab the LGE txnary processingwindow
                        foreach (object myEmailMessage in myMullWindowGroup.CommonDLL.Windows[0].GrilleEngine.EmailMessages)
                        {
                            listEmailMessages.Add(myEmailMessage);
                        }
                        foreach (AWindowset windowSet in myMullWindowGroup.CommonDLL.WindowSets)
                        {
                            foreach (object message in windowSet.EmailMessages)
                            {
                                listEmailMessages.Add(message);
                            }
                        }

                        foreach (AWindow currentWindow in myMullWindowGroup.Windows)
                        {
                            foreach (object myEmailMessage in currentWindow.EmailMessages)
                            {
                                listEmailMessages.Add(myEmailMessage);
                            }

                            if (currentWindow.Grilleapp != null)
                            {
                                foreach (object myEmailMessage in currentWindow.Grilleapp.EmailMessages)
                                {
                                    listEmailMessages.Add(myEmailMessage);
                                }
                            }
                            if (currentWindow.Grillepattern != null)
                            {
                                foreach (object myEmailMessage in currentWindow.Grillepattern.EmailMessages)
                                {
                                    listEmailMessages.Add(myEmailMessage);
                                }
                            }
                        }

                        groupEmailMessages.Add(listEmailMessages);
                    }
                }
                return groupEmailMessages;
            }
        }


        #endregion


        /// <summary>
        /// This function will generate the BOM for a unit config
        /// </summary>
        /// <param name="lom">line item master</param>
        /// <returns></returns>
        public virtual bool GenerateBOMForUnitConfig(ref clsLineItemMaster lom)
        {
            Convertor x = this.GetConvertor();
            // Geo compose setup is skipped, as in the other BOM-only conversions.
            AWindowGroup w = ConvertExistingLIMToWG(lom, false, TQWinAssessmentTypes.NotAnAssessment, true);
            x.GenerateBOMXml(w);
            //NOTE
            //This function was built for WAD500 SKU level calling, which only supports one line item instead of a quote.
            //Since Decgraphic always sets its CalledForUnitConfig CallType, This should be ok for now.
            //Maybe in the future Changes to WAD involving stockable units will require us to put in the new calltype.
            lom = this.ConvertWGToLIMForNewLine(lom, w, ConfigurationStatus.Unconfigured, false, false);

            return true;
        }

        /// <summary>
        /// This function will generate the BOM for a line
        /// </summary>
        /// <param name="lom">line item master</param>
        /// <returns></returns>
        public virtual bool GenerateBOM(ref clsLineItemMaster lom)
        {
            Convertor x = this.GetConvertor();

            // Check for log level verbose
            string s1 = "In configurator prior to bom generation and conversion to WG ";
            string s2 = "In configurator prior to bom generation (after ConvertLIMToWG) ";

            // The debug strings are always built, but IDs are appended and messages written only
            // when a verbose log caller is attached.
            if (this.CallerVerboseDebugLog != null)
            {
                s1 += lom.BuildLineItemNumberAndIDsDebugString();
            }

            AWindowGroup w = ConvertExistingLIMToWG(lom, false, TQWinAssessmentTypes.NotAnAssessment, true /*Skip geo compose setup*/);

            if (this.CallerVerboseDebugLog != null)
            {
                // The Order of the commpnents returned by MullionWindowGrou.GetMullWindowGroups() to what was passed in 
                // Is not guaranteed to be the same (even though it currently is)
                s2 += BuildWGIDsString(w);

                // Log Messages.
                WriteVerboseDebugMessage(s1);
                WriteVerboseDebugMessage(s2);
            }

            // Verbose log end

            x.GenerateBOMXml(w);

            // Verbose log Second part
            //bug #3102 configurator dishonors grid change, instead of trying to re-do the line with the updated information from the configurator, just sync up
            //with what already existed
            clsLineItemMaster oUpdatedLIM = this.ConvertWGToLIMForExistingLine(lom, w, false, false, false, false, false, false, false, InitialConfigurationMethods.Direct, true, null, false);

            string s3 = "In configurator post BOM generation prior to conversion back to LIM ";
            if (this.CallerVerboseDebugLog != null)
            {
                s3 += BuildWGIDsString(w);
            }


            if (this.CallerVerboseDebugLog != null)
            {
                string s4 = "In configurator post BOM generation post SYNC " + oUpdatedLIM.BuildLineItemNumberAndIDsDebugString();
                // Log Messages.
                WriteVerboseDebugMessage(s3);
                WriteVerboseDebugMessage(s4);
            }

            // Verbose log END

            lom = oUpdatedLIM;

            return true;
        }


        /// <summary>
        /// This function will translate a line item description
        /// </summary>
        /// <param name="paramsSerialization">params</param>
        /// <returns></returns>
        public virtual TormeVex.TranslatorReturnCodes TranslateLineItemDescription(ref string paramsSerialization)
        {
            CallConfiguratorTranslateLineItemDescriptionParams oParams = new CallConfiguratorTranslateLineItemDescriptionParams();
            oParams.LoadSerialization(paramsSerialization);

            TormeVex.TranslatorReturnCodes iReturnCode = this.TranslateLineItemDescription(oParams);
            paramsSerialization = oParams.GetSerialization();

            return iReturnCode;
        }

        /// <summary>
        /// This method will Translate the line item for the TranslateDescriptions method
        /// </summary>
        /// <param name="mainParams">contains items used in the translation.</param>
        /// <returns></returns>
        public TormeVex.TranslatorReturnCodes TranslateLineItemDescription(CallConfiguratorTranslateLineItemDescriptionParams mainParams)
        {
            TormeVex.TranslatorReturnCodes returnCode = CommonLibrary.TranslatorReturnCodes.ErrorChanginglanguage;

            try
            {              
                // A programming point that returns anything other than Success ends the
                // translation early with its own code and message. The conversion below is not
                // run.
                if (this.ProgrammingPoints != null && this.ApplicationObject != null)
                {
                    WeltaRia.ProgrammingPoints.ConfiguratorTranslateLineItemDescriptionSettings programminPoint = new WeltaRia.ProgrammingPoints.ConfiguratorTranslateLineItemDescriptionSettings(this.ApplicationObject, m_oQuote, mainParams.LineItemMaster);
                    programminPoint.TranslationCulture = mainParams.TranslationCulture;
                    programminPoint.ErrorMessage = string.Empty;
                    programminPoint.ParentWindowHandle = ParentWindowHandle;  // we need to be able to pass the window handle of the parent so messages get shown properly

                    if (this.oClientInfo != null)
                    {
                        programminPoint.ClientID = this.oClientInfo.ClientID;
                    }
                    else if (this.m_oQuote != null)
                    {
                        programminPoint.ClientID = this.m_oQuote.ClientID;
                    }

                    TormeVex.TranslatorReturnCodes programmingPointReturnCode = this.ProgrammingPoints.RunCustomLogicForConfiguratorTranslateLineItemDescription(programminPoint);

                    if (programmingPointReturnCode != CommonLibrary.TranslatorReturnCodes.Success)
                    {
                        mainParams.ErrorMessage = programminPoint.ErrorMessage;
                        return programmingPointReturnCode;
                    }
                }

                //Change DA language based on incoming setting
                ((IDataAccess)this.oDA).ReportsCulture = mainParams.TranslationCulture;

                mainParams.ErrorMessage = string.Empty;
                bool bIsAssessmentItem = mainParams.LineItemMaster.HasAssessmentWithoutConfiguration();
                // A normal line must belong to the current brand. Assessment items without
                // configuration skip the check because they load through their own brand's data
                // access.
                if (!bIsAssessmentItem && mainParams.LineItemMaster.BrandID != this.m_iCurrentBrandID)
                {
                    string sMessage = string.Format(Strings.TheCurrentBrand0DoesNotMatchTheBrandOfTheLineBeingUpdated1, this.m_iCurrentBrandID, mainParams.LineItemMaster.BrandID);
                    // A brand mismatch writes an error message but still returns
                    // ErrorChanginglanguage.
                    mainParams.ErrorMessage = this.GenerateErrorXML(sMessage, PKConversionErrorLevels.Error, sMessage);
                }
                else
                {
                    // since reportable changes are made to the configurator, the convertor also needs to do the same because the description is always rebuilt. Adding XML elements to the description.
                    this.ModfifyPkErrorXML(true);
                    Convertor convertor = this.GetConvertor();
                    IAppDataAccess dataAccess = this.oDA;
                    TQWinAssessmentTypes iAssessmentType = TQWinAssessmentTypes.NotAnAssessment;
                    if (bIsAssessmentItem)
                    {   //Need to use a matching DA to load appropriate assessment
                        // This assumes a data access exists for the assessment brand. A missing
                        // key throws, and the catch below turns it into fatal error XML.
                        dataAccess = m_dctDataAccess.All[mainParams.LineItemMaster.TouchQuote.AssessmentBrandID];
                        dataAccess.LoadBrandConfigurationFile();
                        iAssessmentType = TQWinAssessmentTypes.ExistingAssessment;
                    }
                    ConvertLIMToWGParams convertor2WGParams =
                        new ConvertLIMToWGParams
                            {
                                LoadAssessmentConfiguration = iAssessmentType,
                                DataAccess = (IDataAccess)dataAccess,
                                ScreensRequired = this.bScreensRequired,
                                Preferences = dataAccess.ParadigmPlusAppConfig.ApplyPrefsToLostAnswersOnUpdate ? this.m_lPreferences : null,
                                ParentConfiguratorType = this.ParentConfiguratorType,
                                UpdateTheWorld = true
                            };
                    AWindowGroup oWG = convertor.ConvertLIMToWG(mainParams.LineItemMaster, convertor2WGParams);
                    // PK update messages replace any earlier message, and they are kept even if
                    // the translation then fails.
                    mainParams.ErrorMessage = convertor2WGParams.PKUpdateMessages;

                    if (convertor.TranslateLineDescriptions(mainParams.LineItemMaster, oWG))
                    {
                        returnCode = TormeVex.TranslatorReturnCodes.Success;
                    }
                }
                
            }
            catch (Exception ex)
            {
                mainParams.ErrorMessage = this.GenerateFatalErrorXML(ex);
            }
            finally
            {
                try
                {
                    // The error XML flag is cleared on every path. A failure while clearing it is
                    // swallowed so the real return code and message are kept.
                    this.ModfifyPkErrorXML(false);
                }
                catch
                {
                    // ignore this error..
                }
            }

            return returnCode;
        }

        private string BuildWGIDsString(AWindowGroup winGroup)
        {
            StringBuilder builder = new StringBuilder("MullWindowGroupIDs (These correlate to LineItemIDs): " + Environment.NewLine);

            // A stack is used, so the output is depth-first with siblings in reverse order. For
            // groups A and B, where B has child C, the lines come out as B, C, A.
            Stack<AMullWindowGroup> subGroups = new Stack<AMullWindowGroup>();

            foreach (AMullWindowGroup mw in winGroup.mullWindowGroups)
            {
                subGroups.Push(mw);
            }

            while (subGroups.Count > 0)
            {
                AMullWindowGroup current = subGroups.Pop();
                builder.AppendLine("Number: " + current.LineNumber + ", UnitType: " +
                    current.CommonDLL.UnitType + ", ID: " + current.ID);

                foreach (AMullWindowGroup child in current.Children)
                {
                    subGroups.Push(child);
                }
            }

            return builder.ToString();
        }

        #endregion
    }
}
