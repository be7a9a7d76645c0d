using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

using ApplicationQuery.Broker.IPC;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using TormeVex.ABTesting;
using WeltaRia;
using WeltaRia.WebCommon;

namespace ZALDETIA.CallOldParadigm
{
	/// <summary>
	/// Abstracts configurator calls
	/// </summary>
	public partial class CallConfigurator : IDisposable
	{
        /// <summary>
        /// 
        /// </summary>
        /// <param name="param">The param.</param>
        /// <param name="KeepPrices">if set to <c>true</c> [keep prices].</param>
        /// <param name="KeepCustomerPrices">if set to <c>true</c> [keep customer prices].</param>
        /// <returns></returns>
        public bool ApplyGlobalChanges(GlobalChangesParameters param, bool KeepPrices, bool KeepCustomerPrices)
        {
            
            // The result fields on param are reset before validation, so an early return still
            // leaves WasSuccessful false and MadeAnyChanges false rather than values from an
            // earlier call.
            bool RetVal = false;
            var oLIM = param.LIM;
            param.MadeAnyChanges = false;
            param.WasSuccessful = true;
            param.Results = new GlobalChangesResultInfoList();
            //05956 - Remote Key - Update key in listbox. This message is displayed when a PK update is made to the lines after calling this to try and update them.
            param.PKUpdateMessages = string.Empty;

            AssessmentModes phoneReportMode = AssessmentModes.NotApplicable;
            if (param.ForAssessment)
            {
                phoneReportMode = AssessmentModes.Regular;
            }

            // With ForAssessment set, the line is validated in the Regular assessment mode;
            // otherwise the mode is NotApplicable.
            if (!ValidData(oLIM, phoneReportMode))
            {
                param.WasSuccessful = false;
                return false;
            }

            //If you are looking at/updating a line item from a price lock manufacturer, we want to keep the same price
            if (oLIM.HasManufacturerPriceLock())
            {
                KeepPrices = true;
                KeepCustomerPrices = true;
            }

            //Populate the version and class for the line we are looking at
            var gVersion = oLIM.ConfiguratorVersion;
            var gClass = oLIM.ConfiguratorClass;

            // When the line has no configurator version, an assessment call always falls back to
            // the quote's assessment version with the Standard class. A non-assessment call does
            // so only when the quote exists and has a non-empty assessment version; otherwise the
            // empty version is passed on as is.
            if (gVersion == Guid.Empty && param.ForAssessment)
            {
                //Use a version for PK Testing if this is null; 
                gVersion = oLIM.TouchQuote.AssessmentConfiguratorVersion;
                gClass = ConfiguratorClasses.Standard;
            }
            else if (gVersion == Guid.Empty && oLIM.TouchQuote != null && oLIM.TouchQuote.AssessmentConfiguratorVersion != Guid.Empty)
            {
                gVersion = oLIM.TouchQuote.AssessmentConfiguratorVersion;
                gClass = ConfiguratorClasses.Standard;
            }

            //Get the configurator version and class
            var oCS = ObtainConfiguratorStruct((oLDA ?? oDA).GetVersionInfo(gVersion, gClass), m_bUseLatestPK, gClass);
            var bDisplayWarning = param.DoUpdateLinesLogic && m_oAppConfig.DisplayWarningsOnPKUpdate;

            IConfiguratorNoDomain IConfigNoDomain;
            IConfigurator IConfig;
            AppDomain domain;

            RetrieveConfigurator(oCS, out IConfigNoDomain, out IConfig, out domain);
            // The snapshot is taken before the configurator runs, so AfterUpdateLineItemMaster can
            // compare the line with its state before the changes.
            var oBeforeLIM = new PreEditLineItemMaster(oLIM, KeepPrices, KeepCustomerPrices);

            try
            {
                int iBrandID = oLIM.BrandID;
                // A line with an assessment but no configuration is sent with brand -1 instead of
                // its own brand.
                if (oLIM.HasAssessmentWithoutConfiguration())
                {
                    iBrandID = -1;
                }
                // Only one of the two interfaces is filled by RetrieveConfigurator. The app-domain
                // interface works on the serialized line, which has to be loaded back into param
                // afterwards. The no-domain interface gets param itself and changes it in place.
                if (IConfig != null)
                {
                    // Changing the brand while editing is allowed only for a product change or an
                    // assessment.
                    IConfig.AllowChangeBrandOnEdit = (param.IsProductChange || param.ForAssessment);
                    SetupConfigurator(IConfig, oCS, GetQuoteClientID(), false, KeepPrices, KeepCustomerPrices, bDisplayWarning, oLIM.UnitConfigLastModified, iBrandID, oLIM.IsDealerQuoteLine, domain != null, null, oLIM, false);
                    string sLimXml = param.GetSerialization();
                    RetVal = IConfig.ApplyGlobalChanges(ref sLimXml);
                    param.LoadSerialization(sLimXml);
                }
                else
                {
                    IConfigNoDomain.AllowChangeBrandOnEdit = (param.IsProductChange || param.ForAssessment);
                    SetupConfigurator(IConfigNoDomain, oCS, GetQuoteClientID(), false, KeepPrices, KeepCustomerPrices, bDisplayWarning, oLIM.UnitConfigLastModified, iBrandID, oLIM.IsDealerQuoteLine, false, null, oLIM, false);
                    RetVal = IConfigNoDomain.ApplyGlobalChanges(param);

                }
                // re-populate the quote from teh confgiurator
                UpdateStateAfterConfigurator(IConfigNoDomain, IConfig, true);
            }
            finally
            {
                // Cleanup runs in finally, so the configurator and any app domain are released
                // even if a configurator call throws.
                CleanupIfNeeded(IConfigNoDomain, IConfig, domain);
            }

            // On success the line produced by the configurator becomes the current line. On
            // failure the original line is put back into param, so callers never see a
            // half-applied line.
            if (RetVal == true)
            {
                oLIM = param.LIM;
            }
            else
            {
                param.LIM = oLIM;
            }

            // The success flag passed here also needs a non-null line, so a successful call that
            // leaves param.LIM null is still treated as unsuccessful.
            AfterUpdateLineItemMaster(oLIM,
                                      oBeforeLIM,
                                      oLIM != null && RetVal,
                                      GetQuoteClientID(),
                                      KeepPrices,
                                      KeepCustomerPrices,
                                      false,
                                      true);


            return RetVal;
        }

