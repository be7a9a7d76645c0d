namespace TormeVex
{
    /// <summary>The answers a global change applies to the lines of a quote.</summary>
    public partial class GlobalChangeList
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
