/*
 * Serializes the whole warranty list to XML through ModelData.ToXml.
 */
namespace TormeVex
{
    public partial class WarrantyList
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
