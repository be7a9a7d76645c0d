/*
 * Holds the localized message texts for one culture, read from TranslationStrings.xml in
 * Localizations\<culture> relative to the current working directory. The culture constructor first
 * resets every text to empty. If the directory and file exist, it passes the file to the
 * Encryption helper's DecryptAndUpdateIPWithXmlTextReader call. Each name and value pair that
 * comes back goes to ProcessStandardConfigurationSetting, which stores known names in fields that
 * the read-only properties expose.
 */
using System.Collections.Generic;
using System.Linq;
using System.IO;
using TormeVex.Security;

namespace ZALDETIA.ApplicationConfiguration
{
    public class TranslationConfiguration
    {
        /// <summary>
        /// Each field backs the property of the same name without the m_ prefix. It holds the value
        /// stored under exactly that key, and only ClearConfig and
        /// ProcessStandardConfigurationSetting write it.
        /// </summary>
        string m_CustomerPriceNamePriceSuffix;
        string m_ManufacturerPrice;
        string m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain;
        /// <summary>
        /// ThisQuoteIsReadOnly2 and ThisQuoteIsReadOnly are separate keys and hold separate values.
        /// </summary>
        string m_ThisQuoteIsReadOnly2;
        string m_YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly;
        string m_QuoteNotSynchronized;
        string m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges;
        string m_TheQuoteCouldNotBeFound;
        string m_ThisQuoteIsReadOnly;
        string m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave;
        string m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote;
        string m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote;
        string m_QuotesErrors;
        string m_QuotesWithErrors;
        string m_CreatingNewQuote;
        string m_InitializingQuoteDetails;
        string m_QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue;
        string m_QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly;
        string m_InvalidNewClientGroupingType;
        string m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList;

        /// <summary>
        /// Every property returns its field as stored, with no fallback text. A missing key reads
        /// as an empty string after the culture constructor and as null after the parameterless
        /// one.
        /// </summary>
        public string CustomerPriceNamePriceSuffix
        {
            get { return m_CustomerPriceNamePriceSuffix; }
        }

        public string ManufacturerPrice
        {
            get { return m_ManufacturerPrice; }
        }

        /// <summary>
        /// Values are returned exactly as read; this class does no formatting or substitution on
        /// any text.
        /// </summary>
        public string ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain
        {
            get { return m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain; }
        }

        public string ThisQuoteIsReadOnly2
        {
            get { return m_ThisQuoteIsReadOnly2; }
        }

        public string QuoteNotSynchronized
        {
            get { return m_QuoteNotSynchronized; }
        }

        public string AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges
        {
            get { return m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges; }
        }

        public string TheQuoteCouldNotBeFound
        {
            get { return m_TheQuoteCouldNotBeFound; }
        }

        public string ThisQuoteIsReadOnly
        {
            get { return m_ThisQuoteIsReadOnly; }
        }

        public string ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave
        {
            get { return m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave; }
        }

        public string TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote
        {
            get { return m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote; }
        }

        public string TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote
        {
            get { return m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote; }
        }

        /// <summary>
        /// This is the only auto-property among the texts. Its private setter limits writes to
        /// ClearConfig and the setting dispatcher.
        /// </summary>
        public string YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable { get; private set; }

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

        public string InvalidNewClientGroupingType
        {
            get { return m_InvalidNewClientGroupingType; }
        }

        public string AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList
        {
            get { return m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList; }
        }

        /// <summary>
        /// Sets all twenty fields and the auto-property to empty, so every text is non-null before
        /// the file is read. Because the culture constructor calls this first, a missing directory,
        /// file or key leaves empty strings rather than nulls.
        /// </summary>
        private void ClearConfig()
        {
            m_CustomerPriceNamePriceSuffix = string.Empty;
            m_ManufacturerPrice = string.Empty;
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
            YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable = string.Empty;
        }

        /// <summary>
        /// Nothing is loaded, and the loading members are private. Every text therefore stays null
        /// for the life of the object.
        /// </summary>
        public TranslationConfiguration()
        {
        }

