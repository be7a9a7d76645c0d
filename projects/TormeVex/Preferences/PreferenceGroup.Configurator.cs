namespace WeltaRia.Data
{
    public partial class PreferenceGroup
    {
        /// <summary>The group as text, which LoadSerialization reads back.</summary>
        public string GetSerialization()
        {
            return TormeVex.ModelData.ToXml(this);
        }
    }
}
