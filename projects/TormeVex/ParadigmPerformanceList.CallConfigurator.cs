namespace TormeVex
{
    public partial class ParadigmPerformanceList
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
