/*
 * Writes the whole group list as text through ModelData.ToXml.
 */
namespace TormeVex
{
    public partial class PreferenceGroupList
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
