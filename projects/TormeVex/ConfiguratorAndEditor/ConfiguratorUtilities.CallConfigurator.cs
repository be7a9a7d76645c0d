using System.Linq;
using System.Xml.Linq;
using TormeVex.Quotation;

namespace TormeVex.ConfiguratorAndEditor
{
    public static partial class ConfiguratorUtilities
    {
        /// <summary>
        /// A changes XML holding one message: &lt;Changes&gt;&lt;Change Value=".." ErrorLevel="n" Message=".."/&gt;&lt;/Changes&gt;
        /// (the level is the second attribute, where the stock unit update reads it).
        /// </summary>
        public static string GenerateErrorXml(string value, PKConversionErrorLevelsCommonLibrary level, string message)
        {
            return new XElement("Changes",
                new XElement("Change",
                    new XAttribute("Value", value ?? string.Empty),
                    new XAttribute("ErrorLevel", (int)level),
                    new XAttribute("Message", message ?? string.Empty))).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>Whether a changes XML holds a message of the level.</summary>
        public static bool HasMessage(string changesXml, PKConversionErrorLevelsCommonLibrary level)
        {
            if (string.IsNullOrEmpty(changesXml))
                return false;
            return XElement.Parse(changesXml).Elements()
                .Any(change => (string)change.Attribute("ErrorLevel") == ((int)level).ToString());
        }

        /// <summary>The BOMs the configurator wrote into the master's line items, each under its line's ID, at every level.</summary>
        public static string GetMultiLevelBomXml(clsLineItemMaster lineItemMaster)
        {
            XElement root = new XElement("MultiLevelBOM");
            foreach (clsLineItem item in lineItemMaster.GetAllLineItems())
            {
                if (string.IsNullOrEmpty(item.BOMXML))
                    continue;
                root.Add(new XElement("LineItem", new XAttribute("ID", item.LineItemID), XElement.Parse(item.BOMXML)));
            }
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
