/*
 * Reads one header tab's name from an XML element's attributes, along with whether the tab is
 * reset on copy, on alternate or on service order.
 */
using System;
using System.Xml;

namespace CydeTro
{
    public class QuoteHeaderTab
    {
        public string Name { get; set; }
        public bool ResetOnCopy { get; set; }
        public bool ResetOnAlternate { get; set; }
        public bool ResetOnServiceOrder { get; set; }

        public QuoteHeaderTab(XmlNode TabNode)
        {
            // A missing Name attribute throws. A missing flag attribute leaves that flag false,
            // and flag text that isn't true or false makes Boolean.Parse throw.
            Name = TabNode.SelectSingleNode("@Name").InnerText;

            XmlNode xAttribute;
            xAttribute = TabNode.SelectSingleNode("@OnAlt");
            if (xAttribute != null) ResetOnAlternate = Boolean.Parse(xAttribute.InnerText);

            xAttribute = TabNode.SelectSingleNode("@OnCopy");
            if (xAttribute != null) ResetOnCopy = Boolean.Parse(xAttribute.InnerText);

            xAttribute = TabNode.SelectSingleNode("@OnServiceOrder");
            if (xAttribute != null) ResetOnServiceOrder = Boolean.Parse(xAttribute.InnerText);
        }
    }
}
