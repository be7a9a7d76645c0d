/*
 * Builds a real model window group, serializes it with GetSerialization, and reads the XML back
 * with ProcessLineItemOptions. This checks the reader against what the model actually writes. Run
 * builds a 72 by 48 set of two windows with a vertical mull between them, then hands the first
 * window and the mull to the caller's dress callback. The group is serialized only after dress has
 * run. Each test passes config attributes and dress, then inspects the returned rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml;
using TormeVex.Security;
using WeltaRia.WebCommon;
using WeltaRia.WebServicesCommon;
using Xunit;

namespace WeltaRia.LineItemOptions.Tests
{
    /// <summary>The line item options read over a window group as the model itself serializes it.</summary>
    public class ModelSerializationTests
    {
        /// <summary>
        /// Adds nothing to AVSAWrapping; an instance is set as the mull window group's wrapping.
        /// </summary>
        private class Wrapping : AVSAWrapping { }

        /// <summary>A 72 by 48 set of two units and a mull between them (the extended mull structure on), serialized and read by the line item options.</summary>
        static List<DataRow> Run(string attributes, Action<Window, Mull> dress)
        {
            // A new directory for each run, so parallel runs do not share config files.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            // The encrypted file turns on the extended mull structure. The plain
            // configurator.config next to it holds only an empty configuration element.
            new Encryption().Encrypt("<configuration><config UseExtendedMullDatabaseStructure='true'/></configuration>", Path.Combine(dir, "configurator.config.enc"));
            File.WriteAllText(Path.Combine(dir, "configurator.config"), "<configuration/>");
            ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(string.Empty, dir);
            VSALibrary library = new VSALibrary();
            WindowGroup group = new WindowGroup { LibraryObject = library, ParadigmPlusAppConfig = config };
            // The widths add up: 35 + 2 + 35 = 72. The mull starts at x 35, the right edge of the
            // first window.
            Windowset set = new Windowset { LibraryObject = library, ParadigmPlusAppConfig = config, WSID = 7, Name = "Twin", DisplayName = "Twin", SeriesName = "S100", Width = 72f, Height = 48f, NumberWide = 2, NumberHigh = 1, ParentWindowGroup = group };
            group.WindowSets.Add(set);
            Mull mull = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), Value = 2f, Width = 2f, Height = 48f, StartX = 35f, MullType = MullTypes.MULL };
            set.mulls.Add(mull);
            for (int i = 0; i < 2; i++)
            {
                Window window = new Window { LibraryObject = library, ParadigmPlusAppConfig = config, ParentWindowset = set, WID = i + 1, Width = 35f, Height = 48f };
                // Each window gets its own grid position, (0, 0) and (0, 1), in the set that is
                // two wide and one high.
                window.GridPositions.Add(new GridPosition(0, i));
                set.Windows.Add(window);
            }
            ((AWindow)set.Windows[0]).RightMulls.Add(mull);
            ((AWindow)set.Windows[1]).LeftMulls.Add(mull);
            set.FillWindowsWrap();
            set.SetVerticalMull(mull.MullID, 2f, MullTypes.MULL, false);
            // The first mull window group gets a common object named after the set and a wrapping
            // object before serialization.
            group.mullWindowGroups[0].CommonDLL = new VSACommon { ShortDescription = "Twin" };
            group.mullWindowGroups[0].WrappingDLL = new Wrapping();
            // Runs after the structure is complete, so whatever the test adds to the first window
            // or the mull is serialized.
            dress((Window)set.Windows[0], mull);

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(group.GetSerialization(false, false, 1, new PKSerializationParams()));
            LineItemOptionsConfig options = new LineItemOptionsConfig(null, true, false);
            XmlDocument configXml = new XmlDocument();
            configXml.LoadXml("<LineItemOptionsConfiguration " + attributes + "/>");
            options.ProcessConfigXML(configXml.DocumentElement);
            DataTable table = LineItemOptions.GetLineItemOptionsDataTableForDisconnectedContext();
            // The line item ids are read back from the serialized groupings, since this code never
            // sets the group's id.
            List<Guid> lineItems = doc.SelectNodes("//windowgroupings/windowgrouping/id").Cast<XmlElement>().Select(e => new Guid(e.GetAttribute("Value"))).ToList();
            LineItemOptions.ProcessLineItemOptions(lineItems, doc, options, 3,
                new BrandParadigmPlusVersionDatabaseInfo(null, BrandParadigmPlusVersionDatabaseInfoContext.WebService), table);
            return table.Rows.Cast<DataRow>().ToList();
        }

        [Fact]
        public void AUnitsGlassAndGrilleBarsAreReadAsTheModelWritesThem()
        {
            // Two 24-high panes stacked in the 35 by 48 window. The bar runs from y 24 to 48,
            // which lies in the second pane.
            List<DataRow> rows = Run("IncludeGlassData='true' IncludeGrillePatternData='true'", (window, mull) =>
            {
                window.glass.Add(new Glass(1) { StartX = 0f, StartY = 0f, Width = 35f, Height = 24f });
                window.glass.Add(new Glass(2) { StartX = 0f, StartY = 24f, Width = 35f, Height = 24f });
                window.Grillepattern = new clsGrillePattern { DisplayName = "Colonial" };
                window.Grillepattern.GrilleBars.Add(new GrilleBar { DrawStartX = 17.5f, DrawStartY = 24f, DrawEndX = 17.5f, DrawEndY = 48f });
            });

            // Float sizes come out as whole numbers: 24f is written "24", not "24.0".
            Assert.Equal(new[] { "1 glassnumber=1", "1 height=24", "1 width=35", "2 glassnumber=2", "2 height=24", "2 width=35" },
                rows.Where(r => (string)r["QuestionGroup"] == "Glass" && new[] { "glassnumber", "height", "width" }.Contains(r["question"])).Select(r => r["glassNumber"] + " " + r["question"] + "=" + r["answer"]));
            // Every grille bar row is expected to carry glass number 2, the pane that contains the
            // bar.
            Assert.All(rows.Where(r => (string)r["QuestionGroup"] == "Grille Bar"), r => Assert.Equal(2, r["glassNumber"]));
            Assert.Contains(rows, r => (string)r["question"] == "drawstarty" && (string)r["answer"] == "24");
        }

        [Fact]
        public void AMullsQuestionsAreReadAsTheModelWritesThem()
        {
            // One question with a chosen answer and one with only a string value, so both answer
            // forms are exported.
            List<DataRow> rows = Run("IncludeMullsData='true' IncludeMullQA='true' PopulateBackendName='true'", (window, mull) =>
            {
                ExtensibleMullQuestion material = new ExtensibleMullQuestion { BackendName = "MullMaterial", DisplayName = "Mull Material", IntQuestionID = 4 };
                material.Answers.Add(new ExtensibleMullAnswer { IntID = 11, BackendName = "Steel", DisplayName = "Steel" });
                material.CurrentAnswer = material.Answers[0];
                ExtensibleMullQuestion note = new ExtensibleMullQuestion { BackendName = "Note", DisplayName = "Note", CurrentStringValue = "shim" };
                mull.Questions = new ExtensibleMullQuestionList { material, note };
            });

            // The question column shows the display name (Mull Material, not MullMaterial). The
            // note has no answer list, so its string value is exported.
            Assert.Equal(new[] { "Mull Material=Steel", "Note=shim" },
                rows.Where(r => (string)r["QuestionGroup"] == "Mulls" && ((string)r["question"]).Contains(" ") || (string)r["question"] == "Note").Select(r => r["question"] + "=" + r["answer"]));
        }
    }
}
