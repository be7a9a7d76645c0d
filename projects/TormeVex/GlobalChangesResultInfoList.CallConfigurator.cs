namespace TormeVex
{
    /// <summary>What a global change did to each line.</summary>
    public partial class GlobalChangesResultInfoList
    {
        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
