/*
 * Collects the trimmed value attribute of every ConvertMeasurement element, at any depth of an XML
 * document, into a list kept in document order. The constructor creates the list before LoadXml
 * parses the string. ProcessTree then visits the root and every descendant and passes each one to
 * ProcessNode.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    public class BaseInvoiceCreatorConfiguration
    {
        private List<string> m_lConvertMeasurement;

        public BaseInvoiceCreatorConfiguration(string sXML)
        {
            m_lConvertMeasurement = new List<string>();

            LoadXml(sXML);
           
        }


        public IReadOnlyList<string> ConvertMeasurementList { get { return m_lConvertMeasurement; } }

        private void LoadXml(string XML)
        {
            System.Xml.XmlDocument oDocument = new System.Xml.XmlDocument();
            oDocument.LoadXml(XML);

            XmlNode ndxConfiguration = oDocument.DocumentElement;

            ProcessTree(ndxConfiguration);


        }

        /// <summary>
        /// The recursion is pre-order, so a node is handled before its children and the list order
        /// matches document order.
        /// </summary>
        private void ProcessTree(XmlNode tree)
        {
            if (tree != null)
            {
                ProcessNode(tree);
                foreach (XmlNode ndx in tree.ChildNodes)
                {
                    ProcessTree(ndx);
                }
            }
        }

        private void ProcessNode(XmlNode node)
        {

            // Nodes without a value attribute, or with only whitespace in it, are skipped. Text
            // and comment nodes have null Attributes, so they are skipped as well.
            if (node.Attributes != null && node.Attributes["value"] != null && node.Attributes["value"].Value.Trim().Length > 0)
            {
                switch (node.Name)
                {
                    case "ConvertMeasurement":
                        // Duplicate values are kept, and each stored value is trimmed.
                        m_lConvertMeasurement.Add(node.Attributes["value"].Value.Trim());
                            break;
                }
                    
            }
        }
    }
}
