using System;
using System.Collections.Generic;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Class to let you customize information that goes into invoice creation and the invoice database. 
    /// For each of the items in the m_lConvertMeasurement list, there should be an entry in the ItemPriceCalculation and the 
    /// IM_ItemException tables.
    /// These are called ConvertMeasurement_1 through ConvertMeasurement_5
    /// </summary>
    /// <remarks>
    /// User won't specifically specify the number of columns.  In theory, we could do up to ten calcs, but would need to add 
    /// another column to the IM_ItemException and ItemPriceCalculation tables.
    /// </remarks>
    public class BaseInvoiceCreatorConfiguration
    {
        /// <summary>
        /// Order follows document order, so entry n corresponds to ConvertMeasurement_n.
        /// </summary>
        private List<string>            m_lConvertMeasurement;

        public BaseInvoiceCreatorConfiguration(string sXML)
        {
            m_lConvertMeasurement = new List<string>();
            LoadXml(sXML);
        }

        public IReadOnlyList<String> ConvertMeasurementList
        {
            get
            {
                return m_lConvertMeasurement;
            }
        }

        private void LoadXml(string XML)
        {
            XmlDocument doc = new XmlDocument();

            doc.LoadXml(XML);

            XmlNode node = doc.DocumentElement;

            ProcessTree(node);
        }

        private void ProcessTree(XmlNode tree)
        {
            if (tree != null)
            {
                ProcessNode(tree);  //First process the current node

                //now recurse on any child nodes
                foreach (XmlNode node in tree.ChildNodes)
                    ProcessTree(node);
            }
        }

        private void ProcessNode(XmlNode node)
        {

            // Any element named ConvertMeasurement at any depth counts. Blank or missing value
            // attributes are skipped, and duplicates are kept.
            if (node.Attributes != null && node.Attributes["value"] != null && node.Attributes["value"].Value.Trim().Length > 0 && node.Name == "ConvertMeasurement")
                m_lConvertMeasurement.Add(node.Attributes["value"].Value.Trim());
        }
    }
}
