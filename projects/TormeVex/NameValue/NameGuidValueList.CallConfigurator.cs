/*
 * Passes this list to ModelData, which writes it as XML text and reads such text back into it.
 */
namespace TormeVex.NameValue
{
    /// <summary>Names with their Guid IDs and values.</summary>
    public class NameGuidValueList : System.Collections.Generic.List<NameGuidValue>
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
