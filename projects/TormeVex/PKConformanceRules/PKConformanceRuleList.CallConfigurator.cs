/*
 * Converts the rule list to XML text and loads it back from such text, both through ModelData.
 */
namespace TormeVex.PKConformanceRules
{
    public partial class PKConformanceRuleList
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
