using System.Collections.Generic;
using System.Xml.Linq;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>
    /// The unit configurations the client already holds (line item master ID and hash code), so that the
    /// server sends only the ones that changed; a new one holds none.
    /// </summary>
    public class QuoteUnitConfigurationComparison : Dictionary<string, string>
    {
        public string GetSerialization()
        {
            XElement root = new XElement("QuoteUnitConfigurationComparison");
            foreach (KeyValuePair<string, string> held in this)
            {
                root.Add(new XElement("UnitConfiguration", new XAttribute("ID", held.Key), new XAttribute("HashCode", held.Value)));
            }
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
