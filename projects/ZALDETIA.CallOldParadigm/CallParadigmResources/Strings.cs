/*
 * Exposes strongly typed accessors for this assembly's localized captions and messages. A single
 * static ResourceManager, built on first use of the class, looks up each string by its resource
 * key in the embedded Strings resource. An optional Culture chooses which localized set is read,
 * and each property does a fresh lookup every time it is read.
 */
namespace ZALDETIA.CallParadigmResources
{
    /// <summary>The configurator bridge's messages and captions (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// The base name must match the embedded resource's manifest name in this assembly, or
        /// every GetString call throws MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.CallParadigmResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Left null, each lookup uses the current thread's UI culture. Set, it applies to every
        /// later read of every property here, since it is static.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// Each property passes its own name as the key, so renaming a property means renaming the
        /// resx entry too. A key absent from the resources reads as null, not as an exception.
        /// </summary>
        public static string CopyingLineItem { get { return resourceManager.GetString("CopyingLineItem", Culture); } }

        public static string EditLineItem { get { return resourceManager.GetString("EditLineItem", Culture); } }

        public static string FailedToAddLineItemCauseMissingUnitConfig { get { return resourceManager.GetString("FailedToAddLineItemCauseMissingUnitConfig", Culture); } }

        public static string LineItemMasterCopyParamNotSet { get { return resourceManager.GetString("LineItemMasterCopyParamNotSet", Culture); } }

        public static string LoadFailedMessageForAppDomain { get { return resourceManager.GetString("LoadFailedMessageForAppDomain", Culture); } }

        public static string LoadFailedMessageForAssemblyName { get { return resourceManager.GetString("LoadFailedMessageForAssemblyName", Culture); } }

        public static string LoadFailedMessageForAssemblyPath { get { return resourceManager.GetString("LoadFailedMessageForAssemblyPath", Culture); } }

        public static string LoadFailedMessageForCastInAppDomain { get { return resourceManager.GetString("LoadFailedMessageForCastInAppDomain", Culture); } }

        public static string LoadFailedMessageForCastInAssemblyName { get { return resourceManager.GetString("LoadFailedMessageForCastInAssemblyName", Culture); } }

        public static string LoadFailedMessageForCastInAssemblyPath { get { return resourceManager.GetString("LoadFailedMessageForCastInAssemblyPath", Culture); } }

        public static string LoadFailedMessageForClassInAppDomain { get { return resourceManager.GetString("LoadFailedMessageForClassInAppDomain", Culture); } }

        public static string LoadFailedMessageForClassInAssemblyName { get { return resourceManager.GetString("LoadFailedMessageForClassInAssemblyName", Culture); } }

        public static string LoadFailedMessageForClassInAssemblyPath { get { return resourceManager.GetString("LoadFailedMessageForClassInAssemblyPath", Culture); } }

        public static string MissingTransformationReleaseMessage { get { return resourceManager.GetString("MissingTransformationReleaseMessage", Culture); } }

        public static string NewLineItem { get { return resourceManager.GetString("NewLineItem", Culture); } }

        public static string PKMissingFile { get { return resourceManager.GetString("PKMissingFile", Culture); } }

        public static string RemoteMode { get { return resourceManager.GetString("RemoteMode", Culture); } }

        public static string TheEditUnitPKVersionMissingRequiredfiles { get { return resourceManager.GetString("TheEditUnitPKVersionMissingRequiredfiles", Culture); } }

        public static string TransformationRequiredOnEditMessage { get { return resourceManager.GetString("TransformationRequiredOnEditMessage", Culture); } }
    }
}
