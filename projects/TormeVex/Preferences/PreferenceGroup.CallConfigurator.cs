namespace WeltaRia.Data
{
    public partial class PreferenceGroup
    {
        /// <summary>The group a configurator in another AppDomain wrote as XML (its plain members).</summary>
        public static PreferenceGroup LoadSerialization(string serialization)
        {
            PreferenceGroup group = new PreferenceGroup();
            TormeVex.ModelData.FromXml(group, serialization);
            return group;
        }
    }
}
