/*
 * Returns the line-edit screen's captions, button texts and messages by key from this assembly's
 * Strings resources, one read-only property per key. Each getter asks the shared resource manager
 * for its quoted key in the culture held by Culture, so changing Culture changes every string read
 * afterwards. Nothing is formatted or combined here; each property returns one stored text.
 */
namespace ZALDETIA.UpdatePK.resources
{
    /// <summary>The line edit's messages and captions (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// Created once for the class from the embedded Strings resources of this assembly; if the
        /// base name matches none, a lookup throws MissingManifestResourceException instead of
        /// returning text.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.UpdatePK.resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Null leaves lookups to the current thread's UI culture; a set value is shared by every
        /// property and every thread until changed, and a culture without its own entry falls back
        /// to the neutral resources.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// The key is looked up again on every read, since nothing is cached in this class; a key
        /// missing from the resources gives null rather than an exception.
        /// </summary>
        public static string AreYouSureThatYouWouldLikeToWaiveTheFees { get { return resourceManager.GetString("AreYouSureThatYouWouldLikeToWaiveTheFees", Culture); } }

        /// <summary>
        /// The key is the quoted string, not the property name: renaming the property leaves the
        /// lookup working, while editing only the string makes it miss.
        /// </summary>
        public static string CanTFindConfiguratorEntryForThisLineItems { get { return resourceManager.GetString("CanTFindConfiguratorEntryForThisLineItems", Culture); } }

        /// <summary>
        /// CancelButtonHelpText and CancelButtonText are independent keys, as are the Edit and View
        /// pairs further down, so each text can differ per culture.
        /// </summary>
        public static string CancelButtonHelpText { get { return resourceManager.GetString("CancelButtonHelpText", Culture); } }

        public static string CancelButtonText { get { return resourceManager.GetString("CancelButtonText", Culture); } }

        public static string CancelLineCaption { get { return resourceManager.GetString("CancelLineCaption", Culture); } }

        public static string ChangesHaveBeenMadeSinceLastLineLoad { get { return resourceManager.GetString("ChangesHaveBeenMadeSinceLastLineLoad", Culture); } }

        public static string CopyLineCaption { get { return resourceManager.GetString("CopyLineCaption", Culture); } }

        public static string DeleteLineCaption { get { return resourceManager.GetString("DeleteLineCaption", Culture); } }

        public static string EditButtonHelpText { get { return resourceManager.GetString("EditButtonHelpText", Culture); } }

        public static string EditButtonText { get { return resourceManager.GetString("EditButtonText", Culture); } }

        public static string Error { get { return resourceManager.GetString("Error", Culture); } }

        public static string InsertLine { get { return resourceManager.GetString("InsertLine", Culture); } }

        public static string InvalidQuantity { get { return resourceManager.GetString("InvalidQuantity", Culture); } }

        /// <summary>
        /// Text comes back exactly as stored: GetString formats nothing, so any placeholder in it
        /// is left for the caller to fill.
        /// </summary>
        public static string ItWasLockedAt { get { return resourceManager.GetString("ItWasLockedAt", Culture); } }

        public static string LineIsPastLRDAndFeesWillBeAppliedDoYouWantToContinue { get { return resourceManager.GetString("LineIsPastLRDAndFeesWillBeAppliedDoYouWantToContinue", Culture); } }

        public static string LineItemEdit { get { return resourceManager.GetString("LineItemEdit", Culture); } }

        public static string Locked { get { return resourceManager.GetString("Locked", Culture); } }

        /// <summary>
        /// MaxQuantityMessage and MaxQuantityWillCopyMessage are distinct keys; nothing here
        /// chooses between them.
        /// </summary>
        public static string MaxQuantityMessage { get { return resourceManager.GetString("MaxQuantityMessage", Culture); } }

        public static string MaxQuantityWillCopyMessage { get { return resourceManager.GetString("MaxQuantityWillCopyMessage", Culture); } }

        public static string MoreLinesThanCanBeInsertedMessage { get { return resourceManager.GetString("MoreLinesThanCanBeInsertedMessage", Culture); } }

        public static string NewLineCaption { get { return resourceManager.GetString("NewLineCaption", Culture); } }

        public static string NewLineMaxReachedMessage { get { return resourceManager.GetString("NewLineMaxReachedMessage", Culture); } }

        public static string NoMoreLinesCanBeInsertedInThisLocation { get { return resourceManager.GetString("NoMoreLinesCanBeInsertedInThisLocation", Culture); } }

        public static string Notification { get { return resourceManager.GetString("Notification", Culture); } }

        public static string PleaseWait { get { return resourceManager.GetString("PleaseWait", Culture); } }

