using System.Collections.Generic;
using System.Xml;

namespace TormeVex
{
    public partial class MultilevelBom
    {
        /// <summary>
        /// The multi-level bills of a BOM's line items (LineItemBOMs/LineItemBOM, else each LineItemBOM
        /// in it, such as a single line's own LineItemBOM) whose Multi is set:
        /// the common bills two levels under CommonBOMS and each window's bills under Windows/*/BOMS,
        /// one wrapper per line item.
        /// </summary>
        public static List<MultilevelBomWrapper> GetMultilevelBillOfMaterialsForLine(string xml)
        {
            List<MultilevelBomWrapper> wrappers = new List<MultilevelBomWrapper>();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            XmlNode lineItemBoms = doc.DocumentElement.SelectSingleNode("LineItemBOMs");
            XmlNodeList lines = lineItemBoms != null ? lineItemBoms.ChildNodes : doc.SelectNodes("//LineItemBOM");
            foreach (XmlNode line in lines)
            {
                XmlAttribute multi = line.Attributes["Multi"];
                if (multi == null || !bool.Parse(multi.Value))
                    continue;
                MultilevelBomWrapper wrapper = new MultilevelBomWrapper { LineItemID = line.Attributes[0].Value };
                foreach (XmlNode bom in line.SelectNodes("CommonBOMS/*/*"))
                    wrapper.CommonAssemblies.Add(Load(bom.OuterXml));
                foreach (XmlNode window in line.SelectNodes("Windows/*"))
                {
                    MultilevelBomList windowBoms = new MultilevelBomList();
                    foreach (XmlNode bom in window.SelectNodes("BOMS/*"))
                        windowBoms.Add(Load(bom.InnerXml));
                    wrapper.WindowAssemblies.Add(windowBoms);
                }
                wrappers.Add(wrapper);
            }
            return wrappers;
        }

        private static MultilevelBom Load(string serialization)
        {
            MultilevelBom bom = new MultilevelBom();
            bom.LoadSerialization(serialization);
            return bom;
        }
    }
}
