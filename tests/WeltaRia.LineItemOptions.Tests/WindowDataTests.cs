using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.LineItemOptions.Tests
{
    public class WindowDataTests
    {
        [Fact]
        public void AWindowWithoutItsDescriptiveNodes_GivesOnlyTheWindowDataItHas()
        {
            Guid lineItem = Guid.NewGuid(), window = Guid.NewGuid();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<unitconfiguration><windowgroupings><windowgrouping><id Value='" + lineItem + "'/><windows><window><id Value='" + window + "'/></window></windows></windowgrouping></windowgroupings>" +
                "<windowsets><windowset><id Value='" + Guid.NewGuid() + "'/><wsname Value='WS'/><wsdisplayname Value='Set'/><wsid Value='7'/>" +
                "<windows><window><id Value='" + window + "'/><width Value='30'/><producttype Value='Casement'/></window></windows></windowset></windowsets></unitconfiguration>");
            LineItemOptionsConfig config = new LineItemOptionsConfig(null, true, false);
            XmlDocument configXml = new XmlDocument();
            configXml.LoadXml("<LineItemOptionsConfiguration IncludeQuestionsData='true' IncludeOtherWindowData='true'/>");
            config.ProcessConfigXML(configXml.DocumentElement);
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();

            LineItemOptions.ProcessLineItemOptions(new List<Guid> { lineItem }, doc, config, 3,
                new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService), table);

            Assert.Equal(new[] { "Product Type=Casement", "Width=30", "Windowset Backend Name=WS", "Windowset Display Name=Set" },
                table.Rows.Cast<DataRow>().Where(r => (string)r["QuestionGroup"] == "Window Data").Select(r => r["question"] + "=" + r["answer"]));
        }
    }
}
