/*
 * Runs configurator operations on line item masters and hands the results back. Each public
 * operation follows the same order of calls: ObtainConfiguratorStruct builds a key from the stored
 * ConfiguratorStruct, the UseLatestPK flag and a configurator class; RetrieveConfigurator supplies
 * an IConfigurator, an IConfiguratorNoDomain and an AppDomain; SetupConfigurator prepares
 * whichever configurator is used; the operation runs; and CleanupIfNeeded releases it in a finally
 * block. When an IConfigurator is returned, line items and results cross as serialized strings and
 * are loaded back into new objects. Otherwise the IConfiguratorNoDomain receives and returns the
 * objects directly. The constructors copy user, quote and application configuration settings into
 * fields that stay fixed for the instance unless a public property changes them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Linq;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallParadigmResources;
using TormeVex;
using TormeVex.Attributes;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ConfiguratorAndEditor;
using TormeVex.NameValue;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.User;

namespace ZALDETIA.CallOldParadigm
{
    #region Class CallConfigurator

    /// <summary>
    /// 	A class so you can call from the old paradigm and know you're doing it right
    /// </summary>
    public partial class CallConfigurator : IDisposable
    {
        /// <summary>
        /// Text shown by DisplayRemoteWarning, and only when the user holds the remote-run right
        /// and DataAccessMode is still Remote.
        /// </summary>
        private const string MSG_REMOTE_WARNING = "You are set up to run configurators in remote mode. " +
            "This can cause the application to run more slowly.  If application " +
            "performance becomes a problem, contact your system administrator.";

        private ConfiguratorStruct oCS;
        private IDataAccess.IDataAccess oDA;
        private Icon icon;
        private clsUser oUser;
        /// <summary>
        /// Comes from the application configuration when one is supplied; otherwise it keeps the
        /// United_States_Inches default set in the private constructor.
        /// </summary>
        private ManufacturerMeasurementTypes BackEndType;
        /// <summary>
        /// Taken from the user's application preferences; when no user is passed to the main
        /// constructor it copies BackEndType, so both end up the same value.
        /// </summary>
        private ManufacturerMeasurementTypes UserType;
        private MeasurementTypesFractionTolerance FractionTolerance;
        private string AppName;
        private string sContactName;
        private string sContactID;
        private bool bScreensRequired;
        /// <summary>
        /// Set from the VersionIDNoAppDomain value passed to the main constructor, and Guid.Empty
        /// otherwise; it is public and can be reassigned from outside at any time.
        /// </summary>
        public Guid gWindowAndDoorNoAppDomain;
        private DateTime dtEffectiveDate;
        /// <summary>
        /// The private constructor assigns today's date again, so this initializer and that
        /// assignment give the same result.
        /// </summary>
        private DateTime m_dtMarkupDate = DateTime.Today;
        private PricingVersions m_ePricingVersion = PricingVersions.Undefined;
        private clsDataAccess oLDA;
        private clsPreferencesList alPreferences;
        /// <summary>
        /// Both this and alPreferences are read from the quote in the main constructor; they stay
        /// null when no quote is given.
        /// </summary>
        private clsNamefValueList alAdditionalDiscounts;
        private ClientShippingInfo oShippingInfo;
        /// <summary>
        /// Filled through GetQuoteClientShippingID only when a quote is supplied, and Guid.Empty
        /// otherwise.
        /// </summary>
        private Guid m_gClientShipID;
        private clsQuotation m_oQuote;
        private clsApplicationConfiguration m_oAppConfig;
        private clsApplicationObject m_oAppObj;
        private AProgrammingPoints m_oProgrammingPoints;
        private string sPerformanceData = null;
        private bool m_bReadOnly = false;
        /// <summary>
        /// Assigned only when a user is supplied; with no user it stays null, as the comment in the
        /// main constructor explains.
        /// </summary>
        private Hashtable m_oConfiguratorsToVersions;
        /// <summary>
        /// Decides which key ObtainConfiguratorStruct builds in every operation below. It starts
        /// from the application configuration and is then forced off for service-order child quotes
        /// under certain settings.
        /// </summary>
        private bool m_bUseLatestPK = false;
        private bool m_bRespectBrandVersionFilteringRule = true;
        private bool m_bEnableTranslator = false;
        /// <summary>
        /// This flag and m_bCacheConfiguratorSet together make the caching choice a one-time
        /// setting; both start false.
        /// </summary>
        private bool m_bConfiguratorCachingEnabled;
        private bool m_bCacheConfiguratorSet;
        private ApplicationQuery.Broker.IPC.QueryBrokerServer m_oAppDomainQueryBroker;
        public IAssessmentConfiguratorController AssessmentConfiguratorController { get; set; }
        public bool UpdateAssessmentBasedOnConfiguration { get; set; }

        #region Constructors
        /// <summary>
        /// Chains to the overload that also takes programming points, passing null for them, so
        /// ProgrammingPoints stays null.
        /// </summary>
        public CallConfigurator(
            ConfiguratorStruct oCS,
            clsApplicationObject AO,
            clsQuotation Quote,
            Hashtable ConfiguratorsToVersions)
            : this(oCS, AO, null, Quote, ConfiguratorsToVersions)
        { }


        /// <summary>
        /// The chained constructor runs first using the user, data access, configuration and
        /// version values from the application object. The local data access, the application
        /// object and the programming points are stored only after it has finished.
        /// </summary>
        public CallConfigurator(
            ConfiguratorStruct oCS,
            clsApplicationObject AO,
            AProgrammingPoints PP,
            clsQuotation Quote,
            Hashtable ConfiguratorsToVersions)
            :
            this(oCS, AO.User, AO.DataAccess, AO.AppConfig, AO.VersionIDNoAppDomain, Quote, ConfiguratorsToVersions)
        {
            // Only constructors that receive an application object set this; the other
            // constructors leave it null.
            oLDA = AO.LocalDataAccess;
            m_oAppObj = AO;
            ProgrammingPoints = PP;
        }

        public CallConfigurator(
            ConfiguratorStruct oCS,
            clsApplicationObject AO,
            AProgrammingPoints PP,
            clsQuotation Quote,
            Hashtable ConfiguratorsToVersions,
            string touchQuoteParametersSerialized)
            : this(oCS, AO, PP, Quote, ConfiguratorsToVersions)
        {
            // Replaces the empty-string default set by the field initializer; the other
            // constructors leave it empty.
            m_sTouchQuoteParametersSerialized = touchQuoteParametersSerialized;
        }


        /// <summary>
        /// Main constructor; the others either chain into it or mirror part of it. The private
        /// constructor runs first and resets every field to its default, so anything skipped here
        /// because of a null configuration, user or quote keeps that default.
        /// </summary>
        public CallConfigurator(
            ConfiguratorStruct oCS,
            clsUser User,
            IDataAccess.IDataAccess oDA,
            clsApplicationConfiguration AppConfig,
            Guid VersionIDNoAppDomain,
            clsQuotation Quote,
            Hashtable ConfiguratorsToVersions)
            : this()
        {
            this.oCS = oCS;
            this.oDA = oDA;
            this.gWindowAndDoorNoAppDomain = VersionIDNoAppDomain;

            m_oAppConfig = AppConfig;
            // Without a configuration object, the icon, back-end type and application name keep
            // their defaults, and m_bUseLatestPK stays false.
            if (m_oAppConfig != null)
            {
                icon = AppConfig.ApplicationIconActual;
                BackEndType = AppConfig.BackendType;
                AppName = AppConfig.ApplicationName;
                m_bUseLatestPK = AppConfig.ForceUpdatePKUponLIModification;
                // Using the latest key is turned off again for a service-order child quote when
                // either of two settings is on. For example, ForceUpdatePKUponLIModification true
                // with EditServiceLinesWithOriginalPK true on a service order ends with
                // m_bUseLatestPK false, while the same settings on a non-service quote keep it
                // true.
                if (m_bUseLatestPK && Quote != null)
                {
                    // [#38344 - If service order then update pricing data to the latest either if implicit modification flag is ON or
                    // if explicit modification flag is OFF. ]
                    if (Quote.ChildType == ChildQuoteTypes.ServiceOrder
                        && (AppConfig.EditServiceLinesWithOriginalPK || AppConfig.ServiceOrdersSkipPKUpdate))
                        m_bUseLatestPK = false;
                }
            }

            this.oUser = User;
            if (oUser != null)
            {
                UserType = oUser.ApplicationPreferences.UserType;
                // The preference value is cast straight to the enum, so a stored number outside
                // the enum's defined members is kept as an undefined value rather than rejected.
                FractionTolerance = (MeasurementTypesFractionTolerance)oUser.ApplicationPreferences.FractionTolerancePref;
                HasRunConfiguratorRemoteSecurity = oUser.ValidateSecurity("RunConfiguratorRemote");
                // The security check alone chooses the mode: holding RunConfiguratorRemote means
                // Remote, and lacking it means Local. The public DataAccessMode setter can still
                // change the result afterward.
                DataAccessMode = (HasRunConfiguratorRemoteSecurity ? ConfiguratorDataAccessModes.Remote : ConfiguratorDataAccessModes.Local);
                m_oConfiguratorsToVersions = ConfiguratorsToVersions;
            }
            else
            {
                // With no user the measurement type falls back to the back-end type, which is
                // itself the default when no configuration was given either.
                UserType = BackEndType;
                // not setting DataAccessMode and m_oConfiguratorsToVersions, which are only needed for group quotes, as getting the proper assembly and version.  Local server side processing doesn't need them.
            }
            // Always cleared to None here; the property can only be set from outside, because its
            // getter is private.
            WebContext = WebConfiguratorContext.None;
            m_oQuote = Quote;

            // All quote-derived values are read once at construction, so later edits to the quote
            // do not reach these fields. Preferences and EffectiveDate can still be replaced
            // through their public properties.
            if (Quote != null)
            {
                alPreferences = Quote.ConfiguratorPreferences;
                alAdditionalDiscounts = Quote.AdditionalDiscounts;
                oShippingInfo = Quote.ShippingInfo;
                sContactName = Quote.clientinfo.ShipName;
                sContactID = Quote.clientinfo.IntegrationID;
                // Read from the quote's special header under the key "EffectiveDate"; what comes
                // back when the header is absent depends on GetSpecialHeaderDataDate.
                dtEffectiveDate = Quote.GetSpecialHeaderDataDate("EffectiveDate");
                bScreensRequired = Quote.GetSpecialHeaderDataBool("ScreensRequired");
                m_gClientShipID = GetQuoteClientShippingID(Quote);
            }
        }

        /// <summary>
        /// Minimal constructor: there is no application configuration or quote, so every setting
        /// other than the three passed in keeps its private-constructor default, including Local
        /// data access and a false UseLatestPK.
        /// </summary>
        public CallConfigurator(
            ConfiguratorStruct oCS,
            IDataAccess.IDataAccess oDA,
            String AppName)
            : this()
        {
            this.oCS = oCS;
            this.oDA = oDA;
            this.AppName = AppName;
            // A new empty user is created instead of leaving the field null as the private
            // constructor does; UserType and the remote-run right are not derived from it here.
            this.oUser = new clsUser();
            ParentWindowHandle = IntPtr.Zero;
        }

        private string m_sTouchQuoteParametersSerialized = string.Empty;

        /// <summary>
        /// Shared starting point for the public constructors. It assigns defaults to every field,
        /// repeating the values that the field initializers have already set.
        /// </summary>
        private CallConfigurator()
        {
            sPerformanceData = null;
            m_dtMarkupDate = DateTime.Today;
            m_ePricingVersion = PricingVersions.Undefined;
            m_bReadOnly = false;

            this.oCS = null;
            this.oDA = null;
            this.icon = null;
            this.oUser = null;
            // These measurement defaults hold whenever no configuration or user is supplied, as in
            // the three-argument constructor.
            this.BackEndType = ManufacturerMeasurementTypes.United_States_Inches;
            this.UserType = ManufacturerMeasurementTypes.United_States_Inches;
            this.FractionTolerance = MeasurementTypesFractionTolerance.n16th;
            this.AppName = string.Empty;
            this.oLDA = null;
            this.DataAccessMode = ConfiguratorDataAccessModes.Local;

            this.gWindowAndDoorNoAppDomain = Guid.Empty;
            this.m_oQuote = null;
            this.m_bUseLatestPK = false;
            this.m_bRespectBrandVersionFilteringRule = true;
            this.m_oConfiguratorsToVersions = null;

            m_oAppConfig = null;
            this.alPreferences = null;
            this.alAdditionalDiscounts = null;
            this.oShippingInfo = null;
            this.sContactName = string.Empty;
            this.sContactID = string.Empty;
            this.dtEffectiveDate = DateTime.MinValue;
            this.bScreensRequired = false;
            this.m_gClientShipID = Guid.Empty;
            this.m_bEnableTranslator = false;

            this.ParentWindowHandle = IntPtr.Zero;
            this.PassingUserPreferences = false;
        }

        /// <summary>
        /// Reports false until EnableConfiguratorCaching is called, since both caching flags start
        /// false.
        /// </summary>
        public bool ConfiguratorCachingEnabled
        {
            get { return m_bConfiguratorCachingEnabled; }
        }

        /// <summary>
        /// Only the first call to either method takes effect. For example, calling
        /// DisableConfiguratorCaching and then EnableConfiguratorCaching leaves caching disabled,
        /// because m_bCacheConfiguratorSet is already true when the second call arrives.
        /// </summary>
        public void EnableConfiguratorCaching()
        {
            if (!m_bCacheConfiguratorSet)
            {
                m_bConfiguratorCachingEnabled = true;
                m_bCacheConfiguratorSet = true;
            }
        }

        /// <summary>
        /// Mirrors EnableConfiguratorCaching. Once either method has run, a later call to either
        /// one does nothing.
        /// </summary>
        public void DisableConfiguratorCaching()
        {
            if (!m_bCacheConfiguratorSet)
            {
                m_bConfiguratorCachingEnabled = false;
                m_bCacheConfiguratorSet = true;
            }
        }

        #endregion Constructors

        #region Fields
        private IConfigurator CurrentConfigurator { get; set; }
        private IConfiguratorNoDomain CurrentConfiguratorNoDomain { get; set; }
        private AppDomain AppDomainForCurrentConfigurator { get; set; }
        private CentralizedProductFilterRuleSets OverrideCPFRs { get; set; }
        #endregion Fields

        #region Properties
        public DateTime MarkupDate
        {
            get { return m_dtMarkupDate; }
            set { this.m_dtMarkupDate = value; }
        }

        /// <summary>
        /// Starts as the quote's effective date, or DateTime.MinValue without a quote, and may be
        /// overwritten afterward.
        /// </summary>
        public DateTime EffectiveDate
        {
            get { return this.dtEffectiveDate; }
            set { this.dtEffectiveDate = value; }
        }
        /// <summary>
        /// Changing this after construction affects the key used by every later operation, because
        /// each one passes m_bUseLatestPK to ObtainConfiguratorStruct.
        /// </summary>
        public bool UseLatestPK
        {
            get { return m_bUseLatestPK; }
            set { m_bUseLatestPK = value; }
        }

        public bool RespectBrandVersionFilteringRule
        {
            get { return m_bRespectBrandVersionFilteringRule; }
            set { m_bRespectBrandVersionFilteringRule = value; }
        }

        public bool ScreensRequired
        {
            get { return bScreensRequired; }
            set { bScreensRequired = value; }
        }

        /// <summary>
        /// Set from the user's remote-run right in the main constructor. GetLineItemMasterFromXML
        /// copies it onto the configurator before setup.
        /// </summary>
        public ConfiguratorDataAccessModes DataAccessMode
        {
            get;
            set;
        }

        /// <summary>
        /// False unless the main constructor received a user who passes the RunConfiguratorRemote
        /// security check.
        /// </summary>
        private bool HasRunConfiguratorRemoteSecurity
        {
            get;
            set;
        }

        public bool DebugMode { get; set; }

        /// <summary>
        /// Shares its storage with the preferences read from the quote, so assigning here replaces
        /// those preferences for this instance.
        /// </summary>
        public clsPreferencesList Preferences { get { return this.alPreferences; } set { this.alPreferences = value; } }
        /// <summary>
        /// Returns sPerformanceData, which is null after construction.
        /// </summary>
        public string PreformanceData { get { return sPerformanceData; } }
        public bool SkipUserBrandAccessChecks { get; set; }
        private AProgrammingPoints ProgrammingPoints
        {
            get { return m_oProgrammingPoints; }
            set { m_oProgrammingPoints = value; }
        }

        public bool EnableTranslator
        {
            get { return m_bEnableTranslator; }
            set { m_bEnableTranslator = value; }
        }

        public bool PassingUserPreferences { get; set; }
        public IntPtr ParentWindowHandle { get; set; }
        /// <summary>
        /// Write-only from outside; the main constructor resets it to None.
        /// </summary>
        public WebConfiguratorContext WebContext { private get; set; }
        #endregion

        #region Methods
        public string BrabeRenOverridePath { get; set; }
        public UserConfigurationChangeManager UserConfigurationChanges { get; set; }

        /// <summary>
        /// Cuts the current local time down to whole seconds by formatting it and parsing it back
        /// with the invariant culture. For example, 14:03:27.845 becomes 14:03:27.000. The parsed
        /// value has an unspecified DateTimeKind instead of Local.
        /// </summary>
        private static DateTime GetCurrentTime()
        {
            return DateTime.ParseExact(
                        DateTime.Now.ToString(
                            "yyyy-MM-dd HH:mm:ss",
                            CultureInfo.InvariantCulture),
                        "yyyy-MM-dd HH:mm:ss",
                        CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Creates a line item from EDI data. After the call, oIM refers to the configurator's
        /// result, which is stamped and post-processed as described below.
        /// </summary>
        public bool NewEDI(
            ref clsLineItemMaster oIM,
            EDIConfiguratorData edidata,
            ref String ErrorMessage)
        {
            // The wait cursor covers retrieval and setup; each branch puts the default cursor back
            // just before calling the configurator.
            Cursor.Current = Cursors.WaitCursor;
            bool retVal = false;
            // The configurator class comes from the line item itself, so each kind of item gets
            // its own key.
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, oIM.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                // An IConfigurator is fed serialized strings; otherwise the IConfiguratorNoDomain
                // branch receives the objects directly.
                if (C != null)
                {
                    // GATHER PARAMETERS
                    SetupConfigurator(
                        C,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: oIM.UnitConfigLastModified,
                        brandID: oIM.BrandID,
                        dealerQuote: false,
                        setProgrammingPointsMode: AD != null,
                        lim: oIM);
                    // MODIFY
                    string sLIM = oIM.GetSerialization();
                    Cursor.Current = Cursors.Default;
                    // The line item crosses as a string in both directions, and the EDI data is
                    // serialized to match.
                    retVal = C.NewEDILineItemMaster(ref sLIM, edidata.GetSerialization(), ref ErrorMessage);

                    // CLEANUP
                    oIM = new clsLineItemMaster();
                    // The caller's reference now points to this new instance, loaded from the
                    // returned serialization, instead of the object that was passed in.
                    oIM.LoadSerialization(sLIM);
                }
                else
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: oIM.UnitConfigLastModified,
                        brandID: oIM.BrandID,
                        dealerQuote: false,
                        setProgrammingPointsMode: false,
                        lim: oIM);
                    Cursor.Current = Cursors.Default;
                    retVal = CNoDomain.NewEDILineItemMaster(ref oIM, edidata, ref ErrorMessage);
                }
                // Runs only when the call completes without throwing. The finally block below
                // releases the configurator in every case.
                UpdateStateAfterConfigurator(CNoDomain, C);
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }

            // The modification time, cut to whole seconds, is stamped only when the configurator
            // reports success.
            if (retVal && oIM != null)
            {
                oIM.LastPKModification = GetCurrentTime();
            }
            // Runs whether or not the configurator succeeded, and uses the quote's client ID
            // rather than any caller-supplied value.
            UpdateLIs(oIM, GetQuoteClientID(), false, false);
            // Managed accessories are applied only when a quote exists and it holds at least one
            // of them.
            if (m_oQuote != null && m_oQuote.ManagedAccessories.Count > 0)
            {
                ManagedAccessoryHelpers.SetMangedAccessories(oIM, m_oQuote.ManagedAccessories, m_oQuote);
            }
            return retVal;
        }

        /// <summary>
        /// This function is primarily for the purpose for NSD and regression. It will return the windowset collection defined in the selected prodkey.
        /// </summary>
        /// <param name="brandID">We will read all the windowset defined for this specific brand ID</param>
        /// <param name="windowsets">Returned windowset collection. National Acct server(full rebuild) need to run this process to get more parameters defined in attribute.</param>
        /// <returns>True if reading windowset is successful. False if failed while reading the windowset.</returns>
        public bool GetWindowsetsForPKTesting(int brandID, ref NameIDList windowsets)
        {
            // The key always uses the WindowAndDoor configurator class and an empty client ID,
            // whatever line items the quote holds.
            bool retVal = false;
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, ConfiguratorClasses.WindowAndDoor);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (C != null)
                {
                    SetupConfigurator(
                        C,
                        key,
                        Guid.Empty,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: false,
                        UnitConfigLastModified: DateTime.MinValue,
                        brandID: brandID,
                        dealerQuote: false,
                        setProgrammingPointsMode: AD != null);
                    // Receives the serialized windowset list from the IConfigurator branch; the
                    // caller's list is replaced only when the call succeeds.
                    string responseWindowsets = null;
                    retVal = C.GetWindowsetsForPKTesting(ref responseWindowsets);
                    if (retVal)
                    {
                        windowsets = new NameIDList();
                        windowsets.LoadSerialization(responseWindowsets);
                    }
                }
                else
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        Guid.Empty,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: false,
                        UnitConfigLastModified: DateTime.MinValue,
                        brandID: brandID,
                        dealerQuote: false,
                        setProgrammingPointsMode: false);
                    retVal = CNoDomain.GetWindowsetsForPKTesting(ref windowsets);
                }
                UpdateStateAfterConfigurator(CNoDomain, C);
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        /// <summary>
        /// This function is primarily for the purpose for NSD and regression. It will return the attribute list defined in the selected prodkey.
        /// </summary>
        /// <param name="brandID">We will read all the attribute list defined for this specific brand ID</param>
        /// <param name="attributes">Returned attribute lists </param>
        /// <returns>True if reading attribute lists is successful. False if failed while reading the attribute list.</returns>
        public bool GetAttributeListForPKTesting(int brandID, ref PreferenceGroup attributes)
        {
            // Built the same way as the windowset query: WindowAndDoor class, empty client ID, no
            // key or configuration-data update, and DateTime.MinValue as the last-modified date.
            bool retVal = false;
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, ConfiguratorClasses.WindowAndDoor);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (C != null)
                {
                    SetupConfigurator(
                        C,
                        key,
                        Guid.Empty,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: false,
                        UnitConfigLastModified: DateTime.MinValue,
                        brandID: brandID,
                        dealerQuote: false,
                        setProgrammingPointsMode: AD != null);
                    string answerAttributes = null;
                    retVal = C.GetAttributeListForPKTesting(ref answerAttributes);
                    if (retVal)
                    {
                        // The attributes are replaced only on success, so on failure the caller
                        // keeps whatever group it passed in.
                        attributes = PreferenceGroup.LoadSerialization(answerAttributes);
                    }
                }
                else
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        Guid.Empty,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: false,
                        UnitConfigLastModified: DateTime.MinValue,
                        brandID: brandID,
                        dealerQuote: false,
                        setProgrammingPointsMode: false);
                    retVal = CNoDomain.GetAttributeListForPKTesting(ref attributes);
                }
                UpdateStateAfterConfigurator(CNoDomain, C);
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        /// <summary>
        /// returns the number of available standard frame sizes for the specified windowset
        /// </summary>
        /// <param name="windowsetID"></param>
        /// <param name="lim">Complete parent lim</param>
        /// <param name="numberOfStandardFrameSize"></param>
        /// <returns>TRUE on success, FALSE otherwise</returns>
        public bool CalculateNumberOfStandardFrameSizeAvailable(Guid clientID,
            int windowsetID,
           clsLineItemMaster lim,
           bool runNomenclature,
            ref int numberOfStandardFrameSize)
        {
            // Unlike most operations here, the client ID comes from the caller rather than from
            // the quote, and nomenclature is run only when runNomenclature is true.
            bool retVal = false;
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (C != null)
                {
                    SetupConfigurator(
                        C,
                        key,
                        clientID,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: AD != null,
                        lim: lim,
                        runNomenclature: runNomenclature);
                    // The count is written back through the ref parameter; when the call fails,
                    // the caller's value is whatever the configurator left in it.
                    retVal = C.CalculateNumberOfStandardFrameSizeAvailable(windowsetID, ref numberOfStandardFrameSize);
                }
                else
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        clientID,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim,
                        runNomenclature: runNomenclature);
                    retVal = CNoDomain.CalculateNumberOfStandardFrameSizeAvailable(windowsetID, ref numberOfStandardFrameSize);
                }
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        /// <summary>
        /// This function create the line item master based on the stadard size
        /// </summary>
        /// <param name="lim"></param>
        /// <returns></returns>
        public bool NewLineItemMasterFromStandardSize(
            int windowsetID,
            GlobalChangeList attributes,
            ref clsLineItemMaster lim,
            ref string widthDisplayName,
            ref string heightDisplayName,
            out string nextWidthDisplayName,
            out string nextHeightDisplayName,
            out GlobalChangesResultInfoList GlobalChangeResults,
            out string bomXML,
            ref NomenclaturePKTestResultData NomenclatureInfo,
            bool runNomenclature)
        {
            // Every out parameter is set before any work is done, so each has a defined value even
            // when the configurator fails. GlobalChangeResults starts as an empty list and bomXML
            // as null.
            bool retVal = false;
            nextWidthDisplayName = null;
            nextHeightDisplayName = null;
            GlobalChangeResults = new GlobalChangesResultInfoList();
            bomXML = null;
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (C != null)
                {
                    SetupConfigurator(
                        C,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: AD != null,
                        lim: lim,
                        runNomenclature: runNomenclature);
                    string limSerialization = lim.GetSerialization();
                    // A null attribute list is sent as an empty string rather than null.
                    string attributeSerialization = attributes == null ? string.Empty : attributes.GetSerialization();
                    string GlobalChangeResult;
                    retVal = C.NewLineItemMasterFromStandardSize(
                        windowsetID,
                        attributeSerialization,
                        ref limSerialization,
                        ref widthDisplayName,
                        ref heightDisplayName,
                        ref nextWidthDisplayName,
                        ref nextHeightDisplayName,
                        out GlobalChangeResult);
                    // The line item, the bill of materials and the nomenclature data are refreshed
                    // only after a successful call.
                    if (retVal)
                    {
                        lim = new clsLineItemMaster();
                        lim.LoadSerialization(limSerialization);
                        // GenerateBOM rewrites limSerialization, so the bill of materials is built
                        // from a separate instance and lim keeps the state returned by
                        // NewLineItemMasterFromStandardSize.
                        if (C.GenerateBOM(ref limSerialization))
                        {
                            clsLineItemMaster bomLim = new clsLineItemMaster();
                            bomLim.LoadSerialization(limSerialization);
                            bomXML = ConfiguratorUtilities.GetMultiLevelBomXml(bomLim);
                        }
                        if (runNomenclature)
                        {
                            NomenclatureInfo = C.NomenclaturePKTestData;
                        }
                    }
                    // Global change results are loaded even when the call failed, as long as the
                    // configurator returned a non-empty string.
                    if (!string.IsNullOrEmpty(GlobalChangeResult))
                    {
                        GlobalChangeResults.LoadSerialization(GlobalChangeResult);
                    }
                }
                else
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim,
                        runNomenclature: runNomenclature);
                    retVal = CNoDomain.NewLineItemMasterFromStandardSize(
                        windowsetID,
                        attributes,
                        ref lim,
                        ref widthDisplayName,
                        ref heightDisplayName,
                        ref nextWidthDisplayName,
                        ref nextHeightDisplayName,
                        out GlobalChangeResults);
                    if (retVal)
                    {
                        // limTemp starts as the same object as lim. If GenerateBOM replaces
                        // limTemp with a new instance, lim still refers to the object returned by
                        // the configurator call.
                        clsLineItemMaster limTemp = lim;
                        if (CNoDomain.GenerateBOM(ref limTemp))
                        {
                            bomXML = ConfiguratorUtilities.GetMultiLevelBomXml(limTemp);
                        }
                        if (runNomenclature)
                        {
                            NomenclatureInfo = CNoDomain.NomenclaturePKTestData;
                        }
                    }
                }
                UpdateStateAfterConfigurator(CNoDomain, C);
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }
        public bool NewLineItemMasterFromFrameSize(
            int windowsetID,
            GlobalChangeList attributes,
            ref clsLineItemMaster lim,
            ref float frameWidth,
            ref float frameHeight,
            out GlobalChangesResultInfoList GlobalChangeResults,
            out string bomXML,
            ref NomenclaturePKTestResultData NomenclatureInfo,
            bool runNomenclature)
        {
            // Initialized first so that both outputs have values even if the operation does not
            // run.
            bool retVal = false;
            GlobalChangeResults = new GlobalChangesResultInfoList();
            bomXML = null;
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                // Only the IConfiguratorNoDomain path exists here. If RetrieveConfigurator yields
                // no such configurator, the method returns false with an empty results list and a
                // null bomXML, and the frame sizes stay as the caller passed them.
                if (CNoDomain != null)
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim,
                        runNomenclature: runNomenclature);
                    // Frame width and height are passed by reference, so the configurator can send
                    // adjusted values back to the caller.
                    retVal = CNoDomain.NewLineItemMasterFromFrameSize(
                        windowsetID,
                        attributes,
                        ref lim,
                        ref frameWidth,
                        ref frameHeight,
                        out GlobalChangeResults);
                    if (retVal)
                    {
                        // As in the standard-size method, a replacement made by GenerateBOM goes
                        // only to limTemp, and lim keeps the line item returned by the
                        // configurator.
                        clsLineItemMaster limTemp = lim;
                        if (CNoDomain.GenerateBOM(ref limTemp))
                        {
                            bomXML = ConfiguratorUtilities.GetMultiLevelBomXml(limTemp);
                        }
                        if (runNomenclature)
                        {
                            NomenclatureInfo = CNoDomain.NomenclaturePKTestData;
                        }
                    }
                }
                // Called even when no IConfiguratorNoDomain was used, with both configurator
                // references as they were returned.
                UpdateStateAfterConfigurator(CNoDomain, C);
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        public bool NewLineItemMasterFromCustomDimension(int windowsetID,
            GlobalChangeList attributes,
            ref clsLineItemMaster lim,
            Dictionary<string, string> customDimensionAndAnswers,
            out GlobalChangesResultInfoList GlobalChangeResults)
        {
            // Returns false and an empty results list when no IConfiguratorNoDomain is available.
            // Setup does not pass runNomenclature here.
            bool retVal = false;
            GlobalChangeResults = new GlobalChangesResultInfoList();
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (CNoDomain != null)
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim);
                    // The dictionary of custom dimensions and answers is handed to the
                    // configurator as it is, without being checked.
                    retVal = CNoDomain.NewLineItemMasterFromCustomDimension(
                        windowsetID,
                        attributes,
                        ref lim,
                        customDimensionAndAnswers,
                        out GlobalChangeResults);
                }
                UpdateStateAfterConfigurator(CNoDomain, C);
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        /// <summary>
        /// get the proper values to display in the UI for custom slider designers
        /// </summary>
        /// <param name="windowsetId">
        ///	<para>the windowset whose fit-size values should be calculated (e.g., the active windowset if one is selected, the active family if a size family is specified, etc.)</para>
        /// </param>
        /// <param name="measurementType">
        ///	<para>the units of the windowAndDoor unit's current sizing lockin</para>
        /// </param>
        /// <returns>
        /// <para>the window call sizes that are valid for the overrides, attributes, and entered custom values above</para>
        /// </returns>
        public IEnumerable<string> GetValidWindowCallSizesForWindowset(
            int windowsetId,
            FrameMeasurementType measurementType,
            clsLineItemMaster lim)
        {
            // Returns null rather than an empty sequence when no IConfiguratorNoDomain is
            // available.
            IEnumerable<string> retVal = null;
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (CNoDomain != null)
                {
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim);
                    // The same line item is given to both setup and the query, so the returned
                    // sizes reflect its current settings.
                    retVal = CNoDomain.GetValidWindowCallSizesForWindowset(
                        windowsetId,
                        measurementType,
                        lim);
                }
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        /// <summary>
        /// This function return the line item master from the full lim xml
        /// </summary>
        /// <param name="lineElem">xml element contains the lim</param>
        /// <param name="errors">It will return the information of the line item contain too old specs it can not be converted.</param>
        /// <returns>If success it will return the converted line item master. It is null if the conversion failed</returns>
        public clsLineItemMaster GetLineItemMasterFromXML(XElement lineElem, out Dictionary<string, PKConversionErrorLevels> errors, Guid clientID)
        {
            // errors starts empty and is replaced by the configurator's dictionary only when the
            // conversion runs.
            errors = new Dictionary<string, PKConversionErrorLevels>();
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, ConfiguratorClasses.WindowAndDoor);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            // The result starts as an empty line item, so the caller gets a blank instance rather
            // than null when no IConfiguratorNoDomain is available.
            var retVal = new clsLineItemMaster();
            try
            {
                if (CNoDomain != null)
                {
                    // Copied before SetupConfigurator so that setup and the conversion both run in
                    // this instance's current Local or Remote mode.
                    CNoDomain.DataAccessMode = this.DataAccessMode;
                    // There is no source line item yet, so brand 0, today's date as the
                    // last-modified date and no key update are used, while the client ID comes
                    // from the caller.
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        clientID,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: false,
                        UnitConfigLastModified: DateTime.Today,
                        brandID: 0,
                        dealerQuote: false,
                        setProgrammingPointsMode: false);
                    retVal = CNoDomain.GetLineItemMasterFromXML(lineElem, out errors);
                }
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return retVal;
        }

        public CustomDimension GetPKTestingCustomDimension(int windowsetId, Guid clientId, clsLineItemMaster lim)
        {
            // A default CustomDimension is returned when no IConfiguratorNoDomain is available.
            var result = new CustomDimension();
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (CNoDomain != null)
                {
                    // GATHER PARAMETERS
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        clientId,
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim);
                    result = CNoDomain.GetPKTestingCustomDimensions(windowsetId);
                }
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return result;
        }

        /// <summary>
        /// List all the limitations defined in a specified windowset.
        /// </summary>
        /// <param name="windowsetId"></param>
        /// <param name="lim"></param>
        /// <returns></returns>
        public IDictionary<string, string> GetLimitationsListForWindowset(int windowsetId, clsLineItemMaster lim)
        {
            // An empty dictionary is returned when no IConfiguratorNoDomain is available, so
            // callers can enumerate the result without a null check.
            IDictionary<string, string> result = new Dictionary<string, string>();
            ConfiguratorStruct key = ObtainConfiguratorStruct(this.oCS, m_bUseLatestPK, lim.ConfiguratorClass);
            AppDomain AD;
            IConfigurator C;
            IConfiguratorNoDomain CNoDomain;
            RetrieveConfigurator(key, out CNoDomain, out C, out AD);
            try
            {
                if (CNoDomain != null)
                {
                    // GATHER PARAMETERS
                    SetupConfigurator(
                        CNoDomain,
                        key,
                        GetQuoteClientID(),
                        useLatestPK: false,
                        checkClientShipChange: false,
                        hasChildQuotes: false,
                        updatePkAndConfigData: true,
                        UnitConfigLastModified: lim.UnitConfigLastModified,
                        brandID: lim.BrandID,
                        dealerQuote: lim.IsDealerQuoteLine,
                        setProgrammingPointsMode: false,
                        lim: lim);
                    result = CNoDomain.GetLimitationsListForWindowset(windowsetId);
                }
            }
            finally
            {
                CleanupIfNeeded(CNoDomain, C, AD);
            }
            return result;
        }

        private void DisplayRemoteWarning()
        {
            // Both conditions are needed because DataAccessMode has a public setter. A user with
            // the remote-run right whose mode was later set to Local sees no warning, and neither
            // does a user without the right whose mode was set to Remote.
            if (HasRunConfiguratorRemoteSecurity && DataAccessMode == ConfiguratorDataAccessModes.Remote)
            {
                MessageBox.Show(MSG_REMOTE_WARNING, Strings.RemoteMode, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        #endregion
    }

    #endregion
}
