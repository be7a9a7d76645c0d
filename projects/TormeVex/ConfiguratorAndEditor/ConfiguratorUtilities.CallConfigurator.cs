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

        /// <summary>
        /// The BOMs the configurator wrote into the master's line items, at every level, in the form the readers of a BOM
        /// of several lines take (the PK testing, the shared functions, the inventory manager): MultiLevelBillOfMaterials/LineItemBOMs, each line item's LineItemBOM.
        /// </summary>
        public static string GetMultiLevelBomXml(clsLineItemMaster lineItemMaster)
        {
            XElement lineItemBoms = new XElement("LineItemBOMs");
            foreach (clsLineItem item in lineItemMaster.GetAllLineItems())
            {
                if (string.IsNullOrEmpty(item.BOMXML))
                    continue;
                lineItemBoms.Add(XElement.Parse(item.BOMXML));
            }
            return new XElement("MultiLevelBillOfMaterials", lineItemBoms).ToString(SaveOptions.DisableFormatting);
        }
    }
}
