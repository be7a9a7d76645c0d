using System.Collections.Generic;
using System.Xml.Linq;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>
    /// The unit drawings the client already holds (line item master ID and hash code), so that the
    /// server sends only the ones that changed; a new one holds none.
    /// </summary>
    public class QuoteUnitDrawingComparison : Dictionary<string, string>
    {
        public string GetSerialization()
        {
            XElement root = new XElement("QuoteUnitDrawingComparison");
            foreach (KeyValuePair<string, string> held in this)
            {
                root.Add(new XElement("Drawing", new XAttribute("ID", held.Key), new XAttribute("HashCode", held.Value)));
            }
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
