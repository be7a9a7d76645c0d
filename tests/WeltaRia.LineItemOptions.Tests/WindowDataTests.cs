/*
 * Checks the window data rows that LineItemOptions.ProcessLineItemOptions writes into its
 * disconnected DataTable for one line item. The input is a unit configuration XML in which a
 * window grouping lists window IDs and the window sets hold those windows' details. Each test
 * builds that XML and a LineItemOptionsConfig whose attributes switch data groups on, then picks
 * the resulting rows by QuestionGroup or question. Run holds the shared setup: it gives every
 * window a fresh ID, puts all windows in one grouping, and puts each array of inner XML in its own
 * window set, in order.
 */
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
            // The window ID is written twice, once under the grouping and once under the window
            // set, and that shared ID ties the set's details to this line item's window.
            Guid lineItem = Guid.NewGuid(), window = Guid.NewGuid();
            XmlDocument doc = new XmlDocument();
            // Among the descriptive nodes, the window has only width and product type; the set
            // adds its backend name, display name and wsid.
            doc.LoadXml("<unitconfiguration><windowgroupings><windowgrouping><id Value='" + lineItem + "'/><windows><window><id Value='" + window + "'/></window></windows></windowgrouping></windowgroupings>" +
                "<windowsets><windowset><id Value='" + Guid.NewGuid() + "'/><wsname Value='WS'/><wsdisplayname Value='Set'/><wsid Value='7'/>" +
                "<windows><window><id Value='" + window + "'/><width Value='30'/><producttype Value='Casement'/></window></windows></windowset></windowsets></unitconfiguration>");
            LineItemOptionsConfig config = new LineItemOptionsConfig(null, true, false);
            XmlDocument configXml = new XmlDocument();
            configXml.LoadXml("<LineItemOptionsConfiguration IncludeQuestionsData='true' IncludeOtherWindowData='true'/>");
            // ProcessConfigXML reads the switches from the element's attributes; here question
            // data and other window data are both on.
            config.ProcessConfigXML(configXml.DocumentElement);
            // The table has the columns the assertions read: QuestionGroup, question, answer, and
            // the numbering columns used by the later tests.
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();

            // The line item list holds only the grouping's ID, so only that grouping's windows are
            // processed.
            LineItemOptions.ProcessLineItemOptions(new List<Guid> { lineItem }, doc, config, 3,
                new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService), table);

            // Rows appear only for data the XML holds, in this order: product type, width, set
            // backend name, set display name. Absent nodes give no rows.
            Assert.Equal(new[] { "Product Type=Casement", "Width=30", "Windowset Backend Name=WS", "Windowset Display Name=Set" },
                table.Rows.Cast<DataRow>().Where(r => (string)r["QuestionGroup"] == "Window Data").Select(r => r["question"] + "=" + r["answer"]));
        }

        /// <summary>Runs one grouping that owns every window of the given window sets (each window's inner XML).</summary>
        static List<DataRow> Run(string attributes, params string[][] sets)
        {
            Guid lineItem = Guid.NewGuid();
            // One new ID per window across all sets, flattened in set order; for example, sets {a,
            // b} and {c} give three IDs, which the grouping lists in that order.
            List<Guid> ids = sets.SelectMany(set => set).Select(w => Guid.NewGuid()).ToList();
            // next walks the same list while the sets' XML is built, so the nth window of the
            // flattened sets gets ids[n]. The windows come out numbered 1, 2, 3 in that order, as
            // the relationship test shows.
            int next = 0;
            XmlDocument doc = new XmlDocument();
            // Every window set gets the same name, display name and wsid, but a fresh ID of its
            // own.
            doc.LoadXml("<unitconfiguration><windowgroupings><windowgrouping><id Value='" + lineItem + "'/><windows>" +
                string.Concat(ids.Select(id => "<window><id Value='" + id + "'/></window>")) + "</windows></windowgrouping></windowgroupings><windowsets>" +
                string.Concat(sets.Select(set => "<windowset><id Value='" + Guid.NewGuid() + "'/><wsname Value='WS'/><wsdisplayname Value='Set'/><wsid Value='7'/><windows>" +
                    string.Concat(set.Select(w => "<window><id Value='" + ids[next++] + "'/>" + w + "</window>")) + "</windows></windowset>")) +
                "</windowsets></unitconfiguration>");
            LineItemOptionsConfig config = new LineItemOptionsConfig(null, true, false);
            XmlDocument configXml = new XmlDocument();
            // attributes is pasted in verbatim, so it must be well-formed attribute text such as
            // IncludeGrillePatternData='true'.
            configXml.LoadXml("<LineItemOptionsConfiguration " + attributes + "/>");
            config.ProcessConfigXML(configXml.DocumentElement);
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();
            LineItemOptions.ProcessLineItemOptions(new List<Guid> { lineItem }, doc, config, 3,
                new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService), table);
            // All rows are returned whatever their group, and each test filters them itself.
            return table.Rows.Cast<DataRow>().ToList();
        }

        [Fact]
        public void AGrilleBarTakesThePaneThatHoldsItsMidpoint()
        {
            // Each pane is 10 wide and 20 tall at starty 0. With startx 0 and 10, the two panes
            // sit side by side over x 0–10 and 10–20.
            string pane = "<glass><startx Value='{0}'/><starty Value='0'/><width Value='10'/><height Value='20'/></glass>";
            // The vertical bar runs from (15,0) to (15,20). Its midpoint (15,10) lies in the
            // second pane's span 10–20, away from the shared edge at 10.
            List<DataRow> rows = Run("IncludeGrillePatternData='true'", new[] { "<glasses>" + string.Format(pane, 0) + string.Format(pane, 10) + "</glasses><grillepattern><grillebars><grillebar>" +
                "<grillebartype Value='V'/><drawstartx Value='15'/><drawstarty Value='0'/><drawendx Value='15'/><drawendy Value='20'/></grillebar></grillebars></grillepattern>" });

            // Every grille bar row carries glass number 2, so panes are counted from 1 in XML
            // order.
            Assert.All(rows.Where(r => (string)r["QuestionGroup"] == "Grille Bar"), r => Assert.Equal(2, r["glassNumber"]));
        }

        [Fact]
        public void ASubunitsGrilleTypeIsWrittenUnderItsSubunitNumberNotAsAMull()
        {
            // One window with one subunit whose grille application is named Colonial; subunit data
            // and grille application data are both switched on.
            List<DataRow> rows = Run("IncludeSubUnitData='true' IncludeGrilleApplicationData='true'",
                new[] { "<subunits><subunit><grilleapp><displayname Value='Colonial'/></grilleapp></subunit></subunits>" });

            // Assert.Single fails on zero rows or on more than one Grille Type row.
            DataRow row = Assert.Single(rows, r => (string)r["question"] == "Grille Type");
            // The subunit is numbered 1, and the mull number column is left as DBNull rather than
            // given a number.
            Assert.Equal(1, row["SubUnitNumber"]);
            Assert.Equal(DBNull.Value, row["MullNumber"]);
        }

        [Fact]
        public void UnitsSideBySideInASetAreLeftAndRightAndAUnitOfTheNextSetOverlappingOneIsLinkedToItOnly()
        {
            // Each unit is 10 wide, so it spans startx to startx + 10.
            string unit = "<startx Value='{0}'/><width Value='10'/>";
            // Set one holds unit 1 (0–10) and unit 2 (10–20); set two holds unit 3 (15–25). Unit 3
            // overlaps unit 2 over 15–20 and misses unit 1, which ends at 10.
            List<DataRow> rows = Run("IncludeUnitRelationshipsData='true'",
                new[] { string.Format(unit, 0), string.Format(unit, 10) }, new[] { string.Format(unit, 15) });

            // Each relationship is written from both sides and keyed by WindowNumber. Units 1 and
            // 2 are each other's right and left, and 2 and 3 are linked top and bottom. No row
            // links 1 with 3.
            Assert.Equal(new[] { "1 Right Relationship=2", "2 Left Relationship=1", "2 Top Relationship=3", "3 Bottom Relationship=2" },
                rows.Where(r => (string)r["QuestionGroup"] == "Unit Relationships").Select(r => r["WindowNumber"] + " " + r["question"] + "=" + r["answer"]));
        }
    }
}
