/*
 * Passes this list and the text to ModelData.FromXml, pairing GetSerialization.
 */
namespace TormeVex.NameValue
{
    public partial class NameIDList
    {
        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
