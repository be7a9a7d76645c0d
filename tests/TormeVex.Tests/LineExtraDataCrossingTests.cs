using System.Linq;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;

namespace TormeVex.Tests
{
    public class LineExtraDataCrossingTests
    {
        [Fact]
        public void ALineBackFromTheConfiguratorKeepsItsExtraData()
        {
            // As the harness's Special Order Unit Types writes it; the fields stand in the extrafields CDATA.
            clsLineItemMaster line = new clsLineItemMaster();
            line.LineItems.Add(new clsLineItem
            {
                ExtraData = "<extradata><extrafields><![CDATA[<clsnamevaluelist><clsnamevalue><name Value=\"Integration_Short_Description\" />"
                    + "<value Value=\"Oak door\" /></clsnamevalue></clsnamevaluelist>]]></extrafields></extradata>"
            });

            // As ZALDETIA.CallOldParadigm's CallConfigurator takes a line back from the configurator's domain: a new line loaded from its serialization.
            clsLineItemMaster back = new clsLineItemMaster();
            back.LoadSerialization(line.GetSerialization());

            Assert.Equal(line.LineItems[0].ExtraData, back.LineItems[0].ExtraData);
            clsNameValue field = Assert.Single(back.LineItems[0].ExtraDataClass.ExtraFields.Cast<clsNameValue>());
            Assert.Equal(("Integration_Short_Description", "Oak door"), (field.Name, field.Value));
        }
    }
}
