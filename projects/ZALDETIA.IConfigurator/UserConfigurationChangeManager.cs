namespace WeltaRia
{
    /// <summary>The configuration changes a user made in the configurator, kept for the next session.</summary>
    public partial class UserConfigurationChangeManager
    {
        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
