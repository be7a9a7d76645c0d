/*
 * Turns a list of limitations into one XML string, with one limitation element for each item.
 */
using System.Xml.Linq;

namespace WeltaRia
{
    public partial class Limitations
    {
        /// <summary>A line item's limitations as text: each one's message, level and kind.</summary>
        public static string GetSerialization(LimitationList limitations)
        {
            XElement root = new XElement("limitations");
            // An empty list yields a bare limitations root, and the level and type enums are
            // written as their member names.
            foreach (Limitations limitation in limitations)
                root.Add(new XElement("limitation",
                    new XElement("message", limitation.Message),
                    new XElement("level", limitation.LimitationLevel),
                    new XElement("type", limitation.LimitationType)));
            // DisableFormatting keeps the output on a single line with no indentation.
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
