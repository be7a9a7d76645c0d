using System.Xml;

namespace WeltaRia.LineItemOptions
{
    /// <summary>One BOM instruction: its name, value and the XML node it came from.</summary>
    public class BomInstructionData
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public XmlNode Instruction { get; set; }
    }
}
