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
        public void AnInvalidDocumentIsReportedAndKeptAsItWas()
        {
            string updated = null;
            string said = MessageBoxCloser.Run(() => updated = new ProductGroupHelper().UpdateGlobalChangesSeriesXML("<GlobalChangesSeries>", null));

            Assert.Equal("<GlobalChangesSeries>", updated);
            Assert.Equal("The format of the xml is invalid. Please correct before trying to add Product Group information.", said);
        }
    }
}
