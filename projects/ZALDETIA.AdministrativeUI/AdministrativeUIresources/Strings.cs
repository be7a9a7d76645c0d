/*
 * Looks up the administration forms' display texts in the embedded Strings resources, with one
 * static read-only property per text. Every property passes its own key and the shared Culture to
 * a single ResourceManager, so the language that comes back depends on what Culture holds at the
 * moment of the read. Nothing is cached in this class: each read asks the resource manager again,
 * and the manager keeps its own resource sets per culture. Changing Culture therefore takes effect
 * on the next read, with no reset call needed. The class has no instance state, so all access goes
 * through the static members.
 */
namespace ZALDETIA.AdministrativeUI.AdministrativeUIresources
{
    /// <summary>The administration forms' display texts (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// The base name must equal the namespace-qualified name of the embedded Strings resources
        /// in this class's assembly, which typeof(Strings).Assembly supplies. If the two differ,
        /// the first lookup throws MissingManifestResourceException instead of returning text.
        /// Satellite assemblies for other cultures are found relative to this same assembly.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.AdministrativeUI.AdministrativeUIresources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Static and shared by every caller in the process, so setting it switches the language
        /// for all forms at once. When it is left null, GetString uses the current thread's UI
        /// culture, so two threads with different UI cultures can get different texts from the same
        /// property.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// Each key literal must match an entry name in Strings.resx exactly. The property name
        /// plays no part in the lookup, so renaming a property is harmless. Editing only the
        /// literal, though, makes GetString return null for any key that is in no resource set.
        /// </summary>
        public static string ANameIsRequired { get { return resourceManager.GetString("ANameIsRequired", Culture); } }

        public static string CustomerPriceItems { get { return resourceManager.GetString("CustomerPriceItems", Culture); } }

        public static string Default { get { return resourceManager.GetString("Default", Culture); } }

        public static string DirtyData { get { return resourceManager.GetString("DirtyData", Culture); } }

        public static string DoYouWantToSaveYourCurrentChanges { get { return resourceManager.GetString("DoYouWantToSaveYourCurrentChanges", Culture); } }

        public static string DoYouWantToSaveYourCurrentChangesBeforeExiting { get { return resourceManager.GetString("DoYouWantToSaveYourCurrentChangesBeforeExiting", Culture); } }

        public static string Edited { get { return resourceManager.GetString("Edited", Culture); } }

        public static string Error { get { return resourceManager.GetString("Error", Culture); } }

        public static string InvalidCriteria { get { return resourceManager.GetString("InvalidCriteria", Culture); } }

        public static string SaveError { get { return resourceManager.GetString("SaveError", Culture); } }

        public static string TheAreCurrentlyNoLocalesAvailableForTranslation { get { return resourceManager.GetString("TheAreCurrentlyNoLocalesAvailableForTranslation", Culture); } }

        public static string ThereWasAnErrorSavingToTheDatabase { get { return resourceManager.GetString("ThereWasAnErrorSavingToTheDatabase", Culture); } }

        /// <summary>
        /// The text is returned exactly as stored in the resources; any placeholders it holds are
        /// filled in by the caller, not here.
        /// </summary>
        public static string TranslationsForTableNameInLocaleCultureInfo { get { return resourceManager.GetString("TranslationsForTableNameInLocaleCultureInfo", Culture); } }

        public static string ImportTranslations { get { return resourceManager.GetString("ImportTranslations", Culture); } }

        public static string ExportTranslations { get { return resourceManager.GetString("ExportTranslations", Culture); } }

        public static string Import { get { return resourceManager.GetString("Import", Culture); } }

        public static string Export { get { return resourceManager.GetString("Export", Culture); } }

        public static string ChooseTablesLocalesAndAFile { get { return resourceManager.GetString("ChooseTablesLocalesAndAFile", Culture); } }

        public static string TranslationsImported { get { return resourceManager.GetString("TranslationsImported", Culture); } }

        public static string TranslationsExported { get { return resourceManager.GetString("TranslationsExported", Culture); } }

        /// <summary>
        /// The client-editing texts from here on are read the same way. The order of properties in
        /// this class has no effect on lookup, and the .resx entries need not follow it.
        /// </summary>
        public static string AtLeastOneShippingAddressIsRequired { get { return resourceManager.GetString("AtLeastOneShippingAddressIsRequired", Culture); } }

        public static string AutomaticOrderHoldDurationIsInvalid { get { return resourceManager.GetString("AutomaticOrderHoldDurationIsInvalid", Culture); } }

        public static string BillAddrReplaceLabel { get { return resourceManager.GetString("BillAddrReplaceLabel", Culture); } }

