namespace TormeVex.Preferences
{
    public partial class clsPreferencesList
    {
        public clsPreferencesList()
        {
        }

        /// <summary>
        /// An empty list that is not null, which the configurator passes for the brand's own preferences. The
        /// flag is not kept: no data access here reads preferences from a brand file.
        /// </summary>
        public clsPreferencesList(bool bUseBrandFile)
        {
        }
    }
}
