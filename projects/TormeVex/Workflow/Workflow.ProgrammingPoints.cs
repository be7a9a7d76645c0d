namespace TormeVex
{
    public partial class Workflow
    {
        /// <summary>Reads the workflow template from its XML (GetSerialization's).</summary>
        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
