/*
 * Runs LineItemOptions.ProcessLineItemOptions over a hand-written unit configuration and checks
 * the option rows it writes and the lookups it records. UnitConfiguration joins one window
 * grouping (the line item) to one window set, with wsid 7, through shared window and mull ids.
 * That window holds a visible Color question and a hidden Lock question in a Hardware group.
 * Config builds a LineItemOptionsConfig from raw attribute text. Process runs one line item with
 * quote status 3 into a disconnected-context table.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using WeltaRia.LineItemOptions;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.LineItemOptions.Tests
{
    public class LineItemOptionsTests
    {
        /// <summary>
        /// Fixed ids, so the XML and the assertions agree. Window ties the grouping's window to the
        /// set's window. Mull ties the grouping's mull, the set's mullid and the window's
        /// rightmull.
        /// </summary>
        static readonly Guid LineItem = new Guid("11111111-1111-1111-1111-111111111111");
        static readonly Guid Window = new Guid("22222222-2222-2222-2222-222222222222");
        static readonly Guid Question = new Guid("33333333-3333-3333-3333-333333333333");
        static readonly Guid Answer = new Guid("44444444-4444-4444-4444-444444444444");
        static readonly Guid Mull = new Guid("55555555-5555-5555-5555-555555555555");

        static XmlDocument UnitConfiguration()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(
                "<unitconfiguration>" +
                "<windowgroupings><windowgrouping><id Value='" + LineItem + "'/>" +
                "<windows><window><id Value='" + Window + "'/></window></windows>" +
                "<mulls><mull><id Value='" + Mull + "'/></mull></mulls></windowgrouping></windowgroupings>" +
                "<windowsets><windowset><id Value='66666666-6666-6666-6666-666666666666'/><wsname Value='WS'/><wsdisplayname Value='Set'/><wsid Value='7'/>" +
                "<mulls><mull><mullid Value='" + Mull + "'/><value Value='2.5'/><mulltype Value='1'/></mull></mulls>" +
                "<windows><window><id Value='" + Window + "'/>" +
                "<rightmulls><rightmull Value='" + Mull + "'/></rightmulls>" +
                "<questiongroups><questiongroup><name Value='Hardware'/><questions>" +
                "<question><displayname Value='Color'/><visible Value='true'/><id Value='" + Question + "'/><currentanswerid Value='" + Answer + "'/><answername Value='White'/></question>" +
                "<question><displayname Value='Lock'/><visible Value='false'/><id Value='" + Guid.NewGuid() + "'/><answername Value='Keyed'/></question>" +
                "</questions></questiongroup></questiongroups></window></windows></windowset></windowsets></unitconfiguration>");
            return doc;
        }

        static LineItemOptionsConfig Config(string attributes)
        {
            LineItemOptionsConfig config = new LineItemOptionsConfig(null, true, false);
            XmlDocument doc = new XmlDocument();
            // The attribute text is spliced into the element as it stands, so it must be
            // well-formed XML attributes; otherwise LoadXml throws.
            doc.LoadXml("<LineItemOptionsConfiguration " + attributes + "/>");
            config.ProcessConfigXML(doc.DocumentElement);
            return config;
        }

        static DataTable Process(LineItemOptionsConfig config, BrandParadigmPlusVersionDatabaseInfo info)
        {
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();
            // The quote status 3 passed here is copied into each row's QuoteStatus column.
            LineItemOptions.ProcessLineItemOptions(new List<Guid> { LineItem }, UnitConfiguration(), config, 3, info, table);
            return table;
        }

        [Fact]
        public void QuestionsOfGroupedWindowBecomeOptionRowsWithPendingBackendLookup()
        {
            BrandParadigmPlusVersionDatabaseInfo info = new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService);
            // Only the visible Color question gives a row. Asking for backend names queues one
            // WindowQnA lookup keyed by the question id, which holds the row it will fill.
            DataTable table = Process(Config("IncludeQuestionsData='true' PopulateBackendName='true'"), info);

            DataRow row = Assert.Single(table.Rows.Cast<DataRow>());
            Assert.Equal("Hardware", row["QuestionGroup"]);
            Assert.Equal("Color", row["question"]);
            Assert.Equal("White", row["answer"]);
            Assert.Equal(LineItem, row["lineItemID"]);
            Assert.Equal(7, row["WindowSetID"]);
            Assert.Equal(3, row["QuoteStatus"]);

            BrandedParadigmPlusDatabaseInfo lookup = Assert.Single(info.DatabaseInfosFlat);
            Assert.Equal(BrandedParadigmPlusDatabaseInfoType.WindowQnA, lookup.InfoType);
            Assert.Equal(Question, lookup.QuestionID);
            Assert.Same(row, Assert.Single(lookup.AffectedDataRows));
        }

        [Fact]
        public void InvisibleQuestionListedInConfigIsExported()
        {
            BrandParadigmPlusVersionDatabaseInfo info = new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService);
            // Lock is hidden but appears in the ';'-separated list, so it is exported. Hinge
            // matches no question and adds nothing, and without PopulateBackendName no lookup is
            // queued.
            DataTable table = Process(Config("IncludeQuestionsData='true' InvisibleQuestionDelimiter=';' InvisibleQuestions='Lock;Hinge'"), info);

            Assert.Equal(new[] { "Color", "Lock" }, table.Rows.Cast<DataRow>().Select(r => (string)r["question"]).ToArray());
            Assert.Empty(info.DatabaseInfosFlat);
        }

        /// <summary>
        /// A unit's templates, with their IDs to be named by the server: each is looked up by its own
        /// template type but the base product type, which takes the product type's; product configuration 0
        /// is the standard one, named without a lookup.
        /// </summary>
        [Fact]
        public void TemplatesAreLookedUpByTheirTypeAndTheStandardConfigurationIsNamedAtOnce()
        {
            XmlDocument doc = UnitConfiguration();
            XmlElement templates = doc.CreateElement("templates");
            // Each "name=value" pair becomes one attribute of a templates element, which is added
            // to the set's window.
            foreach (string attribute in new[] { "series=3", "producttype=4", "shape=5", "productconfiguration=0", "baseproducttype=6" })
                templates.SetAttribute(attribute.Split('=')[0], attribute.Split('=')[1]);
            doc.SelectSingleNode("//windowset/windows/window").AppendChild(templates);
            BrandParadigmPlusVersionDatabaseInfo info = new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService);
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();

            LineItemOptions.ProcessLineItemOptions(new List<Guid> { LineItem }, doc,
                Config("IncludeQuestionsData='true' IncludeSubUnitData='true' IncludeTemplatesData='true' TranslatePKAttributeIDsToNames='true'"), 3, info, table);

            // Looked-up templates get empty answers, left for the server to name. Configuration 0
            // is answered "Standard" at once, so only four lookups are queued, with template types
            // 1, 2, 3, and 2 again for the base product type.
            Assert.Equal(new[] { "series=", "producttype=", "shape=", "productconfiguration=Standard", "baseproducttype=" },
                table.Rows.Cast<DataRow>().Where(r => (string)r["QuestionGroup"] == "Templates").Select(r => r["question"] + "=" + r["answer"]));
            Assert.Equal(new[] { "1:3", "2:4", "3:5", "2:6" }, info.DatabaseInfosFlat.Select(i => i.TemplateType + ":" + i.IntID));
        }

        [Fact]
        public void MullsOfWindowSetAreExportedWithTheirValueAndPosition()
        {
            BrandParadigmPlusVersionDatabaseInfo info = new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService);
            // Mulls come from the window set: the mull's value 2.5 is one answer, and another
            // answer gives its position next to window 1.
            DataTable table = Process(Config("IncludeMullsData='true'"), info);

            var mullRows = table.Rows.Cast<DataRow>().Where(r => (string)r["QuestionGroup"] == "Mulls").ToList();
            Assert.NotEmpty(mullRows);
            Assert.All(mullRows, r => Assert.Equal(LineItem, r["lineItemID"]));
            Assert.Contains(mullRows, r => (string)r["answer"] == "2.5");
            Assert.Contains(mullRows, r => ((string)r["answer"]).Contains("window 1"));
        }
    }
}
