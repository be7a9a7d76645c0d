/*
 * Looks up the contact tabs' display texts by key in the resources embedded in this assembly under
 * ZALDETIA.Contacts.ContactsResources.Strings. Each property runs a fresh lookup every time it is
 * read, so a change to Culture affects the next read.
 */
namespace ZALDETIA.Contacts.ContactsResources
{
    /// <summary>The contact tabs' display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.Contacts.ContactsResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Null, the default, makes GetString use the current UI culture; set it before reading a
        /// property to get another language's text.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string SelectingNewPricingProfileWillOverrideCurrentPricingPreferenceValues { get { return resourceManager.GetString("SelectingNewPricingProfileWillOverrideCurrentPricingPreferenceValues", Culture); } }

        public static string YouDidNotSelectAnyPricingProfile { get { return resourceManager.GetString("YouDidNotSelectAnyPricingProfile", Culture); } }

        public static string ANameAndAValidPostalCodeAreRequired { get { return resourceManager.GetString("ANameAndAValidPostalCodeAreRequired", Culture); } }

        public static string ANameIsRequired { get { return resourceManager.GetString("ANameIsRequired", Culture); } }

        public static string PreferencesMustBePercentages { get { return resourceManager.GetString("PreferencesMustBePercentages", Culture); } }
    }
}
