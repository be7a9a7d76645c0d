using System.Xml;

namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>A named value exported beside the standard fields; an XML value travels as its node.</summary>
    public class AdditionalField
    {
        public string FieldName { get; set; }
        public string Value { get; set; }
        public bool IsXML { get; set; }
        public XmlNode XMLValue { get; set; }
    }
}
