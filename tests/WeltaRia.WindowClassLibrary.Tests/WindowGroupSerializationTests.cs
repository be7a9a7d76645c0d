/*
 * Builds a window group in code, saves it to XML and loads it into a fresh group. The tests check
 * that sets, windows, sub-units, mulls and their links come back, and that saving again gives
 * identical XML. MakeGroup builds the shared fixture: a 72 by 48 set of two windows joined by a 2
 * inch vertical mull, each window with a different color answer. Other tests move or retype mulls
 * through SetVerticalMull and check the widths, mirrored mulls and mulled-unit grouping. The last
 * tests check that bad XML throws and leaves the group as it was.
 */
using System;
using System.IO;
using System.Xml;
using TormeVex;
using WeltaRia;
using WeltaRia.WebServicesCommon;
using Xunit;

namespace WeltaRia.WindowClassLibrary.Tests
{
    public class WindowGroupSerializationTests
    {
        /// <summary>
        /// An empty subclass gives the description test a wrapping object to assign to the
        /// grouping.
        /// </summary>
        private class Wrapping : AVSAWrapping { }

        /// <summary>
        /// xUnit creates a new class instance for each test, so these two objects are fresh per
        /// test and shared by every object that test builds.
        /// </summary>
        private readonly ParadigmPlusAppConfig m_oConfig = new ParadigmPlusAppConfig(string.Empty, Path.GetTempPath());
        private readonly VSALibrary m_oLibrary = new VSALibrary();

