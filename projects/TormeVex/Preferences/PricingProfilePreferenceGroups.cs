namespace TormeVex.Preferences
{
    /// <summary>A pricing profile's preferences; GeneralPreferences are those of no brand.</summary>
    public class PricingProfilePreferenceGroups : clsPreferencesList
    {
        public clsPreferencesList GeneralPreferences { get; set; } = new clsPreferencesList();
    }
}