        /// <summary>
        /// Returns the drawing containers for one drawing section of a line. The list is empty when
        /// the line fails validation.
        /// </summary>
        public ArrayList GetLIMDrawing(clsLineItemMaster oIM, int DrawingSection)
        {
            // HACK: this is technically a knowledge leak, but since the nature of the drawings is that we can only handle
            // ONE drawing section at a time, the calling code will keep iterating until its not there anymore, which is all the 
            // service lines check for anyway, this prevents a lot of extra overhead that is unnecessary.
            ArrayList al = new ArrayList();
            if (ValidData(oIM))
            {
                // to improve the performance of generating drawings we are removing the
                // service lines before calling the configurator, then restoring them
                // after we get the configurator data

                var removedSL = oIM.RemoveServiceLines();

                // The configurator is looked up from the line's own version and class, but it is
                // always loaded as the Standard class.
                ConfiguratorStruct oCS1 = ObtainConfiguratorStruct(
                                                                    (oLDA ?? oDA).GetVersionInfo(oIM.ConfiguratorVersion, oIM.ConfiguratorClass),
                                                                    m_bUseLatestPK,
                                                                    ConfiguratorClasses.Standard);
                AppDomain domain;

                IConfigurator iconfig;
                IConfiguratorNoDomain iconfignodomain;
                RetrieveConfigurator(oCS1, out iconfignodomain, out iconfig, out domain);

                try
                {
                    if (iconfig != null)
                    {
                        // Drawings are produced with no client (empty Guid), no price keeping, no
                        // preferences and no line item master. Only the line's modification date,
                        // brand and dealer flag are passed on.
                        SetupConfigurator(iconfig, oCS1, Guid.Empty, false, false, false, false, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine,
                                          domain != null, null, null, false);
                        al = iconfig.GetPrimeContainers(oIM.GetSerialization(), DrawingSection);
                    }
                    else
                    {
                        SetupConfigurator(iconfignodomain, oCS1, Guid.Empty, false, false, false, false, oIM.UnitConfigLastModified, oIM.BrandID, oIM.IsDealerQuoteLine,
                                          false, null, null, false);
                        al = iconfignodomain.GetPrimeContainers(oIM, DrawingSection);
                    }
                    UpdateStateAfterConfigurator(iconfignodomain, iconfig, false);
                }
                finally
                {
                    CleanupIfNeeded(iconfignodomain, iconfig, domain);
                }
                oIM.RestoreServiceLines(removedSL);
            }

            return al;
        }

        /// <summary>
        /// Builds drawing containers straight from a unit configuration string, using the
        /// configurator struct held by this instance instead of a line's version. A null or empty
        /// string returns an empty list without creating a configurator.
        /// </summary>
        public ArrayList GetLIMDrawing(string UnitConfiguration, int DrawingSection, int iBrandID)
        {
            var oPrimeContainers = new ArrayList();

            if (UnitConfiguration != null && UnitConfiguration.Length > 0)
            {
                ConfiguratorStruct oCS1 = ObtainConfiguratorStruct(
                                                                    oCS,
                                                                    m_bUseLatestPK,
                                                                    ConfiguratorClasses.Standard);
                var domain = (AppDomain)null;
                var config = RetrieveConfigurator(oCS1, ref domain);

                // DateTime.MinValue is used as the last-modified date and no client is passed,
                // because there is no line here.
                SetupConfigurator(config, oCS1, Guid.Empty, false, false, false, false, DateTime.MinValue, iBrandID, false, domain != null, null, null, false);

                oPrimeContainers = config.GetPrimeContainersFromUnitConfig(UnitConfiguration, DrawingSection);

                UpdateStateAfterConfigurator(config, false);
                // With configurator caching enabled, the configurator and its app domain are left
                // alive for reuse. Only when caching is off are they cleaned up here.
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(config, domain);
                }
            }