        /// <summary>A group of one window set 72 by 48, two windows side by side and a 2 inch vertical mull between them.</summary>
        private WindowGroup MakeGroup(out Windowset set, out Mull mull)
        {
            // The library and config are set on the group, the set and each window alike.
            WindowGroup group = new WindowGroup { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig };
            set = new Windowset { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig, WSID = 7, Name = "Twin", DisplayName = "Twin", SeriesName = "S100", Width = 72f, Height = 48f, NumberWide = 2, NumberHigh = 1 };
            // The parent link and the group's list entry are both set here by hand, one separately
            // from the other.
            set.ParentWindowGroup = group;
            group.WindowSets.Add(set);
            set.Dimensions.Add(new Dimension { DimensionID = Guid.NewGuid(), BackendName = "Width", Value = 72f });
            // StartX 35 puts the mull just after the first 35-wide window: 35 + 2 + 35 = 72, the
            // set width.
            mull = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), Value = 2f, Width = 2f, Height = 48f, StartX = 35f, MullType = MullTypes.MULL };
            set.mulls.Add(mull);
            for (int i = 0; i < 2; i++)
            {
                // i sets WID to 1 or 2, chooses the grid column and picks the current answer, so
                // the first window gets White and the second Tan.
                Window window = new Window { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig, ParentWindowset = set, WID = i + 1 };
                Question color = new Question { QuestionID = Guid.NewGuid(), BackendName = "Color", DisplayName = "Color" };
                color.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = "White", DisplayName = "White" });
                color.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = "Tan", DisplayName = "Tan" });
                color.CurrentAnswer = color.Answers[i];
                QuestionGroup options = new QuestionGroup { ID = Guid.NewGuid(), Name = "Options", BackendName = "Options" };
                options.Questions.Add(color);
                window.QuestionGroups.Add(options);
                // Each window's width dimension is 35, matching the split on either side of the
                // mull.
                window.Dimensions = new DimensionList { new Dimension { DimensionID = Guid.NewGuid(), BackendName = "Width", Value = 35f } };
                window.GridPositions.Add(new GridPosition(0, i));
                set.Windows.Add(window);
            }
            ((AWindow)set.Windows[0]).RightMulls.Add(mull);
            ((AWindow)set.Windows[1]).LeftMulls.Add(mull);
            // FillWindowsWrap runs only after the windows and mull links are in place; the move
            // test expects the first window's Width to read 35 straight afterwards.
            set.FillWindowsWrap();
            return group;
        }

        [Fact]
        public void SavedGroupLoadsBackEqual()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // Every save here uses the same arguments, so the output of two saves can be compared
            // as plain strings.
            string xml = group.GetSerialization(false, false, 1, new PKSerializationParams());

            WindowGroup loaded = new WindowGroup { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig };
            // The load goes into an empty group that has only the library and config set.
            loaded.LoadSerialization(xml, false);

            Assert.Single(loaded.WindowSets);
            AWindowset loadedSet = loaded.WindowSets[0];
            Assert.Equal(set.ID, loadedSet.ID);
            Assert.Equal(2, loadedSet.Windows.Count);
            for (int i = 0; i < 2; i++)
            {
                AWindow original = set.Windows[i], copy = loadedSet.Windows[i];
                Question answered = copy.QuestionGroups[0].Questions[0];
                // Each window's current answer must match by ID and display name, so the save has
                // to record which answer was chosen.
                Assert.Equal(original.QuestionGroups[0].Questions[0].CurrentAnswer.ID, answered.CurrentAnswer.ID);
                Assert.Equal(original.QuestionGroups[0].Questions[0].CurrentAnswer.DisplayName, answered.CurrentAnswer.DisplayName);
                Assert.Equal(original.Dimensions[0].Value, copy.Dimensions[0].Value);
                Assert.Equal(original.Width, copy.Width);
            }
            Assert.Equal(72f, loadedSet.Dimensions[0].Value);
            Mull loadedMull = loadedSet.mulls[0];
            Assert.Equal(mull.MullID, loadedMull.MullID);
            Assert.Equal(mull.StartX, loadedMull.StartX);
            Assert.Equal(mull.Value, loadedMull.Value);
            // The loaded mull must be the same object as the first window's RightMull and the
            // second's LeftMull, not a copy.
            Assert.Same(loadedMull, loadedSet.Windows[0].RightMull);
            Assert.Same(loadedMull, loadedSet.Windows[1].LeftMull);
            // Saving the loaded group must give back the first string exactly, so nothing is lost
            // or reordered.
            Assert.Equal(xml, loaded.GetSerialization(false, false, 1, new PKSerializationParams()));
        }

        [Fact]
        public void ASavedGroupsSubUnitsLoadBackUnderTheirWindows()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            AWindow unit = set.Windows[1];
            // The sash is a third window under the second unit, with its own WID and width and a
            // clone of the unit's options group, so it has a current answer too.
            Window sash = new Window { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig, ParentWindowset = set, ParentWindow = unit, WID = 9, SubUnitName = "Sash", Width = 30f };
            sash.QuestionGroups.Add(unit.QuestionGroups[0].Clone());
            unit.SubUnits.Add(sash);
            string xml = group.GetSerialization(false, false, 1, new PKSerializationParams());

            WindowGroup loaded = new WindowGroup { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig };
            loaded.LoadSerialization(xml, false);

            AWindow loadedUnit = loaded.WindowSets[0].Windows[1];
            // The sub-unit must come back only under its own parent, never under the first window.
            Assert.Empty(loaded.WindowSets[0].Windows[0].SubUnits);
            AWindow loadedSash = Assert.Single(loadedUnit.SubUnits);
            Assert.Equal(sash.ID, loadedSash.ID);
            Assert.Equal("Sash", loadedSash.SubUnitName);
            // The loaded sash's ParentWindow must be the loaded unit object itself, and its answer
            // must also survive.
            Assert.Same(loadedUnit, loadedSash.ParentWindow);
            Assert.Equal(sash.QuestionGroups[0].Questions[0].CurrentAnswer.ID, loadedSash.QuestionGroups[0].Questions[0].CurrentAnswer.ID);
            Assert.Equal(xml, loaded.GetSerialization(false, false, 1, new PKSerializationParams()));
        }

        [Fact]
        public void ASetsCustomMullingLoadsBackWhereTheGrillePatternsReadIt()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // CustomMulling is turned on just before saving, and the assert checks that it
            // survives the load.
            set.CustomMulling = true;
            string xml = group.GetSerialization(false, false, 1, new PKSerializationParams());

            WindowGroup loaded = new WindowGroup { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig };
            loaded.LoadSerialization(xml, false);

            // GP25 and the rectangle pattern read it through the grille engine's AWindowset.
            Assert.True(loaded.WindowSets[0].CustomMulling);
        }

        [Fact]
        public void ASetsXOffsetReferenceLoadsBackAndIsSavedAgain()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // The second set in the group is the target of the reference and has no windows.
            Windowset second = new Windowset { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig, WSID = 8, Name = "Single", DisplayName = "Single", SeriesName = "S100", ParentWindowGroup = group };
            group.WindowSets.Add(second);
            XmlDocument saved = new XmlDocument();
            saved.LoadXml(group.GetSerialization(false, false, 1, new PKSerializationParams()));
            // The reference element is added to the saved XML by hand under the first windowset,
            // with the target set's ID in its Value attribute.
            XmlElement reference = saved.CreateElement("xoffsetrefid");
            reference.SetAttribute("Value", second.ID.ToString());
            saved.GetElementsByTagName("windowset")[0].AppendChild(reference);

            WindowGroup loaded = new WindowGroup { LibraryObject = m_oLibrary, ParadigmPlusAppConfig = m_oConfig };
            loaded.LoadSerialization(saved.OuterXml, false);

            XmlDocument again = new XmlDocument();
            again.LoadXml(loaded.GetSerialization(false, false, 1, new PKSerializationParams()));
            XmlElement firstSet = (XmlElement)again.GetElementsByTagName("windowset")[0];
            // The null-conditional turns a missing element into a plain value mismatch instead of
            // a NullReferenceException.
            Assert.Equal(second.ID.ToString(), firstSet["xoffsetrefid"]?.GetAttribute("Value"));
        }

        [Fact]
        public void MovingTheMullRecomputesTheWindowWidths()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // Before the move the first window is 35 wide: (72 - 2) / 2.
            Assert.Equal(35f, set.Windows[0].Width);

            // Widening the mull from 2 to 4 makes each window (72 - 4) / 2 = 34 wide and starts
            // the second at 34 + 4 = 38.
            set.SetVerticalMull(mull.MullID, 4f, MullTypes.MULL, false);

            Assert.Equal(4f, mull.Width);
            // The new width is recorded as answered by FLOW, and exactly one mulled-unit grouping
            // now exists in the group.
            Assert.Equal(AnsweredBy.FLOW, mull.MullValueAnsweredBy);
            Assert.Equal(34f, set.Windows[0].Width);
            Assert.Equal(34f, set.Windows[1].Width);
            Assert.Equal(38f, set.Windows[1].StartX);
            Assert.Single(group.mullWindowGroups);
        }

        [Fact]
        public void AMirroredMullTakesTheTypedWidthToo()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // A second vertical mull with no StartX and no window links is added to the same set.
            Mull other = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), Value = 2f, Width = 2f, Height = 48f, MullType = MullTypes.MULL };
            set.mulls.Add(other);

            // With the last argument true, the other mull also takes the 4 inch width, and the
            // first window is 32 wide, which matches 72 - 4 - 4 = 64 split over two windows.
            set.SetVerticalMull(mull.MullID, 4f, MullTypes.MULL, true);

            Assert.Equal(4f, other.Width);
            Assert.Equal(32f, set.Windows[0].Width);
        }

        [Fact]
        public void AMirroredMullTakesTheTypedWidthWhenTheMullTypeChanges()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            Mull other = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), Value = 2f, Width = 2f, Height = 48f, MullType = MullTypes.MULL };
            set.mulls.Add(other);
            // The value 3 lies between the mull's minimum of 1 and maximum of 4.
            mull.Value = 3f; mull.MinValue = 1f; mull.MaxValue = 4f;

            // This overload changes only the type; the mirrored mull takes type CB and width 3,
            // the source mull's value, not the 2 it had before.
            set.SetVerticalMull(mull.MullID, MullTypes.CB, true);

            Assert.Equal(MullTypes.CB, other.MullType);
            Assert.Equal(3f, other.Width);
        }

        [Fact]
        public void AMulledUnitsDescriptionsAreSavedUnderTheirOwnNames()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // Setting the mull at its present 2 inch width still creates the grouping that the
            // next lines fill in.
            set.SetVerticalMull(mull.MullID, 2f, MullTypes.MULL, false);
            group.mullWindowGroups[0].CommonDLL = new VSACommon { ShortDescription = "Twin", LongDescription = "Twin unit, white and tan" };
            group.mullWindowGroups[0].WrappingDLL = new Wrapping();

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(group.GetSerialization(false, false, 1, new PKSerializationParams()));
            // Each description is read from the Value attribute of its own element under the
            // grouping.
            XmlElement grouping = (XmlElement)doc.SelectSingleNode("/windowgroup/windowgroupings/windowgrouping");
            Assert.Equal("Twin", grouping["shortdescription"].GetAttribute("Value"));
            Assert.Equal("Twin unit, white and tan", grouping["longdescription"].GetAttribute("Value"));
        }

        [Fact]
        public void MalformedOrForeignDocumentIsRefused()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);

            // Both an unclosed document and one whose root is not windowgroup must throw
            // XmlException.
            Assert.Throws<XmlException>(() => group.LoadSerialization("<windowgroup><windowsets>", false));
            Assert.Throws<XmlException>(() => group.LoadSerialization("<quote><windowsets /></quote>", false));
            // After both failed loads the group still has its one set and two windows, so a
            // refused document leaves earlier content in place.
            Assert.Single(group.WindowSets);
            Assert.Equal(2, set.Windows.Count);
        }

        [Fact]
        public void AMullsVisualIndicatorIsSavedOnceWhateverTheSetsIndicator()
        {
            WindowGroup group = MakeGroup(out Windowset set, out Mull mull);
            // The set and the mull both carry an indicator, but only the mull's appears under the
            // mull element, and only once.
            set.VisualIndicator = "A";
            mull.VisualIndicator = "M1";
            XmlDocument saved = new XmlDocument();
            saved.LoadXml(group.GetSerialization(false, false, 1, new PKSerializationParams()));

            XmlNodeList indicators = saved.SelectNodes("//mull/visualindicator");
            Assert.Single(indicators);
            Assert.Equal("M1", ((XmlElement)indicators[0]).GetAttribute("Value"));
        }
    }
}
