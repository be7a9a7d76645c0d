namespace ZALDETIA.View
{
    /// <summary>A view field whose value is read at an XPath of an XML column (the quote header, a line item's extra data).</summary>
    public class XmlViewField : ViewField
    {
        public string XPath { get; set; } = string.Empty;
    }
}
