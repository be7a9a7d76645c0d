/*
 * Converts a nomenclature test result to XML text and loads it back from such text, both through
 * ModelData.
 */
namespace TormeVex
{
    public partial class NomenclaturePKTestResultData
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            ModelData.FromXml(this, serialization);
        }
    }
}
