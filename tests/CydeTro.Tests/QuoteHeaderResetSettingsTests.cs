/*
 * Builds an in-memory settings document holding QuoteHeader reset entries, then checks that
 * QuoteHeaderField and QuoteHeaderTab, each built from one XML node, read a name and three reset
 * flags from that node's attributes. Fields are collected by XPath and keyed by their Name
 * attribute, and the one Tab is read separately. The data also shows the expected parsing: "True"
 * with a capital counts as set, and an absent attribute counts as not set.
 */
using System.Collections.Generic;
using System.Xml;
using Xunit;

namespace CydeTro.Tests
{
    /// <summary>
    /// The quote header fields and tabs that a copy, an alternate or a service order resets, read
    /// from the plug-in's settings as its start-up reads them.
    /// </summary>
    public class QuoteHeaderResetSettingsTests
    {
        /// <summary>
        /// The trailing slash lets an element name be appended to select the children of Reset, so
        /// this path must match the nesting that Settings writes.
        /// </summary>
        private const string ResetPath = "/CONFIGURATION/Applications/Application[@Key='ProgrammingPoints']/QuoteHeader/Reset/";

        private static XmlDocument Settings(string resetEntries)
        {
            XmlDocument xConfig = new XmlDocument();
            xConfig.LoadXml("<CONFIGURATION><Applications><Application Key='ProgrammingPoints'><QuoteHeader><Reset>"
                + resetEntries + "</Reset></QuoteHeader></Application></Applications></CONFIGURATION>");
            return xConfig;
        }

        [Fact]
        public void FieldsToReset_TakeEachFlagFromItsAttribute_AndAMissingOneLeavesItOff()
        {
            XmlDocument xConfig = Settings(
                "<Field Name='PONumber' OnCopy='true' OnAlt='false' OnServiceOrder='True' />" +
                "<Field Name='ShipDate' OnAlt='true' />" +
                "<Tab Name='Shipping' OnCopy='false' OnAlt='true' OnServiceOrder='true' />");

            Dictionary<string, QuoteHeaderField> fields = new Dictionary<string, QuoteHeaderField>();
            // Dictionary.Add throws on a repeated Name, so each Field in the test data needs a
            // distinct name.
            foreach (XmlNode xField in xConfig.SelectNodes(ResetPath + "Field"))
                fields.Add(xField.Attributes["Name"].Value, new QuoteHeaderField(xField));

            QuoteHeaderField poNumber = fields["PONumber"];
            Assert.Equal("PONumber", poNumber.Name);
            Assert.True(poNumber.ResetOnCopy);
            Assert.False(poNumber.ResetOnAlternate);
            // OnServiceOrder was written as "True", so this passing means the flag is read without
            // regard to case.
            Assert.True(poNumber.ResetOnServiceOrder);

            QuoteHeaderField shipDate = fields["ShipDate"];
            Assert.True(shipDate.ResetOnAlternate);
            // ShipDate sets only OnAlt, so these two flags come from attributes that are absent
            // and must default to false.
            Assert.False(shipDate.ResetOnCopy);
            Assert.False(shipDate.ResetOnServiceOrder);

            // SelectSingleNode returns the first matching Tab, and the data holds just one.
            QuoteHeaderTab tab = new QuoteHeaderTab(xConfig.SelectSingleNode(ResetPath + "Tab"));
            Assert.Equal("Shipping", tab.Name);
            Assert.False(tab.ResetOnCopy);
            Assert.True(tab.ResetOnAlternate);
            Assert.True(tab.ResetOnServiceOrder);
        }
    }
}
