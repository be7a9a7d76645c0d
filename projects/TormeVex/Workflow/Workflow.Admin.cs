using System.IO;
using System.Xml.Serialization;

namespace TormeVex
{
    public partial class Workflow
    {
        /// <summary>The workflow template as XML, as the web service hands it to the client.</summary>
        public string GetSerialization()
        {
            using (StringWriter writer = new StringWriter())
            {
                new XmlSerializer(typeof(Workflow)).Serialize(writer, this);
                return writer.ToString();
            }
        }
    }
}
