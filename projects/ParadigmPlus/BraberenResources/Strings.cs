namespace WeltaRia.BraberenResources
{
    /// <summary>The quoting client's display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("WeltaRia.BraberenResources.Strings", typeof(Strings).Assembly);

        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string AndCannotBeUnlocked { get { return resourceManager.GetString("AndCannotBeUnlocked", Culture); } }

        public static string CanOnlyViewXMLForCurrentOpenQuote { get { return resourceManager.GetString("CanOnlyViewXMLForCurrentOpenQuote", Culture); } }

        public static string DeleteQuote { get { return resourceManager.GetString("DeleteQuote", Culture); } }

        public static string DoYouWantToDeleteThisQuote { get { return resourceManager.GetString("DoYouWantToDeleteThisQuote", Culture); } }

        public static string DoYouWantToResetTheLastUpdatetimeStampMessage { get { return resourceManager.GetString("DoYouWantToResetTheLastUpdatetimeStampMessage", Culture); } }

        public static string DoYouWantToUnlockThisQuoteMessage { get { return resourceManager.GetString("DoYouWantToUnlockThisQuoteMessage", Culture); } }

        public static string Error { get { return resourceManager.GetString("Error", Culture); } }

        public static string IfYouResetTheLastUpdateTimeStampOutOfDateMessage { get { return resourceManager.GetString("IfYouResetTheLastUpdateTimeStampOutOfDateMessage", Culture); } }

        public static string IfYouUnlockAQuoteChangesCouldBeLostMessage { get { return resourceManager.GetString("IfYouUnlockAQuoteChangesCouldBeLostMessage", Culture); } }

        public static string LastServerUpdateTimestampHasBeenReset { get { return resourceManager.GetString("LastServerUpdateTimestampHasBeenReset", Culture); } }

        public static string PasswordsDoNotMatch { get { return resourceManager.GetString("PasswordsDoNotMatch", Culture); } }

        public static string QuoteEditedByMsg { get { return resourceManager.GetString("QuoteEditedByMsg", Culture); } }

        public static string QuoteHasBeenUnlocked { get { return resourceManager.GetString("QuoteHasBeenUnlocked", Culture); } }

        public static string QuoteLockedTimeMsg { get { return resourceManager.GetString("QuoteLockedTimeMsg", Culture); } }

        public static string ResetLastUpdate { get { return resourceManager.GetString("ResetLastUpdate", Culture); } }

        public static string ResetLock { get { return resourceManager.GetString("ResetLock", Culture); } }

        public static string ThisQuoteIsCurrently { get { return resourceManager.GetString("ThisQuoteIsCurrently", Culture); } }

        public static string ThisQuoteIsCurrentlyOpen { get { return resourceManager.GetString("ThisQuoteIsCurrentlyOpen", Culture); } }
    }
}