            return oPrimeContainers;
        }

        /// <summary>
        /// Please avoid using this function
        /// </summary>
        /// <param name="quote">by Ref</param>
        /// <param name="clientID">pass in empty guid if don't have</param>
        /// <returns></returns>
        public List<int> ValidateValueAddAndBranchLines(ref clsQuotation quote, Guid clientID)
        {
            AppDomain domain = null;

            string sActivationXml;
            IConfigurator config = null;
            List<int> removedValueAddBranchItemNumbers = new List<int>();

            var configStruct = ObtainConfiguratorStruct(
                                                        oCS,
                                                        m_bUseLatestPK,
                                                        ConfiguratorClasses.Standard);
            if (UseAppDomainInterface(configStruct))
            {
                // The configurator is created and set up only for the first line and then reused
                // for every later line. Brand, dealer flag and class set for later lines do not
                // reach a new setup.
                var bNeedsNewConfigurator = false;
                // go through each LIM
                foreach (clsLineItemMaster lim in quote)
                {
                    // Service lines are left out of the serialization sent to the configurator and
                    // restored on the same line after the call.
                    var removedSL = lim.RemoveServiceLines();
                    sActivationXml = null;
                    configStruct.ClassToLoad = lim.ConfiguratorClass;
                    if (!bNeedsNewConfigurator)
                    {
                        config = RetrieveConfigurator(configStruct, ref domain);
                        SetupConfigurator(config, configStruct, clientID, false, false, false, false, DateTime.MinValue, lim.BrandID, lim.IsDealerQuoteLine,
                                          domain != null, null, null, false);
                        bNeedsNewConfigurator = true;
                    }
                    sActivationXml = lim.GetSerialization();

                    // Only the removed item numbers are kept; the serialized line passed by ref is
                    // not loaded back into lim here.
                    removedValueAddBranchItemNumbers.AddRange(config.RemoveValueAddBranchList(ref sActivationXml));

                    lim.RestoreServiceLines(removedSL);
                }
                if (!ConfiguratorCachingEnabled)
                {
                    Cleanup(config, domain);
                }
                return removedValueAddBranchItemNumbers;
            }
            return null;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="lim">by Ref</param>
        /// <typeparam name="clientID">pass in empty guid if don't have</typeparam>
        /// <returns></returns>
        public List<int> ValidateValueAddAndBranchLines(ref clsLineItemMaster lim, Guid clientID)
        {
            AppDomain domain = null;

            string sActivationXml;
            IConfigurator config = null;
            List<int> removedValueAddBranchItemNumbers = new List<int>();

            var configStruct = ObtainConfiguratorStruct(
                                                        oCS,
                                                        m_bUseLatestPK,
                                                        ConfiguratorClasses.Standard);
            if (UseAppDomainInterface(configStruct))
            {
                // go through the LIM
              
                var removedSL = lim.RemoveServiceLines();
                sActivationXml = null;
                configStruct.ClassToLoad = lim.ConfiguratorClass;
                config = CreateConfigurator(configStruct, out domain);
                SetupConfigurator(config, configStruct, clientID, false, false, false, false, DateTime.MinValue, lim.BrandID, lim.IsDealerQuoteLine,
                                  domain != null, null, null, false);
                sActivationXml = lim.GetSerialization();
                removedValueAddBranchItemNumbers.AddRange(config.RemoveValueAddBranchList(ref sActivationXml));
                lim.RestoreServiceLines(removedSL);
                Cleanup(config, domain);

                return removedValueAddBranchItemNumbers;
            }
            return null;
        }

        #region Configurator helpers

        /// <summary>
        /// Serializes the icon into a memory stream and returns it as a Base64 string, so it can be
        /// passed to the configurator as text.
        /// </summary>
        private string ConvertIcon(Icon icon)
        {
            var ms = new System.IO.MemoryStream();
            icon.Save(ms);
            return Convert.ToBase64String(ms.ToArray());
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="VersionInfo"></param>
        /// <returns>If ture then use AppDomain Else false can not use AppDomain</returns>
        private bool UseAppDomainInterface(ConfiguratorStruct VersionInfo)
        {
            // The flag must start false, because UseAppDomain only ever sets it to true.
            bool GoNoAppDomainInterface = false;
            UseAppDomain((ConfiguratorTypes)VersionInfo.ConfiguratorType, VersionInfo.Version,
                           (IncrementalPKTypes)VersionInfo.IncrementalPKType, ref GoNoAppDomainInterface);
            return !GoNoAppDomainInterface;

        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="type"></param>
        /// <param name="VersionID"></param>
        /// <returns>True if yes to use AppDomain</returns>
        private bool UseAppDomain(ConfiguratorTypes type, Guid VersionID,
                                  IncrementalPKTypes IncrementalType, ref bool UseNoAppDomainInterface)
        {
            bool bReturn = true;
            bool BackUp = false;
            switch (type)
            {
                case ConfiguratorTypes.Braberen:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.BraberenWindow:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.QFab:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.Slidelite:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.ApolloStair:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.ZalranoWindowAndDoor:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.ZalranoWindowDealerQuote:
                case ConfiguratorTypes.ZalranoPatioDoor:
                case ConfiguratorTypes.ZalranoEntryDoor:
                case ConfiguratorTypes.ZalranoAres:
                case ConfiguratorTypes.ZalranoShowroom:
                case ConfiguratorTypes.ZalranoKitchenDoor:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.Brivatia:
                    {
                        bReturn = false;
                        break;
                    }
                case ConfiguratorTypes.WindowAndDoor:
                    {
                        // WindowAndDoor goes to the backup check for the version held in
                        // gWindowAndDoorNoAppDomain or for the AWX and AWS incremental PK types;
                        // every other WindowAndDoor version uses an app domain.
                        if ((VersionID == this.gWindowAndDoorNoAppDomain) || (IncrementalType == IncrementalPKTypes.AWX) || (IncrementalType == IncrementalPKTypes.AWS))
                        {
                            BackUp = true;
                        }
                        else
                        {
                            bReturn = true;
                        }
                        break;
                    }
                case ConfiguratorTypes.Custom:
                    {
                        BackUp = true;
                        break;
                    }
                default:
                    {

                        bReturn = true;

                        break;
                    }
            }

            // On the backup path the AlwaysUseAppDomain security right alone decides, and a null
            // user counts as not having it.
            if (BackUp == true)
            {
                bReturn = (oUser != null) && oUser.ValidateSecurity("AlwaysUseAppDomain");
                // Only WindowAndDoor reports the denial through the ref flag. A Custom
                // configurator that is denied just returns false.
                if ((bReturn == false) && (type == ConfiguratorTypes.WindowAndDoor))
                {
                    UseNoAppDomainInterface = true;
                }
            }

            return bReturn;
        }

		private void SetupConfigurator(IConfigurator IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices, bool PassPreferences, DateTime LastModified, int iBrandID, bool IsDealerQuoteLine, bool InAppDomain, int? PKVendorID = null, clsLineItemMaster lineItemMaster = null, bool runNomenclaturePKTest = false)
		{
            // Forwards with no image overlay repository, brand list, client info, PK vendor list
            // or vendor-client mapping, so those are loaded inside the full overload where needed.
            this.SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID, IsDealerQuoteLine, InAppDomain, PKVendorID, lineItemMaster, runNomenclaturePKTest, false, null, null, null, null);
        }

        private void SetupConfigurator(IConfigurator IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices, bool PassPreferences, string PKOverridePath, DateTime LastModified, int iBrandID, 
            bool IsDealerQuoteLine, bool InAppDomain, int? PKVendorID, clsLineItemMaster lineItemMaster, bool runNomenclaturePKTest = false, bool loadImageOverlayRepository = false, bool allowAddPartsInXml = false)
        {
            IConfig.AllowAddPartsInXml = allowAddPartsInXml;
            // PKOverridePath is not passed on to the full overload.
            this.SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID, IsDealerQuoteLine, InAppDomain, PKVendorID, lineItemMaster, runNomenclaturePKTest, loadImageOverlayRepository, null, null, null, null);
        }

        /// <summary>
        /// Pushes every setting onto the configurator and calls Initialize as the last step. Every
        /// property, including client, discount and filter data, has to be set before Initialize
        /// runs.
        /// </summary>
        private void SetupConfigurator(IConfigurator IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices, bool PassPreferences, DateTime LastModified, int iBrandID, 
            bool IsDealerQuoteLine, bool InAppDomain, int? PKVendorID, clsLineItemMaster lineItemMaster, bool runNomenclaturePKTest, bool loadImageOverlayRepository, 
            CPBrandList availableBrands, ClientInformationPassedToConfigurator clientInfoForConfigurator, PKVendorList activePKVendors, Dictionary<int, Guid> pkVendorClientMapping)
        {
            DateTime dtDiscountEffDate;
            Dictionary<string, AppliedPromotionList> appliedPromoInfo = new Dictionary<string, AppliedPromotionList>();

            IConfig.DataAccessMode = DataAccessMode;
            IConfig.KeepOverRidePricing = KeepPrices;
            IConfig.KeepOverriddenCustomerPricing = KeepCustomerPrices;
            IConfig.SpecialOrderUnit = SpecialOrder;
            IConfig.LastModified = LastModified;
            IConfig.IsDealerQuoteLine = IsDealerQuoteLine;
			IConfig.WebContext = this.WebContext;
            IConfig.UpdateAssessmentBasedOnConfiguration = UpdateAssessmentBasedOnConfiguration;
			
            if (icon != null)
                IConfig.AppIconImage = ConvertIcon(icon);
            // The extension data is set only when programming points, application object and quote
            // are all present. The configurator gets a clone of the quote, not the quote itself.
            if (m_oProgrammingPoints != null && m_oAppObj != null && m_oQuote != null)
            {
                IConfiguratorNoDomainExtentions IConfigExt = IConfig as IConfiguratorNoDomainExtentions;
                if (IConfigExt != null)
                {
                    IConfigExt.ProgrammingPoints = m_oProgrammingPoints;
                    IConfigExt.ApplicationObject = m_oAppObj;
                    IConfigExt.Quote = m_oQuote.SmartClone(false, false);
                }
            }


            IABTestConsumerInAppDomain abTestConsumer = IConfig as IABTestConsumerInAppDomain;
            // AB test data is passed only when the configurator supports it and a quote exists.
            // The definitions and the broker additionally need the application object.
            if (abTestConsumer!=null && m_oQuote != null)
            {
                // put the test codes into the configurator
                abTestConsumer.SetEvaluatedABTestCodes(m_oQuote.TestCodes.GetBinarySerialization());

                // if we need to, copy the AB Test definitions into the configurator.
                // the configurator itself may need these definitions, however, the absence
                // of said definitions will go into some dead code to access a broker if the
                // configurator finds a reportable AB test code and the appropriate
                // REDUCE//X8 Hybrid files don't yet exist
                if (m_oAppObj != null)
                {
                    abTestConsumer.SetABTestDefinitions(
                        m_oAppObj.GetABTestDefinitions().GetBinarySerialization());

                    //start the QueryBroker (braberen, etc) connection if connection hasn't already been started
                    if (m_oAppDomainQueryBroker == null)
                    {
                        m_oAppDomainQueryBroker = new QueryBrokerServer(new ApplicationQuery.Broker.CachingBraberenQueryBroker(m_oAppObj, m_oQuote, m_oProgrammingPoints), m_oQuote.QuotationID);
                    }

                    abTestConsumer.SetBroker(m_oQuote.QuotationID);
                }
            }

            IConfig.ManufacturerMeasurementType = Convert.ToInt32(BackEndType);
            IConfig.UserMeasurementType = Convert.ToInt32(UserType);
			IConfig.FractionTolerance = Convert.ToInt32(FractionTolerance);
			
            // The local data access is preferred over the general one when both exist.
            if (oLDA != null)
            {
			    SetupBrandPKVersionsAndDLLList(IConfig, null, versioninfo, gClientID,
											   iBrandID, this.oLDA, this.m_oAppObj, this.m_bRespectBrandVersionFilteringRule, this.m_oConfiguratorsToVersions);
            }
            else
            {
                SetupBrandPKVersionsAndDLLList(IConfig, null, versioninfo, gClientID,
											   iBrandID, this.oDA, this.m_oAppObj, this.m_bRespectBrandVersionFilteringRule, this.m_oConfiguratorsToVersions);
            }



            IConfig.CompiledPKDLLType = versioninfo.CompiledPKDLLType;
            IConfig.ConfiguratorType = Convert.ToInt32(versioninfo.ConfiguratorType);
            IConfig.CurrentVersion = versioninfo.Version;
            IConfig.CurrentVersionNumber = versioninfo.VersionNumber;
            IConfig.ConfiguratorID = versioninfo.ConfiguratorID;
            IConfig.PrivatePath = versioninfo.WorkingPath;

            IConfig.EnableTranslator = this.m_bEnableTranslator;

            IConfig.ParentWindowHandle = this.ParentWindowHandle;


            // The configurator sets preferences on its data access object only when this instance
            // is not passing user preferences itself.
            IConfig.SetPreferencesOnDataAccessObject = (this.PassingUserPreferences == false);

            var basePath = string.Empty;
            var opPath = string.Empty;
            var washingtonPath = false;
            var useUNCPath = false;
            GetPaths(versioninfo, out basePath, out opPath, out washingtonPath, out useUNCPath);
            IConfig.OperatingPath = opPath;
            // The PK path is the same as the operating path.
            IConfig.PKPath = opPath;

            IConfig.CurrentBrandID = iBrandID;
            IConfig.DebugMode = DebugMode;

            //05990 custom pk testing forcing
            IConfig.PKVersionNumber = GetPKVersionNumber(versioninfo);

            //10215: PKL Translation project
            IConfig.LocalDataAccessType = (WeltaRia.LocalDataAccessTypes)this.oCS.LocalDataAccessType;

            IConfig.ScreensRequired = this.bScreensRequired;

            IConfig.EffectiveDate = this.dtEffectiveDate;
            IConfig.MarkupDate = this.m_dtMarkupDate;

            if (m_oQuote != null)
            {
                IConfig.NextMinorLineNumber = m_oQuote.NextLineItemNumber;
                IConfig.PricingVersion = (PricingVersions)m_oQuote.GetSpecialHeaderDataInt("PricingVersion");
                IConfig.TestMode = m_oQuote.GetSpecialHeaderDataBool("TestMode");
                IConfig.QuoteSerialized = m_oQuote.GetSerialization(false);    //non-smart
                IConfig.Token = m_oQuote.Token;
                IConfig.BrandsAllowed = m_oQuote.BrandsAllowed;
                //Only the CallConfigurator knows how to call the programming point with the correct parameters
                if (m_oProgrammingPoints != null)
                {
                    // The discount effective date comes from the programming point when one
                    // exists, otherwise from the quote. The brand list and promotion information
                    // are then built for this line, or for an empty Guid when no line is given.
                    dtDiscountEffDate = m_oProgrammingPoints.GetDiscountEffectiveDate(new ParadigmPlus.ProgrammingPoints.GetDiscountEffectiveDateParams(m_oAppObj, m_oQuote));
                }
                else
                {
                    dtDiscountEffDate = m_oQuote.GetDiscountEffectiveDate();
                }

                if (availableBrands == null)
                {
                    availableBrands = this.oDA.GetAllBrands(false);
                }
                //DevTrack: 11885:  Modified the below to call a new method of clsQuotations that will only return a dictionary of eligible and
                //                  uneligible promotions for the passed in lim.
                //                  also modofied the IConfiguratorNoDomain and wsmcConfigurator to accept the new variable
                appliedPromoInfo = m_oQuote.BuildTotalPromotionInformationForConfigurator(availableBrands, lineItemMaster != null ? lineItemMaster.LineItemMasterID : Guid.Empty);
            }
            else
            {
                // Without a quote, today's date is used as the discount date and the instance's
                // pricing version is used.
                dtDiscountEffDate = DateTime.Today;  //This could be inaccurate to the quote
                IConfig.PricingVersion = m_ePricingVersion;
                // Brands are restricted only when local data access and a user exist, the check is
                // not skipped, and the user lacks all-brand access. Otherwise BrandsAllowed is
                // left unset.
                if (oLDA != null && oUser != null && this.SkipUserBrandAccessChecks == false)
                {
                    // if a dealer, allow access to the brands it is assigned to
                    bool bUserHasAllBrandAccess;
                    List<int> lstBrandsAllowed;
                    oLDA.GetUserBrandAccess(oUser.UserID, out bUserHasAllBrandAccess, out lstBrandsAllowed);
                    if (bUserHasAllBrandAccess == false)
                    {
                        IConfig.BrandsAllowed = lstBrandsAllowed;
                    }
                }
                // otherwise - screw it - let them create anything?
            }

            if (oUser != null)
            {
                IConfig.UserXML = oUser.ConfiguratorSecurityXML;
                IConfig.UserObj = oUser.GetSerialization();
                // DP ratings are calculated only when the user's preference is on and the user
                // also holds the CalculateDPRatings right.
                IConfig.CalculateDPRatings = oUser.ApplicationPreferences.CalculateDPRatings && oUser.ValidateSecurity("CalculateDPRatings");
            }
			
            // Send the Application Configuration in.
            if (m_oAppConfig != null)
            {
                IConfig.AppConfig = m_oAppConfig.GetSerialization();
            }

            // Application Object
            if (m_oAppObj != null)
            {
                // Parts of the application object are left out of its serialization depending on
                // whether an app configuration and a user are present.
                IConfig.ApplicationObjectSerialized = m_oAppObj.GetSerialization(m_oAppConfig == null, oUser == null);
            }
            
            /*  get client and promotion info for configurator need to do it with provided quote and line if possible
                this handles when offline
                this ensures the configurator gets all setup with all programming points the call provides
                KeepPrices used to be included as a factor in determining whether we need to get a "pristine" version of the discounts and promotions, but in reality, by the time we are getting that
                far along, the system is in the "keepprices" state by having set MP price back to original. It doesn't hurt anything to use a pristine version in either case if the funciton passes "keep prices"
                as false, the system saves a lot of effort and extra calls in the most commonplace scenarios
            */

            #region Client and promotion info
                        if (gClientID != Guid.Empty)
                        {
                            // new to version 1.0.0 16900: check for PK Vendor
                            if (PKVendorID != null && PKVendorID > 0)
                            {
                                PKVendor pkVendor;
								IDataAccess.IDataAccess remoteClientDBDataAccess;
                                this.GetPKVendorClientDBDataAccess((int)PKVendorID, out pkVendor, out remoteClientDBDataAccess);
                                if (pkVendor != null && remoteClientDBDataAccess != null)
                                {
                                    ClientInformationPassedToConfigurator clientInfoForConfiguratorFromApi = remoteClientDBDataAccess.GetClientInformationPassedToConfigurator(gClientID, Guid.Empty, false, dtDiscountEffDate.Date,
                                                                                         false, new List<int> { });

                                    // With programming points, the vendor's discounts go through
                                    // the custom-discount programming point before being sent;
                                    // without them they are sent unchanged.
                                    if (this.m_oProgrammingPoints != null)
                                    {
                                        IConfig.SetPKVendorConfiguratorData(
                                        pkVendor.BackendName,
                                        new ConfiguratorInfoByPKVendor(
                                            clientInfoForConfiguratorFromApi.ClientInfo,
                                            this.m_oProgrammingPoints.GetCustomDiscounts(
                                                new ParadigmPlus.ProgrammingPoints.GetCustomDiscountsParameters(
                                                    this.m_oQuote,
                                                    this.m_oAppObj,
                                                    this.oUser,
                                                    clientInfoForConfiguratorFromApi.Discounts,
                                                    dtDiscountEffDate.Date
                                                )
                                            ).Discounts,
                                            clientInfoForConfiguratorFromApi.Promotions,
                                            null).GetSerialization());

                                    } else {
                                                IConfig.SetPKVendorConfiguratorData(
                                                    pkVendor.BackendName,
                                                    new ConfiguratorInfoByPKVendor(
                                                        clientInfoForConfiguratorFromApi.ClientInfo,
                                                        clientInfoForConfiguratorFromApi.Discounts,
                                                        clientInfoForConfiguratorFromApi.Promotions,
                                                        null).GetSerialization());
                                    }
                                }
                            }
                            else
                            {
                                // "setup multiple brand software or offline" multiple clients/configurators/PKs or provide everything configurator needs from client.
                                if (availableBrands == null)
                                {
                                    availableBrands = this.oDA.GetAllBrands(false);
                                }
                                // The brand is null when there is no line or when the line's brand
                                // is not in the available brands.
                                CPBrand brand = lineItemMaster != null ? availableBrands.Find(cpb => cpb.BrandID == lineItemMaster.BrandID) : null;
                                bool runConfiguratorAfterClientInfoSave = (m_oAppConfig != null ? m_oAppConfig.RunConfiguratorAfterShippingChanges : false);

                                SetupConfiguratorClientInfo(ref clientInfoForConfigurator, gClientID, m_gClientShipID, runConfiguratorAfterClientInfoSave, this.m_oAppObj, this.oDA, this.m_oProgrammingPoints, this.oUser,
                                                                 this.m_oQuote, appliedPromoInfo, dtDiscountEffDate, lineItemMaster, brand, IConfig, true);

                                // clientinfoforconfiguratortype ClientInfo
                                // Discounts
                                UpdateClientInfoForConfiguratorFromQuoteCallParadigm(clientInfoForConfigurator, this.oShippingInfo, this.sContactName, this.sContactID, this.alAdditionalDiscounts);
                                ClientInfo oClientInfo = clientInfoForConfigurator.ClientInfo;

                                IConfig.ClientInfo = oClientInfo.GetSerialization();
                                IConfig.AvailablePromotions = clientInfoForConfigurator.Promotions.GetSerialization();
                                IConfig.AvailableDiscounts = clientInfoForConfigurator.Discounts.GetSerialization();
                                IConfig.WarrantiesAvailableSerialized = clientInfoForConfigurator.Warranties.GetSerialization();

                                // Work Package 15108 centralized product filtering
                                if (this.OverrideCPFRs != null)
                                {
                                    IConfig.CentralizedProductFilterRules = this.OverrideCPFRs.GetSerialization();
                                }
                                else if (this.oLDA != null)
                                {
                                    // we used to request only items 'in effect', but now the fitlering rules for unit config/pick list includes checking Screens Enabled
                                    if (m_bReadOnly && lineItemMaster != null)
                                    {
                                        //This is a request for a specific version of the filtering results. When a quote doesn't "have" a set of results we don't request those.
                                        if (lineItemMaster.CentralizedProductFilterRuleVersion > 0)
                                        {
                                            IConfig.CentralizedProductFilterRules = this.oLDA.LoadCentralizedProductFilterSets(clientInfoForConfigurator.ClientInfo.ClientID,
                                                clientInfoForConfigurator.ClientInfo.Groupings,
                                                lineItemMaster.CentralizedProductFilterRuleVersion).GetSerialization();
                                        }                                        
                                    }
                                    else
                                    {
                                        // This loads the current set of results rather than syncing the PKs.
                                        IConfig.CentralizedProductFilterRules = this.oLDA.LoadCentralizedProductFilterSets(clientInfoForConfigurator.ClientInfo.ClientID,
                                            clientInfoForConfigurator.ClientInfo.Groupings).GetSerialization();
                                    }
                                }
                                else if (this.m_oAppObj != null && this.m_oAppObj.RemoteDataAccessSQL != null)
                                {
                                    // Currently the filtering project work package set expect to only work on the Paradigm client, 
                                    // so brandID is only used here as a precautionary measure
                                    IConfig.CentralizedProductFilterRules = m_oAppObj.RemoteDataAccessSQL.LoadCentralizedProductFilterSets(clientInfoForConfigurator.ClientInfo.ClientID,
                                        clientInfoForConfigurator.ClientInfo.Groupings, iBrandID).GetSerialization();
                                }

                                SetupConfiguratorPKVendorClientInfo(activePKVendors, pkVendorClientMapping, gClientID, m_gClientShipID, this.m_oAppObj, this.oDA, this.m_oProgrammingPoints, this.oUser,
                                                                    this.m_oQuote, appliedPromoInfo, dtDiscountEffDate, lineItemMaster, brand, IConfig, true);
                            }
                        }
                    #endregion

            IConfig.RunNomenclaturePKTest = runNomenclaturePKTest;
            
            // The overlay repository is loaded and sent only when requested and an application
            // object exists.
            if ((loadImageOverlayRepository) && (this.m_oAppObj != null))
            {
                LoadProdNodeImageOverlayRepository(this.m_oAppObj);
                IConfig.ProdNodeImageOverlayRepositorySerialized = ProdNodeImageOverlayRepository.Instance.GetSerialization();
            }

			// 15661 : These changes can be thrown by a client side cached configurator so pass it along
            if (this.UserConfigurationChanges != null)
                IConfig.UserConfigurationChangesSerialized = this.UserConfigurationChanges.GetSerialization();

            // Preferences are passed only when they exist and the caller asked for them; otherwise
            // Initialize gets null.
            if (alPreferences == null || PassPreferences == false)
            {
                IConfig.Initialize(null);
            }
            else
            {
                IConfig.Initialize(alPreferences.GetSerialization());
            }

            // Track version usage stats
            this.UpdatePKLastAccessed(versioninfo.Version, IConfig.OperatingPath, versioninfo.PKVersion);
        }

        /// <summary>
        /// an override of the above function, accepts an "IconfiguratorNoDomain" argument as the first argument
        /// this override is used because, while the two interfaces look isomorphic, in actuality the objects that
        /// they inherit are different. IconfiguratorNoDomain is an extension of MarshalByRefObject, while IConfigurator
        /// is an extension of Icloneable.
        /// 
        /// In order to have the same function body operate on both there are boxing/unboxing issues. So we create 
        /// this overide that has an argument that straight up type casts to Iconfigurator
        /// </summary>
        /// <param name="IConfig"></param>
        /// <param name="versioninfo"></param>
        /// <param name="gClientID"></param>
        /// <param name="SpecialOrder"></param>
        /// <param name="KeepPrices"></param>
        /// <param name="KeepCustomerPrices"></param>
        /// <param name="PassPreferences"></param>
        /// <param name="LastModified"></param>
        /// <param name="iBrandID"></param>
        /// <param name="IsDealerQuoteLine"></param>
        /// <param name="forCaching">Is this for a cached configurator parent window.</param>
        /// <param name="PKVendorID"></param>
        /// <param name="lineItemMaster"></param>
        private void SetupConfigurator(IConfiguratorNoDomain IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices, bool PassPreferences, DateTime LastModified, int iBrandID, bool IsDealerQuoteLine, 
            bool forCaching, int? PKVendorID = null, clsLineItemMaster lineItemMaster = null, bool runNomenclaturePKTest = false)
        {
            // Forwards with loadImageOverlayRepository set to false.
            this.SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID, IsDealerQuoteLine, forCaching, PKVendorID, lineItemMaster, runNomenclaturePKTest, false);
        }


        private void SetupConfigurator(IConfiguratorNoDomain IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices, bool PassPreferences, DateTime LastModified, int iBrandID, 
            bool IsDealerQuoteLine, bool forCaching, int? PKVendorID, clsLineItemMaster lineItemMaster, bool runNomenclaturePKTest, bool loadImageOverlayRepository)
        {
            // Forwards with no brand list, client info, PK vendor list or vendor-client mapping.
            this.SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID, IsDealerQuoteLine, forCaching, PKVendorID, lineItemMaster, runNomenclaturePKTest, loadImageOverlayRepository, null, null, null, null);
        }


        #endregion

    }
}
