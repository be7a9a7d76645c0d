using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The fields a Braberen view shows, in order (its DefinitionXML).</summary>
    public class BraberenViewFields : List<string>
    {
        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }
    }
}
