/*
 * Builds one brand's SQLite database holding window set 7 with a single layout question, Mulling,
 * whose two answers are Side by side and Stacked, then walks
 * ItemBusinessLogic.SelectProductSelectionAnswer through a product selection the way the
 * configurator would. The constructor creates the database and a LocalDataAccess with a class
 * factory that returns a plain Windowset for the windowset type. Dispose closes the data access,
 * clears SQLite's pools and deletes the folder. Answer builds the long parameter object for one
 * answer at a given index of a shared QuestionSectionInformation, whose list of sub-questions the
 * business logic grows or trims as answers come in. The single test chains four answers, each
 * relying on the section and window set left by the one before.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>Choosing a product in the session's product selection, down its tree to a window set of a brand's local database and its layout questions.</summary>
    public class ItemBusinessLogicSelectionTests : IDisposable
    {
        /// <summary>
        /// A folder named by a new Guid for each instance keeps this database apart from any other
        /// run's.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "WeltaRiaBusinessLogicTests", Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Static, so the IDs written into the database are the same ones the test later looks for.
        /// </summary>
        private static readonly Guid Mulling = Guid.NewGuid();
        private static readonly Guid Stacked = Guid.NewGuid();
        private LocalDataAccess _data;

        public ItemBusinessLogicSelectionTests()
        {
            Directory.CreateDirectory(_dir);
            var database = Path.Combine(_dir, "paradigmplus.db3");
            using (var connection = new SQLiteConnection("Data Source=" + database))
            {
                connection.Open();
                // Statements run in order on one connection. Window set 7 lies under tree ID 3,
                // the ID of the category chosen first. The dimension and answer tables are created
                // empty, so the set has no dimensions. Mulling is linked to set 7 with SIDE as its
                // default; Side by side gets a fresh ID and Stacked the static one; the final
                // SELECT links every answer in LayoutAnswers to the question for set 7.
                foreach (var sql in new[]
                {
                    "CREATE TABLE DBSchema (SchemaVersion int)",
                    "INSERT INTO DBSchema VALUES (4)",
                    "CREATE TABLE windowsets (windowsetid int, Moniker text, DISPNAME text, NAME text, TreeID int, Facing int, Stackable int, KeepGrowVisible int, CenterStack int, MullsDefineStandard int)",
                    "INSERT INTO windowsets VALUES (7, 'WS7', 'Double Hung', 'DH', 3, 0, 1, 0, 1, 1)",
                    "CREATE TABLE Dimensions (DimensionID text, BackendName text, DisplayName text, DimensionOrder int, DimensionValue real, MeasurementType int, QuestionType int, Visible int, locked int, uomConvert int, CommonLogicValue int, IncludeInAttributeDisplay int, ConsistencyCheck int, ConsistencyCheckLockedForExternal int, RequireAllUnitsInWindowSetSelected int, UnansweredStopType int, ShowAlternateUOM int, AnswerID text)",
                    "CREATE TABLE WindowSetsToDimensions (WindowSetID int, DimensionID text)",
                    "CREATE TABLE DimensionAnswers (AnswerID text, DisplayName text, FloatValue real, AnswerOrder int, Visible int, BackendName text, HelpImage text, HelpDescription text, InfoLinkURL text, InfoLinkIconURL text, InfoLinkToolTipMessage text)",
                    "CREATE TABLE DimensionsToDimensionAnswers (DimensionID text, AnswerID text, WindowSetID int)",
                    "CREATE TABLE DimensionAnswersHoverData (AnswerID text, Text text)",
                    "CREATE TABLE LayoutQuestions (QuestionID text, Visible int, DisplayName text, QuestionType int, uomConversion int, CallQuestionChangeLogic int, QuestionOrder int, LayoutQuestionType int, BackendName text)",
                    "CREATE TABLE WindowSetsToLayoutQuestions (WindowSetID int, QuestionID text, DefaultAnswer text)",
                    "CREATE TABLE LayoutAnswers (AnswerID text, Visible int, DisplayName text, StringValue text, FloatValue real, BackendName text, HelpImage text, HelpDescription text, AnswerOrder int)",
                    "CREATE TABLE LayoutQuestionsToAnswers (WindowSetID int, QuestionID text, AnswerID text)",
                    "CREATE TABLE LayoutAnswersHoverData (AnswerID text, Text text)",
                    "CREATE TABLE WindowSetSystemSettings (ID text, WindowSetID int, Name text, SysValue real)",
                    "INSERT INTO LayoutQuestions VALUES (@Mulling, 1, 'Mulling', 0, 0, 0, 1, 0, 'MULLING')",
                    "INSERT INTO WindowSetsToLayoutQuestions VALUES (7, @Mulling, 'SIDE')",
                    "INSERT INTO LayoutAnswers VALUES (@Answer, 1, 'Side by side', 'SIDE', 0, 'SIDE', '', '', 1)",
                    "INSERT INTO LayoutAnswers VALUES (@Stacked, 1, 'Stacked', 'STACK', 0, 'STACK', '', '', 2)",
                    "INSERT INTO LayoutQuestionsToAnswers SELECT 7, @Mulling, AnswerID FROM LayoutAnswers",
                })
                {
                    using (var command = new SQLiteCommand(sql, connection))
                    {
                        // Every command gets all three parameters whether it uses them or not;
                        // @Answer is new on each command, but only one statement reads it.
                        command.Parameters.AddWithValue("@Mulling", Mulling.ToString());
                        command.Parameters.AddWithValue("@Stacked", Stacked.ToString());
                        command.Parameters.AddWithValue("@Answer", Guid.NewGuid().ToString());
                        command.ExecuteNonQuery();
                    }
                }
            }

            _data = new LocalDataAccess { WorkingPath = _dir };
            // Unlike the product-tree databases, a class factory is passed here so that a window
            // set can be made when one is loaded.
            _data.Initialize(database, null, null, string.Empty, new ClassFactory(), null, null, new ParadigmPerformanceList(),
                PKDataMethods.PKDLLDataMethod, new ParadigmPlusAppConfig(string.Empty, _dir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
                null, new BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
                null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);
        }

        public void Dispose()
        {
            _data.Dispose();
            SQLiteConnection.ClearAllPools();
            // Pools are cleared before the delete, and an IOException on delete is ignored.
            try { Directory.Delete(_dir, true); } catch (IOException) { }
        }

        /// <summary>The class factory the program hands in: here the generic window set for every moniker.</summary>
        private class ClassFactory : IASIClassFactory
        {
            /// <summary>
            /// Only the moniker overload gives an object, and only for the windowset type; every
            /// other type and overload gives null.
            /// </summary>
            public object GetObject(string Type, string ID, string Moniker, int BrandID) { return Type == "windowset" ? new Windowset() : null; }
            public object GetObject(string Type, string ID, int BrandID) { return null; }
            public object GetObject(string Type, int BrandID, out Exception FailedException) { FailedException = null; return null; }
            public object GetObject(string Type, int BrandID) { return null; }
        }

        private SelectProductSelectionAnswerResult Answer(QuestionSectionInformation section, int index, AnswerTag answer, AWindowset windowset)
        {
            // A new MultiBrandDataAccess over the one brand is made on each answer, while the
            // section passed in carries the state from call to call.
            var brands = new MultiBrandDataAccess(_data);
            // The question answered is read from the section at the given index, so that index
            // must already exist in SubQuestions; the current window set is passed in and a new
            // WindowGroup is made for each call.
            var parameters = new SelectProductSelectionAnswerParams(new AddFormBusinessLogic(brands, null, false), brands, true,
                CurrentConfiguratorState.ProductSelectionForNewLine, null, index, section.SubQuestions[index], new BusinessLogicLayoutQuestions(null, false),
                null, false, section, windowset, true, answer, null, null, new WindowGroup());
            return new ItemBusinessLogic(brands, null, null).SelectProductSelectionAnswer(parameters, AnsweredBy.GUI);
        }

        /// <summary>A category asks next for its children; its window set is loaded and asks its layout questions, answered on the window set.</summary>
        [Fact]
        public void AProductIsChosenDownTheTree()
        {
            // The section starts with one empty sub-question for the first tree level.
            var section = new QuestionSectionInformation { SubQuestions = new List<QuestionInformation> { new QuestionInformation() } };
            var category = new NormalTreeNode { ID = 3, BrandID = 1, DisplayName = "Windows" };

            // Answering index 0 with the category adds a question at index 1 that holds the
            // category node, and NewQuestionIndex points to it.
            var result = Answer(section, 0, new AnswerTag(null) { TreeNode = category }, null);
            Assert.Equal(1, result.NewQuestionIndex);
            Assert.Same(category, section.SubQuestions[1].TreeNode);

            // A window set node with ID 7 loads that set through the class factory and the
            // database; its Mulling question is appended at index 2, giving three sub-questions,
            // and NewQuestionIndex comes back as -1.
            result = Answer(section, 1, new AnswerTag(null) { TreeNode = new WindowSetTreeNode { WindowSetID = 7, BrandID = 1 } }, null);
            var windowset = result.ProductSelectionWindowset;
            Assert.Equal(7, windowset.WSID);
            var layout = section.SubQuestions[2];
            Assert.Equal(new object[] { QuestionClass.LayoutQuestion, Mulling, 3, -1 },
                new object[] { layout.QuestionClass, layout.Question.QuestionID, section.SubQuestions.Count, result.NewQuestionIndex });

            // The Stacked answer is found by the static Guid; answering it sets the window set's
            // layout question and returns the same window set object.
            result = Answer(section, 2, new AnswerTag(layout.Question.Answers.Find(a => a.ID == Stacked)), windowset);
            Assert.Equal("STACK", windowset.LayoutQuestions[0].CurrentAnswer.BackendName);
            Assert.Same(windowset, result.ProductSelectionWindowset);

            // Answering the top level again drops the questions below it, leaving index 0 and the
            // new child at 1, and no window set is returned any more.
            result = Answer(section, 0, new AnswerTag(null) { TreeNode = category }, windowset);
            Assert.Equal(2, section.SubQuestions.Count);
            Assert.Null(result.ProductSelectionWindowset);
        }
    }
}
