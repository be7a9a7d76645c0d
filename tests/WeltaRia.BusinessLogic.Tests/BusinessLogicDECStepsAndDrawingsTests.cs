/*
 * Tests the DEC business logic's step sets, drawings and copy check against a real SQLite file.
 * Each test instance creates its own temp directory and seeds a small schema: a schema version
 * row, step set 6, empty Steps and StepMembers tables, and a CustomInclusions row saying window
 * set 7 includes window set 8. Tests add their own rows through Execute before calling Open, which
 * initializes a LocalDataAccess on that file. Dispose clears SQLite's connection pools and then
 * deletes the directory. The drawings test needs no database and uses a WindowGroup subclass with
 * a fixed drawing list.
 */
using System;
using System.Collections;
using System.Data.SQLite;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The DEC business logic's step set, drawings and copy check, over a brand's local database.</summary>
    public class BusinessLogicDECStepsAndDrawingsTests : IDisposable
    {
        /// <summary>
        /// A Guid in "N" form gives each test instance its own folder, so tests never share a
        /// database file.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "WeltaRiaBusinessLogicTests", Guid.NewGuid().ToString("N"));

        public BusinessLogicDECStepsAndDrawingsTests()
        {
            Directory.CreateDirectory(_dir);
            // ACopyMullsOnlyWhereItIsIncluded depends on the CustomInclusions row (7, 8). Both
            // parameters are added to every statement.
            Execute(new[] { "CREATE TABLE DBSchema (SchemaVersion int)",
                "INSERT INTO DBSchema VALUES (@Schema)",
                "CREATE TABLE StepSets (ID int, Displayname text)",
                "INSERT INTO StepSets VALUES (6, 'Model construction')",
                "CREATE TABLE Steps (ID int, StepSetID int, DisplayName text, DisplayOrder int)",
                "CREATE TABLE StepMembers (StepID int, DisplayOrder int, QuestionID text, WrappingQuestionID text, WindowDimensionID text, WindowGroupDimensionID text, " +
                "WindowSetDimensionID text, GrilleAppQuestionID text, GrillePatternQuestionID text, GrilleQuestionID text, ExtensibleMullQuestionID text, " +
                "SpecialConfiguratorQuestionID text, QuestionType int)",
                "CREATE TABLE CustomInclusions (WindowSetID int, WindowSetIncluded int, location int)",
                "INSERT INTO CustomInclusions VALUES (7, 8, @Location)" }, "@Schema", (int)DBSchemaVersions.Thirty_Second, "@Location", (int)CustomLocation.LOCATION_OUTSIDE);
        }

        public void Dispose()
        {
            // Pooled connections can keep the database file open, so they are cleared before the
            // delete. An IOException during cleanup is swallowed so it cannot fail a test.
            SQLiteConnection.ClearAllPools();
            try { Directory.Delete(_dir, true); } catch (IOException) { }
        }

        private string Database { get { return Path.Combine(_dir, "paradigmplus.db3"); } }

        /// <summary>
        /// namesAndValues alternates a name and its value, and each pair is bound to every
        /// statement. Statements run one by one on a single connection that closes when the block
        /// ends.
        /// </summary>
        private void Execute(string[] statements, params object[] namesAndValues)
        {
            using (var connection = new SQLiteConnection("Data Source=" + Database))
            {
                connection.Open();
                foreach (var sql in statements)
                {
                    using (var command = new SQLiteCommand(sql, connection))
                    {
                        for (int i = 0; i < namesAndValues.Length; i += 2)
                            command.Parameters.AddWithValue((string)namesAndValues[i], namesAndValues[i + 1]);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// LocalDataAccess is disposable, and the tests open it in using blocks so its connection
        /// is released before Dispose deletes the folder.
        /// </summary>
        private LocalDataAccess Open()
        {
            var data = new LocalDataAccess { WorkingPath = _dir };
            data.Initialize(Database, null, null, string.Empty, null, null, null, new ParadigmPerformanceList(),
                PKDataMethods.PKDLLDataMethod, new ParadigmPlusAppConfig(string.Empty, _dir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
                null, new BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
                null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);
            return data;
        }

        /// <summary>
        /// The window's ParentWindowset is set here, but the window set's ParentWindowGroup is not.
        /// Tests that need it set it themselves.
        /// </summary>
        private static WindowGroup GroupOfOneWindow(IDataAccess dataAccess, AVSALibrary library, int wsid)
        {
            var group = new WindowGroup { DataAccess = dataAccess };
            var windowset = new Windowset { WSID = wsid, DataAccess = dataAccess };
            windowset.Windows.Add(new Window { LibraryObject = library, ParentWindowset = windowset });
            group.WindowSets.Add(windowset);
            return group;
        }

        /// <summary>
        /// The step set the brand's WeltaRia PK library's transform logic picks for the group's configurator (5 for the
        /// 5 series part configurator) is loaded from the brand; a brand without that PK library keeps the current steps.
        /// </summary>
        [Fact]
        public void StepsComeFromThePKsChoice()
        {
            // This test adds step set 5 next to the seeded step set 6, so the expected set must be
            // found by ID.
            Execute(new[] { "INSERT INTO StepSets VALUES (5, '5 series parts')" });
            using (var data = Open())
            {
                var current = new AvailableStepSetInformation { ID = 2 };
                var group = GroupOfOneWindow(data, WindowsetModelHooksTests.Library(WindowsetModelHooksTests.BuildOutput), 7);
                // GroupOfOneWindow leaves the window set without a parent group, so it is linked
                // by hand.
                group.WebContext = WebConfiguratorContext.e5SeriesPartConfigurator;
                ((AWindowset)group.WindowSets[0]).ParentWindowGroup = group;
                var steps = BusinessLogicDEC.GetStepsForConfiguration(group, current, null);
                // Both the ID and the display name come back from the StepSets row inserted above.
                Assert.Equal(new object[] { 5, "5 series parts" }, new object[] { steps.ID, steps.DisplayName });

                // The second group's library is built from the temp directory, where only an empty
                // library folder exists. The same current instance is expected back.
                Directory.CreateDirectory(Path.Combine(_dir, "library"));
                Assert.Same(current, BusinessLogicDEC.GetStepsForConfiguration(GroupOfOneWindow(data, WindowsetModelHooksTests.Library(_dir), 7), current, null));
            }
        }

        /// <summary>
        /// The steps of the step set the PK picks show, in their order, the shown questions their members
        /// name by question ID; a step none of whose questions is shown is left out.
        /// </summary>
        [Fact]
        public void TheStepsShowTheQuestionsTheirMembersName()
        {
            var glass = new Question { BackendName = "Glass", QuestionID = Guid.NewGuid() };
            var color = new Question { BackendName = "Color", QuestionID = Guid.NewGuid() };
            // Display order puts Color (1) before Glass (2) and Size (3). Size's member names a
            // new Guid that no question in the sections has. Question IDs are stored as text from
            // Guid.ToString.
            Execute(new[] { "INSERT INTO StepSets VALUES (5, '5 series parts')",
                "INSERT INTO Steps VALUES (1, 5, 'Glass', 2)", "INSERT INTO Steps VALUES (2, 5, 'Color', 1)", "INSERT INTO Steps VALUES (3, 5, 'Size', 3)",
                "INSERT INTO StepMembers (StepID, DisplayOrder, QuestionID, QuestionType) VALUES (1, 1, @Glass, 0)",
                "INSERT INTO StepMembers (StepID, DisplayOrder, QuestionID, QuestionType) VALUES (2, 1, @Color, 0)",
                "INSERT INTO StepMembers (StepID, DisplayOrder, QuestionID, QuestionType) VALUES (3, 1, @Other, 0)" },
                "@Glass", glass.QuestionID.ToString(), "@Color", color.QuestionID.ToString(), "@Other", Guid.NewGuid().ToString());
            using (var data = Open())
            {
                var group = GroupOfOneWindow(data, WindowsetModelHooksTests.Library(WindowsetModelHooksTests.BuildOutput), 7);
                group.WebContext = WebConfiguratorContext.e5SeriesPartConfigurator;
                ((AWindowset)group.WindowSets[0]).ParentWindowGroup = group;
                // One section holds both questions as sub-questions. It contains no question for
                // the Size step.
                var sections = new System.Collections.Generic.List<QuestionSectionInformation> { new QuestionSectionInformation { SubQuestions =
                    new System.Collections.Generic.List<QuestionInformation> { new QuestionInformation { Question = glass }, new QuestionInformation { Question = color } } } };

                // The current step set passed is null, so the result must come from the database.
                var steps = StepHelper.GetActiveStepsFromQandA(sections, BusinessLogicDEC.GetStepsForConfiguration(group, null, null), true, null);

                // Color comes first because steps are ordered by DisplayOrder, not by step ID.
                // Size is absent because none of its questions is shown.
                Assert.Equal(new[] { "Color", "Glass" }, steps.Steps.ConvertAll(s => s.Name));
                Assert.Same(color, Assert.Single(steps.Steps[0].Questions));
                Assert.Same(glass, Assert.Single(steps.Steps[1].Questions));
            }
        }

        /// <summary>A copy may be mulled at a site only when the site's unit includes the copied window set.</summary>
        [Fact]
        public void ACopyMullsOnlyWhereItIsIncluded()
        {
            using (var data = Open())
            {
                var group = GroupOfOneWindow(data, null, 7);
                // The site lies on the right of unit 7, the unit that the seeded CustomInclusions
                // row says includes set 8.
                var sites = new MullingSiteList { new MullingSite { Windowset = (AWindowset)group.WindowSets[0], OnRight = true } };

                // Window set 8 is in the inclusions for 7 and is allowed. Window set 9 has no row
                // and is refused.
                Assert.True(BusinessLogicDEC.CanMullThisUnit(true, true, new Windowset { WSID = 8 }, null, sites, group, 0));
                Assert.False(BusinessLogicDEC.CanMullThisUnit(true, true, new Windowset { WSID = 9 }, null, sites, group, 0));
            }
        }

        /// <summary>
        /// GetAvailableDrawings is overridden to return a fixed list, so no drawing has to be
        /// rendered or loaded.
        /// </summary>
        private class DrawnGroup : WindowGroup
        {
            public DrawingSectionList Drawings { get; set; }
            public override DrawingSectionList GetAvailableDrawings() { return Drawings; }
        }

        /// <summary>DEC mode shows the group's drawings and, apart, its product photos.</summary>
        [Fact]
        public void DECShowsTheGroupsDrawingsAndPhotos()
        {
            var elevation = DrawingSection.GetApplicationDefault();
            // The section counts as a photo because its Type is Photo and it has an image name.
            // The constructor flags are passed as they stand.
            var photo = new DrawingSection(1, "Photo", false, false, true, false, false) { Type = DrawingSectionType.Photo, ImageName = "p.png" };
            var group = new DrawnGroup { Drawings = new DrawingSectionList { elevation, photo } };

            // Only the Photo-typed section counts as a product photo.
            Assert.Same(photo, Assert.Single(BusinessLogicDEC.GetProductPhotos(group)));
            // With the last argument true, photos are left out of the drawings. With false, both
            // sections are returned.
            Assert.Same(elevation, Assert.Single(BusinessLogicDEC.GetAvailableDrawingsForDEC(group, null, true)));
            Assert.Equal(2, BusinessLogicDEC.GetAvailableDrawingsForDEC(group, null, false).Count);
        }
    }
}
