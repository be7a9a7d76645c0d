namespace ZALDETIA.AutoloaderLib.Resources
{
    /// <summary>The Autoloader's status texts and messages (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.AutoloaderLib.Resources.Strings", typeof(Strings).Assembly);

        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string AutoloaderDisabledMessage { get { return resourceManager.GetString("AutoloaderDisabledMessage", Culture); } }

        public static string ConnectingToTheServer { get { return resourceManager.GetString("ConnectingToTheServer", Culture); } }

        public static string Copying { get { return resourceManager.GetString("Copying", Culture); } }

        public static string CopyingPKFilesFromCache { get { return resourceManager.GetString("CopyingPKFilesFromCache", Culture); } }

        public static string CopyingPKFilesFromCacheBranded { get { return resourceManager.GetString("CopyingPKFilesFromCacheBranded", Culture); } }

        public static string Downloading { get { return resourceManager.GetString("Downloading", Culture); } }

        public static string DownloadingFromGlobalCache { get { return resourceManager.GetString("DownloadingFromGlobalCache", Culture); } }

        public static string DownloadingFromServer { get { return resourceManager.GetString("DownloadingFromServer", Culture); } }

        public static string DownloadingFromServerIP { get { return resourceManager.GetString("DownloadingFromServerIP", Culture); } }

        public static string FailedToGetImageReleaseVersionFromServer { get { return resourceManager.GetString("FailedToGetImageReleaseVersionFromServer", Culture); } }

        public static string NoImageVersionsAreAvailableToPurge { get { return resourceManager.GetString("NoImageVersionsAreAvailableToPurge", Culture); } }

        public static string Patching { get { return resourceManager.GetString("Patching", Culture); } }

        public static string PatchingThePKFiles { get { return resourceManager.GetString("PatchingThePKFiles", Culture); } }

        public static string PatchingThePKFilesBranded { get { return resourceManager.GetString("PatchingThePKFilesBranded", Culture); } }

        public static string ProductKnowledge { get { return resourceManager.GetString("ProductKnowledge", Culture); } }
    }
}
