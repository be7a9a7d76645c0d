namespace FENMEROConnectivityTestsResources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("ZALDETIA.FENMEROConnectivityTests.resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string AutoloaderRequiredFailure {
            get {
                return ResourceManager.GetString("AutoloaderRequiredFailure", resourceCulture);
            }
        }
        
        internal static string AutoloaderRequiredSuccess {
            get {
                return ResourceManager.GetString("AutoloaderRequiredSuccess", resourceCulture);
            }
        }
        
        internal static string AutoloaderRequiredTitle {
            get {
                return ResourceManager.GetString("AutoloaderRequiredTitle", resourceCulture);
            }
        }
        
        internal static string BandwidthTestBytesPerSecond {
            get {
                return ResourceManager.GetString("BandwidthTestBytesPerSecond", resourceCulture);
            }
        }
        
        internal static string BandwidthTestFailure {
            get {
                return ResourceManager.GetString("BandwidthTestFailure", resourceCulture);
            }
        }
        
        internal static string BandwidthTestSuccess {
            get {
                return ResourceManager.GetString("BandwidthTestSuccess", resourceCulture);
            }
        }
        
        internal static string BandwidthTestTitle {
            get {
                return ResourceManager.GetString("BandwidthTestTitle", resourceCulture);
            }
        }
        
        internal static string ConfigDLLGroupName {
            get {
                return ResourceManager.GetString("ConfigDLLGroupName", resourceCulture);
            }
        }
        
        internal static string ControlTestCaseAdditionalTextOnErrorTooltip {
            get {
                return ResourceManager.GetString("ControlTestCaseAdditionalTextOnErrorTooltip", resourceCulture);
            }
        }
        
        internal static string ControlTestCaseErrorStamp {
            get {
                return ResourceManager.GetString("ControlTestCaseErrorStamp", resourceCulture);
            }
        }
        
        internal static string ControlTestCaseErrorToolTip {
            get {
                return ResourceManager.GetString("ControlTestCaseErrorToolTip", resourceCulture);
            }
        }
        
        internal static string ControlTestCaseNoResolutionsFoundForErrorCode {
            get {
                return ResourceManager.GetString("ControlTestCaseNoResolutionsFoundForErrorCode", resourceCulture);
            }
        }
        
        internal static string ControlTestCaseSuccessStamp {
            get {
                return ResourceManager.GetString("ControlTestCaseSuccessStamp", resourceCulture);
            }
        }
        
        internal static string ControlTestCaseSuccessToolTip {
            get {
                return ResourceManager.GetString("ControlTestCaseSuccessToolTip", resourceCulture);
            }
        }
        
        internal static string CPDLLGroupName {
            get {
                return ResourceManager.GetString("CPDLLGroupName", resourceCulture);
            }
        }
        
        internal static string DataCacheTestsFailure {
            get {
                return ResourceManager.GetString("DataCacheTestsFailure", resourceCulture);
            }
        }
        
        internal static string DataCacheTestsSuccess {
            get {
                return ResourceManager.GetString("DataCacheTestsSuccess", resourceCulture);
            }
        }
        
        internal static string DataCacheTestsTitle {
            get {
                return ResourceManager.GetString("DataCacheTestsTitle", resourceCulture);
            }
        }
        
        internal static string DNSLookupFailure {
            get {
                return ResourceManager.GetString("DNSLookupFailure", resourceCulture);
            }
        }
        
        internal static string DNSLookupSuccess {
            get {
                return ResourceManager.GetString("DNSLookupSuccess", resourceCulture);
            }
        }
        
        internal static string DNSLookupTitle {
            get {
                return ResourceManager.GetString("DNSLookupTitle", resourceCulture);
            }
        }
        
        internal static string DuplicateProcessCheckException {
            get {
                return ResourceManager.GetString("DuplicateProcessCheckException", resourceCulture);
            }
        }
        
        internal static string DuplicateProcessCheckFailure {
            get {
                return ResourceManager.GetString("DuplicateProcessCheckFailure", resourceCulture);
            }
        }
        
        internal static string DuplicateProcessCheckSuccess {
            get {
                return ResourceManager.GetString("DuplicateProcessCheckSuccess", resourceCulture);
            }
        }
        
        internal static string DuplicateProcessCheckTitle {
            get {
                return ResourceManager.GetString("DuplicateProcessCheckTitle", resourceCulture);
            }
        }
        
        internal static string ExchangeKeysFailure {
            get {
                return ResourceManager.GetString("ExchangeKeysFailure", resourceCulture);
            }
        }
        
        internal static string FormConnectivityTestsEmailClickError {
            get {
                return ResourceManager.GetString("FormConnectivityTestsEmailClickError", resourceCulture);
            }
        }
        
        internal static string FormConnectivityTestsEmailClickShellLaunchCommand {
            get {
                return ResourceManager.GetString("FormConnectivityTestsEmailClickShellLaunchCommand", resourceCulture);
            }
        }
        
        internal static string FormConnectivityTestsEmailResolutionFooter {
            get {
                return ResourceManager.GetString("FormConnectivityTestsEmailResolutionFooter", resourceCulture);
            }
        }
        
        internal static string FormConnectivityTestsEmailResolutionHeader {
            get {
                return ResourceManager.GetString("FormConnectivityTestsEmailResolutionHeader", resourceCulture);
            }
        }
        
        internal static string FormConnectivityTestsLogFileLocationLabel {
            get {
                return ResourceManager.GetString("FormConnectivityTestsLogFileLocationLabel", resourceCulture);
            }
        }
        
        internal static string FormResolutionsTabTitle {
            get {
                return ResourceManager.GetString("FormResolutionsTabTitle", resourceCulture);
            }
        }
        
        internal static string FormResolutionsTitleErrorNum {
            get {
                return ResourceManager.GetString("FormResolutionsTitleErrorNum", resourceCulture);
            }
        }
        
        internal static string PKBaseBrandDisplayName {
            get {
                return ResourceManager.GetString("PKBaseBrandDisplayName", resourceCulture);
            }
        }
        
        internal static string PKDLLGroupName {
            get {
                return ResourceManager.GetString("PKDLLGroupName", resourceCulture);
            }
        }
        
        internal static string PKLoadProgressText {
            get {
                return ResourceManager.GetString("PKLoadProgressText", resourceCulture);
            }
        }
        
        internal static string PKLoadTestWarning {
            get {
                return ResourceManager.GetString("PKLoadTestWarning", resourceCulture);
            }
        }
        
        internal static string PKLoadTestWarningBoxTitle {
            get {
                return ResourceManager.GetString("PKLoadTestWarningBoxTitle", resourceCulture);
            }
        }
        
        internal static string TryPromptToRunTestsMessage {
            get {
                return ResourceManager.GetString("TryPromptToRunTestsMessage", resourceCulture);
            }
        }
        
        internal static string TryPromptToRunTestsTitle {
            get {
                return ResourceManager.GetString("TryPromptToRunTestsTitle", resourceCulture);
            }
        }
        
        internal static string ValidateUserFailure {
            get {
                return ResourceManager.GetString("ValidateUserFailure", resourceCulture);
            }
        }
        
        internal static string ValidateUserSuccess {
            get {
                return ResourceManager.GetString("ValidateUserSuccess", resourceCulture);
            }
        }
        
        internal static string ValidateUserTitle {
            get {
                return ResourceManager.GetString("ValidateUserTitle", resourceCulture);
            }
        }
        
        internal static string WebServiceIsAliveFailure {
            get {
                return ResourceManager.GetString("WebServiceIsAliveFailure", resourceCulture);
            }
        }
        
        internal static string WebServiceIsAliveSuccess {
            get {
                return ResourceManager.GetString("WebServiceIsAliveSuccess", resourceCulture);
            }
        }
        
        internal static string WebServiceIsAliveTitle {
            get {
                return ResourceManager.GetString("WebServiceIsAliveTitle", resourceCulture);
            }
        }
        
        internal static string FENMEROConnectivityResolutionFileNotExist {
            get {
                return ResourceManager.GetString("FENMEROConnectivityResolutionFileNotExist", resourceCulture);
            }
        }
        
        internal static string FENMEROConnectivityResolutionsError {
            get {
                return ResourceManager.GetString("FENMEROConnectivityResolutionsError", resourceCulture);
            }
        }
    }
}
