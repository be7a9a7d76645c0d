using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace TormeVex.Scheduling
{
    /// <summary>An assembly's instructions. Serialized as "AssemblyInstructionList" (the element ZALDETIA.SchedulerNET's view tag looks for) holding one
    /// "assemblyinstruction" element (name and value attributes) per instruction.</summary>
    public class AssemblyInstructionList : List<Instruction>
    {
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("AssemblyInstructionList");
            foreach (Instruction instruction in this)
            {
                writer.WriteStartElement("assemblyinstruction");
                writer.WriteAttributeString("name", instruction.Name);
                writer.WriteAttributeString("value", instruction.Value);
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>Adds the instructions found below the node (the element that holds the
        /// GetSerialization output).</summary>
        public void LoadSerialization(XmlNode node)
        {
            foreach (XmlNode item in node.SelectNodes(".//assemblyinstruction"))
            {
                Add(new Instruction
                {
                    Name = item.Attributes["name"]?.Value ?? string.Empty,
                    Value = item.Attributes["value"]?.Value ?? string.Empty
                });
            }
        }
    }
}
