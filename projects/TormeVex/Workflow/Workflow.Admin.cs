namespace TormeVex
{
    public partial class Workflow
    {
        /// <summary>The workflow template as XML, as the web service hands it to the client.</summary>
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
