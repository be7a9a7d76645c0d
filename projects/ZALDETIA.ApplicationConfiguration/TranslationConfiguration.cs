using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using TormeVex.Security;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// This configuration defines all the stings that are generated in our custom code that need to be translated when 
    /// they are displayed to an end user. Sections contained in this configuration are:
    /// <list type="Bullet">
    /// <item>Invoice Header</item>    
    /// <item>Quoting</item>
    /// <item>Things parsed out of the <see cref="ClientConfiguration"/></item>
    /// <item>Database User Interface</item>
    /// </list>
    /// </summary>
    public class TranslationConfiguration
    {
        #region Private member variables
        // Invoice Header strings.
        private string m_CustomerPriceNamePriceSuffix;
        // Things parsed out of the ClientConfiguration strings
        private string m_ManufacturerPrice;

        // Quoting strings
        private string m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain;
        /// <summary>
        /// Kept apart from ThisQuoteIsReadOnly; each is filled only by its own exact key in
        /// ProcessStandardConfigurationSetting, so the two texts can differ.
        /// </summary>
        private string m_ThisQuoteIsReadOnly2;
        private string m_YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly;
        private string m_QuoteNotSynchronized;
        private string m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges;
        private string m_TheQuoteCouldNotBeFound;
        private string m_ThisQuoteIsReadOnly;
        private string m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave;
        private string m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote;
        private string m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote;
        private string m_QuotesErrors;
        private string m_QuotesWithErrors;
        private string m_CreatingNewQuote;
        private string m_InitializingQuoteDetails;
        private string m_QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue;
        private string m_QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly;

        // Database User interface
        private string m_InvalidNewClientGroupingType;
        private string m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList;
        #endregion

        #region Public properties (translatable strings)

        /// <summary>
        /// Invoice header, name of the third tab with the client visible hyperlink that pulls in the client's current pricing.
        /// </summary>
        public string CustomerPriceNamePriceSuffix
        {
            get { return m_CustomerPriceNamePriceSuffix; }
        }

        /// <summary>
        /// Label for the custom price column that is parsed out of the client configuration.
        /// </summary>
        public string ManufacturerPrice
        {
            get { return m_ManufacturerPrice; }
        }

        /// <summary>
        /// Message displayed to the end user when the <see cref="ProductManager"/> is at its capicity for the current license.
        /// </summary>
        public string ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain
        {
            get { return m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain; }
        }

        /// <summary>
        /// Message displayed in a message box when the end user opens a <see cref="Quote"/> in read only mode.
        /// </summary>
        public string ThisQuoteIsReadOnly2
        {
            get { return m_ThisQuoteIsReadOnly2; }
        }

        /// <summary>
        /// Message displayed in a message box when an end user chooses to sync a quote.
        /// </summary>
        public string QuoteNotSynchronized
        {
            get { return m_QuoteNotSynchronized; }
        }

        /// <summary>
        /// Message displayed when there are unsaved changes in the quote and the end user is performing an 
        /// action that will reset the quote.
        /// </summary>
        public string AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges
        {
            get { return m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges; }
        }

        /// <summary>
        /// Message displayed when a quote cannot be found at the server.
        /// </summary>
        public string TheQuoteCouldNotBeFound
        {
            get { return m_TheQuoteCouldNotBeFound; }
        }

        /// <summary>
        /// Message displayed when a quote has been opened in read only mode.
        /// </summary>
        public string ThisQuoteIsReadOnly
        {
            get { return m_ThisQuoteIsReadOnly; }
        }

        /// <summary>
        /// Message displayed to the end user when a template reference an item in an 
        /// <see cref="ItemMaster"/> that is not synchronized locally.
        /// </summary>
        public string ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave
        {
            get { return m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave; }
        }

        /// <summary>
        /// Set only when the translation file has a key that matches this name exactly, character
        /// for character, otherwise it stays empty.
        /// </summary>
        public string TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote
        {
            get { return m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote; }
        }
        public string TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote
        {
            get { return m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote; }
        }

        /// <summary>
        /// QuotesErrors and QuotesWithErrors are separate keys, and a file that supplies only one
        /// leaves the other empty.
        /// </summary>
        public string QuotesErrors
        {
            get { return m_QuotesErrors; }
        }

        public string YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly
        {
            get { return m_YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly; }
        }

        public string QuotesWithErrors
        {
            get { return m_QuotesWithErrors; }
        }

        public string CreatingNewQuote
        {
            get { return m_CreatingNewQuote; }
        }

        public string InitializingQuoteDetails
        {
            get { return m_InitializingQuoteDetails; }
        }

        public string QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue
        {
            get { return m_QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue; }
        }

        public string QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly
        {
            get { return m_QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly; }
        }

        /// <summary>
        /// Description of a problem that may occur when users specify the type of client group to use when working in the database UI.
        /// </summary>
        public string InvalidNewClientGroupingType
        {
            get { return m_InvalidNewClientGroupingType; }
        }

        /// <summary>
        /// Another error string that occurs when the user is defining the type of client group to use when working in the database UI.
        /// </summary>
        public string AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList
        {
            get { return m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList; }
        }

        /// <summary>
        /// Message box text displayed when an end user is prevented from performing an action because they 
        /// cannot retrieve a catalog version from the server.
        /// </summary>
        public string YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable { get; private set; }
        #endregion

        /// <summary>
        /// Default constructor.
        /// </summary>
        public TranslationConfiguration()
        {

        }

        /// <summary>
        /// Resets all translated strings to empty.
        /// </summary>
        private void ClearConfig()
        {
            m_CustomerPriceNamePriceSuffix = string.Empty;
            m_ManufacturerPrice = string.Empty;
            // Every field is reset to empty rather than left null, so a culture with no folder or
            // no file gives empty strings and never null.
            m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain = string.Empty;
            m_ThisQuoteIsReadOnly2 = string.Empty;
            m_YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly = string.Empty;
            m_QuoteNotSynchronized = string.Empty;
            m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges = string.Empty;
            m_TheQuoteCouldNotBeFound = string.Empty;
            m_ThisQuoteIsReadOnly = string.Empty;
            m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave = string.Empty;
            m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote = string.Empty;
            m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote = string.Empty;
            m_QuotesErrors = string.Empty;
            m_QuotesWithErrors = string.Empty;
            m_CreatingNewQuote = string.Empty;
            m_InitializingQuoteDetails = string.Empty;
            m_QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue = string.Empty;
            m_QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly = string.Empty;
            m_InvalidNewClientGroupingType = string.Empty;
            m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList = string.Empty;
            // The auto-property must be reset here as well, or it would stay null when the file
            // lacks its key.
            YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable = string.Empty;
        }

        /// <summary>
        /// Parameterized constructor.
        /// </summary>
        /// <param name="culture">Locale ID to use when loading the translated string resources.</param>
        public TranslationConfiguration(string culture)
        {
            // Clearing has to come before loading, since a key that is missing from the file is
            // never assigned and keeps this empty default.
            ClearConfig();

            // Load the translated strings from the localization folder of the culture.
            DirectoryInfo oDirectoryInfo = new DirectoryInfo(Path.Combine("Localizations", culture));
            // A missing culture folder is not an error; the object is simply left with every
            // string empty.
            if (oDirectoryInfo.Exists == true)
            {
                Dictionary<string, string> oConfigHashtable = new Dictionary<string, string>();
                Dictionary<string, string> oSpecificationsHashtable = new Dictionary<string,string>();
                FileInfo[] InputFiles;

                // Only this exact file name is read, and GetFiles gives an empty array when it is
                // absent, so the Length check below guards the decrypt call.
                InputFiles = oDirectoryInfo.GetFiles("TranslationStrings.xml");

                Encryption oEncryption = new Encryption();
                if (InputFiles.Length > 0)
                {
                    // The first list is passed empty, and only the first output dictionary is
                    // used; the second is received and then ignored.
                    oEncryption.DecryptAndUpdateIPWithXmlTextReader(new List<FileInfo>(), InputFiles.ToList(), out oConfigHashtable, out oSpecificationsHashtable);
                    // parse out each string, line by line
                    foreach (KeyValuePair<string, string> configurationSetting in oConfigHashtable)
                    {
                        //Regular interface elements
                        ProcessStandardConfigurationSetting(configurationSetting.Key, configurationSetting.Value);
                    }
                }
            }

        }

        /// <summary>
        /// Processes the standard configuration setting.
        /// </summary>
        /// <param name="Name">The name.</param>
        /// <param name="sValue">The s value.</param>
        private void ProcessStandardConfigurationSetting(String Name, String sValue)
        {
            // Matching is exact and case sensitive. Unknown keys fall through without any effect,
            // so a misspelt key in the file leaves its string empty without warning.
            switch (Name)
            {
                case "YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable":
                    YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable = sValue;
                    break;

                #region Database UserInterface Section
                case "AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList":
                    m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList = sValue;
                    break;
                case "InvalidNewClientGroupingType":
                    m_InvalidNewClientGroupingType = sValue;
                    break;
                #endregion

                #region Quoting section
                case "InitializingQuoteDetails":
                    m_InitializingQuoteDetails = sValue;
                    break;
                case "CreatingNewQuote":
                    m_CreatingNewQuote = sValue;
                    break;
                case "QuotesWithErrors":
                    m_QuotesWithErrors = sValue;
                    break;
                case "QuotesErrors":
                    m_QuotesErrors = sValue;
                    break;
                case "TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote":
                    m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote = sValue;
                    break;
                case "TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote":
                    m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote = sValue;
                    break;
                case "ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave":
                    m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave = sValue;
                    break;
                case "ThisQuoteIsReadOnly":
                    m_ThisQuoteIsReadOnly = sValue;
                    break;
                case "TheQuoteCouldNotBeFound":
                    m_TheQuoteCouldNotBeFound = sValue;
                    break;
                case "QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue":
                    m_QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue = sValue;
                    break;
                case "AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges":
                    m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges = sValue;
                    break;
                case "QuoteNotSynchronized":
                    m_QuoteNotSynchronized = sValue;
                    break;
                case "YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly":
                    m_YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly = sValue;
                    break;
                case "ThisQuoteIsReadOnly2":
                    m_ThisQuoteIsReadOnly2 = sValue;
                    break;
                case "QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly":
                    m_QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly = sValue;
                    break;
                case "ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain":
                    m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain = sValue;
                    break;
                #endregion
                #region Client Name Related Section
                case "ManufacturerPrice":
                    m_ManufacturerPrice = sValue;
                    break;
                #endregion
                #region Invoice Header Section
                case "CustomerPriceNamePriceSuffix":
                    m_CustomerPriceNamePriceSuffix = sValue;
                    break;
                #endregion
            }
        }
    }
}
