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

        static List<DataRow> Run(string window, string attributes)
        {
            Guid lineItem = Guid.NewGuid(), id = Guid.NewGuid();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<unitconfiguration><windowgroupings><windowgrouping><id Value='" + lineItem + "'/><windows><window><id Value='" + id + "'/></window></windows></windowgrouping></windowgroupings>" +
                "<windowsets><windowset><id Value='" + Guid.NewGuid() + "'/><wsname Value='WS'/><wsdisplayname Value='Set'/><wsid Value='7'/>" +
                "<windows><window><id Value='" + id + "'/>" + window + "</window></windows></windowset></windowsets></unitconfiguration>");
            LineItemOptionsConfig config = new LineItemOptionsConfig(null, true, false);
            XmlDocument configXml = new XmlDocument();
            configXml.LoadXml("<LineItemOptionsConfiguration " + attributes + "/>");
            config.ProcessConfigXML(configXml.DocumentElement);
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();
            LineItemOptions.ProcessLineItemOptions(new List<Guid> { lineItem }, doc, config, 3,
                new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService), table);
            return table.Rows.Cast<DataRow>().ToList();
        }

        [Fact]
        public void AGrilleBarTakesThePaneThatHoldsItsMidpoint()
        {
            string pane = "<glass><startx Value='{0}'/><starty Value='0'/><width Value='10'/><height Value='20'/></glass>";
            List<DataRow> rows = Run("<glasses>" + string.Format(pane, 0) + string.Format(pane, 10) + "</glasses><grillepattern><grillebars><grillebar>" +
                "<grillebartype Value='V'/><drawstartx Value='15'/><drawstarty Value='0'/><drawendx Value='15'/><drawendy Value='20'/></grillebar></grillebars></grillepattern>",
                "IncludeGrillePatternData='true'");

            Assert.All(rows.Where(r => (string)r["QuestionGroup"] == "Grille Bar"), r => Assert.Equal(2, r["glassNumber"]));
        }

        [Fact]
        public void ASubunitsGrilleTypeIsWrittenUnderItsSubunitNumberNotAsAMull()
        {
            List<DataRow> rows = Run("<subunits><subunit><grilleapp><displayname Value='Colonial'/></grilleapp></subunit></subunits>",
                "IncludeSubUnitData='true' IncludeGrilleApplicationData='true'");

            DataRow row = Assert.Single(rows, r => (string)r["question"] == "Grille Type");
            Assert.Equal(1, row["SubUnitNumber"]);
            Assert.Equal(DBNull.Value, row["MullNumber"]);
        }
    }
}
