namespace TormeVex
{
    /// <summary>The preference groups a configurator session shows and updates.</summary>
    public partial class PreferenceGroupList
    {
    }
}