        public static string TheCalnoVioServerCouldNotBeReached { get { return resourceManager.GetString("TheCalnoVioServerCouldNotBeReached", Culture); } }

        public static string TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments { get { return resourceManager.GetString("TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments", Culture); } }

        public static string ThisLineIsLockedNoChangesWillBeSaved { get { return resourceManager.GetString("ThisLineIsLockedNoChangesWillBeSaved", Culture); } }

        /// <summary>
        /// This key and the next differ in wording and in Sentto against SentTo; lookups match case
        /// exactly by default, so each key must be copied letter for letter.
        /// </summary>
        public static string ThisLineWasAddedAfterTheQuoteWasSentToEngineeringAndCannotBeApprovedOrEditedTheOtherLinesOfThisQuoteMustBeApprovedAndThisQuoteMustBeSentBackToEngineering { get { return resourceManager.GetString("ThisLineWasAddedAfterTheQuoteWasSentToEngineeringAndCannotBeApprovedOrEditedTheOtherLinesOfThisQuoteMustBeApprovedAndThisQuoteMustBeSentBackToEngineering", Culture); } }

        public static string ThisLineWasAddedAfterTheQuoteWasSenttoEngineeringAndCannotBeApprovedButCanBeEditedTheOtherLinesOfThisQuoteMustBeApprovedAndThisQuoteMustBeSentBackToEngineering { get { return resourceManager.GetString("ThisLineWasAddedAfterTheQuoteWasSenttoEngineeringAndCannotBeApprovedButCanBeEditedTheOtherLinesOfThisQuoteMustBeApprovedAndThisQuoteMustBeSentBackToEngineering", Culture); } }

        public static string ThisQuoteIsBeingEditedBy { get { return resourceManager.GetString("ThisQuoteIsBeingEditedBy", Culture); } }

        public static string UpdatePK { get { return resourceManager.GetString("UpdatePK", Culture); } }

        /// <summary>
        /// There is one key for each kind of past date (order, quote, ship), each read separately;
        /// the choice among them is made by whoever reads them.
        /// </summary>
        public static string UpdatePKPastOrderDate { get { return resourceManager.GetString("UpdatePKPastOrderDate", Culture); } }

        public static string UpdatePKPastQuoteDate { get { return resourceManager.GetString("UpdatePKPastQuoteDate", Culture); } }

        public static string UpdatePKPastShipDate { get { return resourceManager.GetString("UpdatePKPastShipDate", Culture); } }

        /// <summary>
        /// Header and message are two keys, so a caption and its body are read and localized apart.
        /// </summary>
        public static string UserMayNeedToCancelApptAfterServiceLineCancelHeader { get { return resourceManager.GetString("UserMayNeedToCancelApptAfterServiceLineCancelHeader", Culture); } }

        public static string UserMayNeedToCancelApptAfterServiceLineCancelMessage { get { return resourceManager.GetString("UserMayNeedToCancelApptAfterServiceLineCancelMessage", Culture); } }

        public static string Validating { get { return resourceManager.GetString("Validating", Culture); } }

        public static string ViewButtonHelpText { get { return resourceManager.GetString("ViewButtonHelpText", Culture); } }

        public static string ViewButtonText { get { return resourceManager.GetString("ViewButtonText", Culture); } }

        /// <summary>
        /// Reading a property twice returns equal text unless Culture changes between the reads.
        /// </summary>
        public static string Warning { get { return resourceManager.GetString("Warning", Culture); } }

        public static string YouCanNotEditCancellationFees { get { return resourceManager.GetString("YouCanNotEditCancellationFees", Culture); } }

        public static string YouCannotDeleteAChargeLineCreatedByAnotherOrganization { get { return resourceManager.GetString("YouCannotDeleteAChargeLineCreatedByAnotherOrganization", Culture); } }

        public static string YouCannotDeleteAServiceLineCreatedByAnotherOrganization { get { return resourceManager.GetString("YouCannotDeleteAServiceLineCreatedByAnotherOrganization", Culture); } }

        public static string YouCannotEditChargeLines { get { return resourceManager.GetString("YouCannotEditChargeLines", Culture); } }

        public static string YouDoNotHaveSecurityToDeleteContractAdjustmentLineItems { get { return resourceManager.GetString("YouDoNotHaveSecurityToDeleteContractAdjustmentLineItems", Culture); } }

        /// <summary>
        /// Adding a message takes both an entry in Strings.resx and a getter here whose quoted key
        /// matches it exactly.
        /// </summary>
        public static string YouMustSelectAPriceBookBeforeAddingANewLineItem { get { return resourceManager.GetString("YouMustSelectAPriceBookBeforeAddingANewLineItem", Culture); } }
    }
}