        public static string BillCityReplaceLabel { get { return resourceManager.GetString("BillCityReplaceLabel", Culture); } }

        public static string BillCountryReplaceLabel { get { return resourceManager.GetString("BillCountryReplaceLabel", Culture); } }

        public static string BillCountyReplaceLabel { get { return resourceManager.GetString("BillCountyReplaceLabel", Culture); } }

        public static string BillEmailReplaceLabel { get { return resourceManager.GetString("BillEmailReplaceLabel", Culture); } }

        public static string BillFaxReplaceLabel { get { return resourceManager.GetString("BillFaxReplaceLabel", Culture); } }

        public static string BillMobilePhoneReplaceLabel { get { return resourceManager.GetString("BillMobilePhoneReplaceLabel", Culture); } }

        public static string BillNameReplaceLabel { get { return resourceManager.GetString("BillNameReplaceLabel", Culture); } }

        public static string BillPhoneReplaceLabel { get { return resourceManager.GetString("BillPhoneReplaceLabel", Culture); } }

        public static string BillStateReplaceLabel { get { return resourceManager.GetString("BillStateReplaceLabel", Culture); } }

        public static string BillToReplaceLabel { get { return resourceManager.GetString("BillToReplaceLabel", Culture); } }

        public static string BillZipReplaceLabel { get { return resourceManager.GetString("BillZipReplaceLabel", Culture); } }

        public static string BillingNameIsRequiredField { get { return resourceManager.GetString("BillingNameIsRequiredField", Culture); } }

        public static string Client { get { return resourceManager.GetString("Client", Culture); } }

        public static string CreditLimitIsInvalid { get { return resourceManager.GetString("CreditLimitIsInvalid", Culture); } }

        public static string CustomerSpecificFieldsTabName { get { return resourceManager.GetString("CustomerSpecificFieldsTabName", Culture); } }

        public static string Delete { get { return resourceManager.GetString("Delete", Culture); } }

        public static string DeleteCompany { get { return resourceManager.GetString("DeleteCompany", Culture); } }

        public static string DeleteThisShippingAddress { get { return resourceManager.GetString("DeleteThisShippingAddress", Culture); } }

        public static string DoYouWantToDeleteThisDiscount { get { return resourceManager.GetString("DoYouWantToDeleteThisDiscount", Culture); } }

        public static string EditClientGrouping { get { return resourceManager.GetString("EditClientGrouping", Culture); } }

        public static string EditClientSaveAndContinue { get { return resourceManager.GetString("EditClientSaveAndContinue", Culture); } }

        public static string IntegrationIDIsRequiredField { get { return resourceManager.GetString("IntegrationIDIsRequiredField", Culture); } }

        public static string InvalidData { get { return resourceManager.GetString("InvalidData", Culture); } }

        /// <summary>
        /// Even a long key is compared character for character, so shortening or rewording this
        /// literal without changing the resource entry's name loses the text.
        /// </summary>
        public static string LockupIsUsedAndThisRequiresDelayingReleasingTheScreens { get { return resourceManager.GetString("LockupIsUsedAndThisRequiresDelayingReleasingTheScreens", Culture); } }

        public static string MaxDiscountAmount { get { return resourceManager.GetString("MaxDiscountAmount", Culture); } }

        public static string MaxDiscountPercent { get { return resourceManager.GetString("MaxDiscountPercent", Culture); } }

        public static string MaxMarkupAmount { get { return resourceManager.GetString("MaxMarkupAmount", Culture); } }

        public static string MaxMarkupPercent { get { return resourceManager.GetString("MaxMarkupPercent", Culture); } }

        public static string MaximumMarkupAmountIsInvalid { get { return resourceManager.GetString("MaximumMarkupAmountIsInvalid", Culture); } }

        public static string MaximumMarkupPercentageIsInvalid { get { return resourceManager.GetString("MaximumMarkupPercentageIsInvalid", Culture); } }

        public static string MinDiscountAmount { get { return resourceManager.GetString("MinDiscountAmount", Culture); } }

        public static string MinDiscountPercent { get { return resourceManager.GetString("MinDiscountPercent", Culture); } }

        public static string MinMarkupAmount { get { return resourceManager.GetString("MinMarkupAmount", Culture); } }

        public static string MinMarkupPercent { get { return resourceManager.GetString("MinMarkupPercent", Culture); } }

        public static string MinimumMarkupAmountIsInvalid { get { return resourceManager.GetString("MinimumMarkupAmountIsInvalid", Culture); } }

        public static string MinimumMarkupPercentageIsInvalid { get { return resourceManager.GetString("MinimumMarkupPercentageIsInvalid", Culture); } }

