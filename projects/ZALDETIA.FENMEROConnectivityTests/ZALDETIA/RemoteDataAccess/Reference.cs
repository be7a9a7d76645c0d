/*
 * Maps each remote service to a versioning name and an interface version number. Each number is
 * worked out on every read as the highest value of that service's version enum, read through
 * EnumHelpers.GetHighestValue and converted to int. GetVersionMapping builds a fresh dictionary
 * from these name and number pairs. GetServiceVersion turns a ServiceType into its name and asks
 * ApplicationVersioning for an override, but only when versioning is enabled.
 */
namespace ZALDETIA.RemoteDataAccess {
    using System;
    using System.Collections.Generic;
    using Convert = System.Convert;
    
    
    /// <summary>
    /// Selects which name GetServiceVersion looks up; each member has a matching name constant in
    /// VersioningHelper.
    /// </summary>
    internal enum ServiceType {
        
        QuoteService,
        
        SecureService,
        
        AutoloaderService,
        
        UserManagementServices,
    }
    
    /// <summary>
    /// The name constants serve both as dictionary keys in GetWebServiceVersionMapping and as
    /// lookup names in GetServiceVersion, so renaming one changes both.
    /// </summary>
    internal static class VersioningHelper {
        
        /// <summary>
        /// Name of the AutoloaderServices service
        /// </summary>
        public const string AutoloaderServicesVersioningName = "AutoloaderServices";
        
        /// <summary>
        /// Name of the QuoteService service
        /// </summary>
        public const string QuoteServiceVersioningName = "QuoteService";
        
        /// <summary>
        /// Name of the SecureServices service
        /// </summary>
        public const string SecureServicesVersioningName = "SecureServices";
        
        /// <summary>
        /// Name of the UserManagementServices service
        /// </summary>
        public const string UserManagementServicesVersioningName = "UserManagementServices";

        /// <summary>
        /// Adding a member to AutoloaderServicesVersion raises this number with no other edit; the
        /// largest value defined below is 9.
        /// </summary>
        public static int AutoloaderServicesVersionNumber {
            get {
                return Convert.ToInt32(CommonLibrary.EnumHelpers.GetHighestValue<AutoloaderServicesVersion>());
            }
        }

        /// <summary>
        /// The largest QuoteServicesVersion value defined below is 15.
        /// </summary>
        public static int QuoteServiceVersionNumber {
            get {
                return Convert.ToInt32(CommonLibrary.EnumHelpers.GetHighestValue<QuoteServicesVersion>());
            }
        }

        /// <summary>
        /// The largest SecureServicesVersion value defined below is 13.
        /// </summary>
        public static int SecureServicesVersionNumber {
            get {
                return Convert.ToInt32(CommonLibrary.EnumHelpers.GetHighestValue<SecureServicesVersion>());
            }
        }

        /// <summary>
        /// The largest UserManagementServicesVersion value defined below is 10.
        /// </summary>
        public static int UserManagementServicesVersionNumber {
            get {
                return Convert.ToInt32(CommonLibrary.EnumHelpers.GetHighestValue<UserManagementServicesVersion>());
            }
        }
        
        /// <summary>
        /// Web-service entries go in before application entries; Dictionary.Add throws
        /// ArgumentException on a duplicate key, so an application entry reusing one of the four
        /// service names would make this call throw.
        /// </summary>
        public static Dictionary<string, int> GetVersionMapping() {
            Dictionary<string, int> versions = new Dictionary<string, int>();
            GetWebServiceVersionMapping(versions);
            GetApplicationVersionMapping(versions);
            return versions;
        }
        
        /// <summary>
        /// Adds exactly four entries to the caller's dictionary, which must be non-null and must
        /// not already hold any of these names, or Add throws.
        /// </summary>
        public static void GetWebServiceVersionMapping(Dictionary<string, int> versions) {
            
            versions.Add(AutoloaderServicesVersioningName, AutoloaderServicesVersionNumber);

            versions.Add(QuoteServiceVersioningName, QuoteServiceVersionNumber);

            versions.Add(SecureServicesVersioningName, SecureServicesVersionNumber);

            versions.Add(UserManagementServicesVersioningName, UserManagementServicesVersionNumber);
        }
        
