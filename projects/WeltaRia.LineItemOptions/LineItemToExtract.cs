using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>A line item whose BOM is extracted; an empty BOMXML is read from the database.</summary>
    public class LineItemToExtract
    {
        public LineItemToExtract(Guid lineItemID, string bomXML)
        {
            LineItemID = lineItemID;
            BOMXML = bomXML;
        }

        public Guid LineItemID { get; set; }
        public string BOMXML { get; set; }
    }
}