        public static string MustBeANumericValue { get { return resourceManager.GetString("MustBeANumericValue", Culture); } }

        public static string NameIsRequiredField { get { return resourceManager.GetString("NameIsRequiredField", Culture); } }

        /// <summary>
        /// The key is used with the spelling written here, as is the matching YesComoboxAnswer key
        /// below. The resource entries must carry the same spelling for either lookup to find its
        /// text.
        /// </summary>
        public static string NoComoboxAnswer { get { return resourceManager.GetString("NoComoboxAnswer", Culture); } }

        public static string ProductionPriorityIsInvalid { get { return resourceManager.GetString("ProductionPriorityIsInvalid", Culture); } }

        public static string RelationshipValidation { get { return resourceManager.GetString("RelationshipValidation", Culture); } }

        public static string SalesTerritoryIsRequiredField { get { return resourceManager.GetString("SalesTerritoryIsRequiredField", Culture); } }

        public static string SaveClient { get { return resourceManager.GetString("SaveClient", Culture); } }

        public static string Tax1IsInvalid { get { return resourceManager.GetString("Tax1IsInvalid", Culture); } }

        public static string Tax2IsInvalid { get { return resourceManager.GetString("Tax2IsInvalid", Culture); } }

        public static string TheAutomaticOrderHoldDurationMayNotBeNegative { get { return resourceManager.GetString("TheAutomaticOrderHoldDurationMayNotBeNegative", Culture); } }

        public static string TheBillEmailCannotBeBlankWhenTheInvoiceMethodIsEmail { get { return resourceManager.GetString("TheBillEmailCannotBeBlankWhenTheInvoiceMethodIsEmail", Culture); } }

        public static string TheBillFaxCannotBeBlankWhenTheInvoiceMethodIsFax { get { return resourceManager.GetString("TheBillFaxCannotBeBlankWhenTheInvoiceMethodIsFax", Culture); } }

        public static string TheDefaultRetentionMustBeANumericValue { get { return resourceManager.GetString("TheDefaultRetentionMustBeANumericValue", Culture); } }

        /// <summary>
        /// The value returned is only a display text; the range check it describes is made wherever
        /// the caller validates input, not in this class.
        /// </summary>
        public static string TheDefaultRetentionMustBeBetween0And100Percent { get { return resourceManager.GetString("TheDefaultRetentionMustBeBetween0And100Percent", Culture); } }

        public static string TheInvoiceEDIClassAndAssemblyFieldsCannotBeBlankWhenTheInvoiceMethodIsEDI { get { return resourceManager.GetString("TheInvoiceEDIClassAndAssemblyFieldsCannotBeBlankWhenTheInvoiceMethodIsEDI", Culture); } }

        public static string TheLockForThisClientHasBeenLost { get { return resourceManager.GetString("TheLockForThisClientHasBeenLost", Culture); } }

        public static string TheOrderAcknowledgementEDIClassAndAssemblyFieldsMustNotBeBlank { get { return resourceManager.GetString("TheOrderAcknowledgementEDIClassAndAssemblyFieldsMustNotBeBlank", Culture); } }

        public static string TheSelectedParentCannotBeTheSameAsTheClientBeingEdited { get { return resourceManager.GetString("TheSelectedParentCannotBeTheSameAsTheClientBeingEdited", Culture); } }

        public static string TheSelectedParentIsInvalidBecauseItIsTheChildOfAnotherClient { get { return resourceManager.GetString("TheSelectedParentIsInvalidBecauseItIsTheChildOfAnotherClient", Culture); } }

        /// <summary>
        /// Reads the translation for the culture in effect at this moment. A caller that keeps the
        /// returned string keeps that language even after Culture is later changed.
        /// </summary>
        public static string ThisClientIsLockedByUserSinceTimeStamp { get { return resourceManager.GetString("ThisClientIsLockedByUserSinceTimeStamp", Culture); } }

        public static string ThisWillOverwriteYourExistingAddressDataContinue { get { return resourceManager.GetString("ThisWillOverwriteYourExistingAddressDataContinue", Culture); } }

        public static string TypeIsRequiredField { get { return resourceManager.GetString("TypeIsRequiredField", Culture); } }

        public static string Validation { get { return resourceManager.GetString("Validation", Culture); } }

        /// <summary>
        /// When the chosen culture has no entry for a key, the resource manager falls back to the
        /// parent culture and then to the neutral resources. A text missing from one translation
        /// therefore shows in the neutral language rather than as null.
        /// </summary>
        public static string YesComoboxAnswer { get { return resourceManager.GetString("YesComoboxAnswer", Culture); } }
    }
}
