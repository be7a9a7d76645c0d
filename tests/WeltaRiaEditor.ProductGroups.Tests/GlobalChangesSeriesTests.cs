/*
 * Exercises ProductGroupHelper.UpdateGlobalChangesSeriesXML, which rebuilds a GlobalChangesSeries
 * document's ProductGroupWSIDS block from the window sets its series list. With no window sets,
 * the old block is dropped. When the window sets' groups can't be read, or the input is malformed,
 * the input comes back unchanged and a message is shown. MessageBoxCloser.Run returns the text of
 * that message, which the tests compare exactly.
 */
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

            // No series lists a WSIDS element, so a null connection is enough. The result has no
            // XML declaration and ends with a single "\n".
            string updated = new ProductGroupHelper().UpdateGlobalChangesSeriesXML(xml, null);

            Assert.Equal("<GlobalChangesSeries><SeriesList><Series><Name>S1</Name></Series></SeriesList></GlobalChangesSeries>\n", updated);
        }

        [Fact]
        public void ASeriesWhoseWindowSetsGroupsCannotBeReadIsReportedAndKeptAsItWas()
        {
            string xml = "<GlobalChangesSeries><SeriesList><Series><WSIDS><WSID>3</WSID><WSID>1</WSID></WSIDS></Series></SeriesList>"
                + "<ProductGroupWSIDS><WSID><ID>3</ID><ProductGroups><ProductGroup>Stock</ProductGroup></ProductGroups></WSID></ProductGroupWSIDS></GlobalChangesSeries>";
            // No PK database here: the window sets' groups cannot be read.
            var database = new System.Data.SqlClient.SqlConnection("Data Source=127.0.0.1,1;Initial Catalog=PK;Connect Timeout=2;User ID=pk;Password=pk");

            string updated = null;
            // The helper's return value is kept through the closure, since Run returns the message
            // text instead.
            string said = MessageBoxCloser.Run(() => updated = new ProductGroupHelper().UpdateGlobalChangesSeriesXML(xml, database));

            Assert.Equal(xml, updated);
            Assert.Equal("Invalid WSID present. Please correct before trying to add Product Group information.", said);
        }

        [Fact]
        public void AnInvalidDocumentIsReportedAndKeptAsItWas()
        {
            string updated = null;
            // The root element is never closed, so the document can't be parsed.
            string said = MessageBoxCloser.Run(() => updated = new ProductGroupHelper().UpdateGlobalChangesSeriesXML("<GlobalChangesSeries>", null));

            Assert.Equal("<GlobalChangesSeries>", updated);
            Assert.Equal("The format of the xml is invalid. Please correct before trying to add Product Group information.", said);
        }
    }
}
