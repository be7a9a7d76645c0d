/*
 * Reads a global change list back from the XML that GetSerialization writes.
 */
namespace TormeVex
{
    public partial class GlobalChangeList
    {
        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
