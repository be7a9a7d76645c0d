namespace TormeVex
{
    public partial class ParadigmPerformanceList
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        /// <summary>Adds the counters of a list that GetSerialization wrote (a configurator's, handed back as text).</summary>
        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