        public TranslationConfiguration(string culture)
        {
            ClearConfig();
            // The relative path resolves against the process's current working directory, and the
            // culture name becomes the folder name; for example, en-US gives Localizations\en-US.
            DirectoryInfo myDir = new DirectoryInfo(@"Localizations\" + culture);

            if (myDir.Exists)
            {
                Dictionary<string, string> m_oStandardConfigurationSetting = new Dictionary<string, string>();
                Dictionary<string, string> m_oGlobalConfigurationSettings = new Dictionary<string, string>();
                // The pattern is an exact file name with no wildcard, so at most one file is found
                // and no other file in the folder is read.
                FileInfo[] oConfigFiles = myDir.GetFiles("TranslationStrings.xml");
                Encryption Decryptor = new Encryption();
                if (oConfigFiles.Length > 0)
                {
                    List<FileInfo> configFilesUnencrypted = new List<FileInfo>();
                    List<FileInfo> configFilesEncrypted = oConfigFiles.ToList();
                    // The found file goes in as the second list. The standard dictionary passed by
                    // ref is what the loop below reads after the call returns.
                    Decryptor.DecryptAndUpdateIPWithXmlTextReader(configFilesUnencrypted, configFilesEncrypted, ref m_oStandardConfigurationSetting,
                        ref m_oGlobalConfigurationSettings);
                    // Pairs are applied in the dictionary's enumeration order. Since keys are
                    // unique, this loop sets each text at most once.
                    foreach (KeyValuePair<string, string> Setting in m_oStandardConfigurationSetting)
                    {
                        ProcessStandardConfigurationSetting(Setting.Key, Setting.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Matches the key case-sensitively against each property name and stores the value
        /// unchanged. An unknown key is ignored, and a text whose key never arrives keeps the empty
        /// value from ClearConfig.
        /// </summary>
        private void ProcessStandardConfigurationSetting(string Name, string sValue)
        {
            switch (Name)
            {
                case "CustomerPriceNamePriceSuffix": m_CustomerPriceNamePriceSuffix = sValue; break;

                case "ManufacturerPrice": m_ManufacturerPrice = sValue; break;

                case "ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain": m_ThereAreCurrentlyCountOpenQuotesCloseSomeQuotesThenTryAgain = sValue; break;

                case "ThisQuoteIsReadOnly2": m_ThisQuoteIsReadOnly2 = sValue; break;

                case "YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly": m_YouDoNotHaveEditTemplateSecurityThereforeThisQuoteIsReadOnly = sValue; break;

                case "QuoteNotSynchronized": m_QuoteNotSynchronized = sValue; break;

                case "AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges": m_AnUnsavedQuoteHasBeenModifiedWouldYouLikeToSaveYourChanges = sValue; break;

                case "TheQuoteCouldNotBeFound": m_TheQuoteCouldNotBeFound = sValue; break;

                case "ThisQuoteIsReadOnly": m_ThisQuoteIsReadOnly = sValue; break;

                case "ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave": m_ThisQuoteDependsOnAtLeastPKVersionWhichYouDoNotHave = sValue; break;

                case "TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote":
                    m_TheVersionsOfTheQuoteOnTheServerAndClientAreNotSynchronizedItIsPossibleThatTheQuoteIsOutOfDateUpdateTheQuoteToGetTheLatestDataFromTheServerDoYouStillWantToFaxTheQuote = sValue; break;

                case "TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote": m_TheAboveQuotesHaveErrorsYouCanViewAndClearTheErrorsByRightClickingOnTheQuote = sValue; break;

                case "QuotesErrors": m_QuotesErrors = sValue; break;

                case "QuotesWithErrors": m_QuotesWithErrors = sValue; break;

                case "CreatingNewQuote": m_CreatingNewQuote = sValue; break;

                case "InitializingQuoteDetails": m_InitializingQuoteDetails = sValue; break;

                case "QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue": m_QuoteNeedsToBeFullyDownloadedFromTheServerBeforePerformingTheRequestedActionContinue = sValue; break;

                case "QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly": m_QuoteHasBeenSentToTheCompletionQueueForShippingItShouldBeProcessedShortly = sValue; break;

                case "InvalidNewClientGroupingType": m_InvalidNewClientGroupingType = sValue; break;

                case "AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList": m_AClientGroupTypeWithTheSameNameAlreadyExistsPleaseRenameTheGroupTypeOrSelectAnExistingTypeFromTheList = sValue; break;

                // This case writes the auto-property through its private setter rather than a
                // backing field.
                case "YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable": YouCannotCompleteThisActionBecauseCatalogVersionIsNotAvailable = sValue; break;
            }
        }
    }
}
