namespace TormeVex.Preferences
{
    /// <summary>A list of configurator preferences, as a quote or a contact holds them.</summary>
    public partial class clsPreferencesList : System.Collections.Generic.List<clsPreferences>
    {
    }
}
