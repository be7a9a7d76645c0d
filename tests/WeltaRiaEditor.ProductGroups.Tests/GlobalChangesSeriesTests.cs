using System.Linq;
using Xunit;

namespace WeltaRiaEditor.ProductGroups.Tests
{
    public class GlobalChangesSeriesTests
    {
        [Fact]
        public void ASeriesListWithoutWindowSetsLosesItsOldProductGroupBlock()
        {
            string xml = "<GlobalChangesSeries><SeriesList><Series><Name>S1</Name></Series></SeriesList>"
                + "<ProductGroupWSIDS><WSID><ID>4</ID></WSID></ProductGroupWSIDS></GlobalChangesSeries>";

            string updated = new ProductGroupHelper().UpdateGlobalChangesSeriesXML(xml, null);

            Assert.Equal("<GlobalChangesSeries><SeriesList><Series><Name>S1</Name></Series></SeriesList></GlobalChangesSeries>\n", updated);
        }

        [Fact]
        public void EachWindowSetOfTheSeriesListGetsOneProductGroupBlockInTheOrderFirstListed()
        {
            string xml = "<GlobalChangesSeries><SeriesList><Series><WSIDS><WSID>3</WSID><WSID>1</WSID></WSIDS></Series>"
                + "<Series><WSIDS><WSID>3</WSID></WSIDS></Series></SeriesList></GlobalChangesSeries>";
            // No PK database here: each window set's groups read as none.
            var database = new System.Data.SqlClient.SqlConnection("Data Source=127.0.0.1,1;Initial Catalog=PK;Connect Timeout=2;User ID=pk;Password=pk");

            var updated = new System.Xml.XmlDocument();
            updated.LoadXml(new ProductGroupHelper().UpdateGlobalChangesSeriesXML(xml, database));

            Assert.Equal(new[] { "3", "1" }, updated.SelectNodes("GlobalChangesSeries/ProductGroupWSIDS/WSID/ID").Cast<System.Xml.XmlNode>().Select(n => n.InnerText));
            Assert.Equal(2, updated.SelectNodes("GlobalChangesSeries/ProductGroupWSIDS/WSID/ProductGroups").Count);
        }

        [Fact]
        public void AnInvalidDocumentIsReportedAndKeptAsItWas()
        {
            string updated = null;
            string said = MessageBoxCloser.Run(() => updated = new ProductGroupHelper().UpdateGlobalChangesSeriesXML("<GlobalChangesSeries>", null));

            Assert.Equal("<GlobalChangesSeries>", updated);
            Assert.Equal("The format of the xml is invalid. Please correct before trying to add Product Group information.", said);
        }
    }
}