        public static void GetApplicationVersionMapping(Dictionary<string, int> versions) {
        }

        /// <summary>
        /// Returns null whenever versioning is disabled, without looking at serviceType; otherwise
        /// it returns whatever CheckForVersionOverride gives for the service's name.
        /// </summary>
        public static int? GetServiceVersion(ServiceType serviceType) {
            if (Versioning.ApplicationVersioning.Enabled) {
                string serviceName = string.Empty;
                // A ServiceType value outside the four named members matches no case, so
                // serviceName stays empty and is passed on to the override check as is.
                switch (serviceType) {
                    case ServiceType.QuoteService:
                        serviceName = QuoteServiceVersioningName;
                        break;
                    case ServiceType.SecureService:
                        serviceName = SecureServicesVersioningName;
                        break;
                    case ServiceType.AutoloaderService:
                        serviceName = AutoloaderServicesVersioningName;
                        break;
                    case ServiceType.UserManagementServices:
                        serviceName = UserManagementServicesVersioningName;
                        break;
                }
                return Versioning.ApplicationVersioning.CheckForVersionOverride(serviceName);
            }
            return null;
        }
    }

    /// <summary>
    /// Each member marks a step of the Autoloader service interface; the highest value is what
    /// AutoloaderServicesVersionNumber reports, so a new step needs a value above 9.
    /// </summary>
    internal enum AutoloaderServicesVersion {
        
        Base = 1,
        
        InitialChanges = 2,
        
        PKInformationPerformanceChanges = 3,
        
        UpdateLoggingChanges = 4,
        
        OptionalPKVendorClientDatabases = 5,
        
        DotNetFrameworkInstallChanges = 6,
        
        AlwaysReportCacheRole = 7,
        
        ObtainLocalizations = 8,
        
        UTF8WithBOMInsteadOfDefaultEncoding = 9,
    }
    
    /// <summary>
    /// The highest value here, 15 for ProductBuilder, is what QuoteServiceVersionNumber reports.
    /// </summary>
    internal enum QuoteServicesVersion {
        
        Base = 1,
        
        InitialChanges = 2,
        
        NomenclaturePKTesting = 3,
        
        UploadQuoteLoggingChanges = 4,
        
        SaveUserPricingPreferences = 5,
        
        SaveUserDiscountCodes = 6,
        
        AllowTemplatesForExternalUsers = 7,
        
        MyFavorites = 8,
        
        EncryptionChanges = 9,
        
        ABTesting = 10,
        
        QuoteSearchChanges = 11,
        
        ServerSidePKUpdates = 12,
        
        PKVersionFunctions = 13,
        
        UTF8WithBOMInsteadOfDefaultEncoding = 14,
        
        ProductBuilder = 15,
    }
    
    /// <summary>
    /// The highest value here, 13 for UsersToTwoStepCompanies, is what SecureServicesVersionNumber
    /// reports.
    /// </summary>
    internal enum SecureServicesVersion {
        
        Base = 1,
        
        InitialChanges = 2,
        
        PreferencesGlobalChangesTranslations = 3,
        
        BrandVersionFilterRules = 4,
        
        CentralizedProductFilterRuleVersions = 5,
        
        GlobalSettings = 6,
        
        PricingProfile = 7,
        
        EncryptionChanges = 8,
        
        AddServiceToQuote = 9,
        
        LocalLeadTimeCodes = 10,
        
        TableSynchronizationData = 11,
        
        UTF8WithBOMInsteadOfDefaultEncoding = 12,
        
        UsersToTwoStepCompanies = 13,
    }
    
    /// <summary>
    /// The highest value here, 10 for UniqueEmailAndIntegrationID, is what
    /// UserManagementServicesVersionNumber reports.
    /// </summary>
    internal enum UserManagementServicesVersion {
        
        Base = 1,
        
        InitialChanges = 2,
        
        QuotePrintHeaderLastUpdate = 3,
        
        PricingProfile = 4,
        
        EncryptionChanges = 5,
        
        UTF8WithBOMInsteadOfDefaultEncoding = 6,
        
        UsersToTwoStepCompanies = 7,
        
        TwoStepUserManagement = 8,
        
        ClientLocks = 9,
        
        UniqueEmailAndIntegrationID = 10,
    }
}
