namespace TormeVex.NameValue
{
    public partial class NameIDList
    {
        /// <summary>The list as text, which LoadSerialization reads back.</summary>
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
