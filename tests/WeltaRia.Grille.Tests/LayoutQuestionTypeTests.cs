/*
 * Builds a throwaway SQLite brand database in a unique temp folder, points the local data access
 * at it, and checks that a quick code's number wide becomes the answer of the stored layout
 * question. The constructor first writes the schema and rows. It then initializes LocalDataAccess
 * with that file and with a class factory that only makes window sets. The test wraps the data
 * access in MultiBrandDataAccess and asks AddFormBusinessLogic to apply a quick code to window set
 * 7. Dispose releases the data access and the SQLite pools before deleting the folder.
 */
using System;
using System.Collections;
using System.Data.SQLite;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.Grille.Tests
{
    /// <summary>A layout question's type as a brand's local database stores it, read by the data access (WeltaRia.Data).</summary>
    public class LayoutQuestionTypeTests : IDisposable
    {
        /// <summary>
        /// A fresh Guid in the folder name keeps repeated or parallel runs from sharing a database
        /// file, and Dispose removes the folder afterwards.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "LayoutQuestionTypes" + Guid.NewGuid().ToString("N"));
        private readonly LocalDataAccess _data;

        /// <summary>Window set 7 with its number wide question (stored type 0) answered 1, 2 or 3 wide, 1 by default.</summary>
        public LayoutQuestionTypeTests()
        {
            Directory.CreateDirectory(_dir);
            var database = Path.Combine(_dir, "paradigmplus.db3");
            // One id for the number wide question is bound as @Wide in every statement, so the
            // question row, its window set link and its answer links all agree.
            var wide = Guid.NewGuid();
            using (var connection = new SQLiteConnection("Data Source=" + database))
            {
                connection.Open();
                // The statements run in order: each table must exist before its inserts, and the
                // closing INSERT ... SELECT links every LayoutAnswers row to the question, so it
                // has to come after the three answer inserts.
                foreach (var sql in new[]
                {
                    "CREATE TABLE DBSchema (SchemaVersion int)",
                    "INSERT INTO DBSchema VALUES (4)",
                    "CREATE TABLE windowsets (windowsetid int, Moniker text, DISPNAME text, NAME text, TreeID int, Facing int, Stackable int, KeepGrowVisible int, CenterStack int, MullsDefineStandard int)",
                    "INSERT INTO windowsets VALUES (7, 'WS7', 'Casement', 'CS', 3, 0, 1, 0, 1, 1)",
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
                    "INSERT INTO LayoutQuestions VALUES (@Wide, 1, 'Number Wide', 0, 0, 0, 1, 0, 'Number Wide')",
                    "INSERT INTO WindowSetsToLayoutQuestions VALUES (7, @Wide, '1')",
                    "INSERT INTO LayoutAnswers VALUES (@Answer, 1, '1', '1', 1, '1', '', '', 1)",
                    "INSERT INTO LayoutAnswers VALUES (@Answer, 1, '2', '2', 2, '2', '', '', 2)",
                    "INSERT INTO LayoutAnswers VALUES (@Answer, 1, '3', '3', 3, '3', '', '', 3)",
                    "INSERT INTO LayoutQuestionsToAnswers SELECT 7, @Wide, AnswerID FROM LayoutAnswers",
                })
                {
                    using (var command = new SQLiteCommand(sql, connection))
                    {
                        // Every command gets both parameters whether its SQL uses them or not;
                        // @Answer is a new Guid per command, so each of the three answer rows gets
                        // its own id.
                        command.Parameters.AddWithValue("@Wide", wide.ToString());
                        command.Parameters.AddWithValue("@Answer", Guid.NewGuid().ToString());
                        command.ExecuteNonQuery();
                    }
                }
            }

            // WorkingPath points at the same temp folder that holds the database file passed to
            // Initialize.
            _data = new LocalDataAccess { WorkingPath = _dir };
            _data.Initialize(database, null, null, string.Empty, new ClassFactory(), null, null, new ParadigmPerformanceList(),
                PKDataMethods.PKDLLDataMethod, new ParadigmPlusAppConfig(string.Empty, _dir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
                null, new BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
                null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);
        }

        public void Dispose()
        {
            // The data access and pooled SQLite connections are released first, because a handle
            // still open on the .db3 file can stop the folder from being deleted; an IOException
            // on delete is swallowed so cleanup cannot fail the test.
            _data.Dispose();
            SQLiteConnection.ClearAllPools();
            try { Directory.Delete(_dir, true); } catch (IOException) { }
        }

        /// <summary>The class factory the program hands in: here the generic window set.</summary>
        private class ClassFactory : IASIClassFactory
        {
            /// <summary>
            /// Only this overload returns anything, and only for the type "windowset", where it
            /// gives a plain Windowset; every other request gets null.
            /// </summary>
            public object GetObject(string Type, string ID, string Moniker, int BrandID) { return Type == "windowset" ? new Windowset() : null; }
            public object GetObject(string Type, string ID, int BrandID) { return null; }
            public object GetObject(string Type, int BrandID, out Exception FailedException) { FailedException = null; return null; }
            public object GetObject(string Type, int BrandID) { return null; }
        }

        /// <summary>The session's quick code (WeltaRia.BusinessLogic's PerformQuickCode) answers the stored number wide question as wide as the code says.</summary>
        [Fact]
        public void AQuickCodeSetsTheNumberWideTheBrandDatabaseStores()
        {
            var logic = new AddFormBusinessLogic(new MultiBrandDataAccess(_data), null, false);
            // The stored default answer is '1', so reading 3 here shows the quick code's
            // NumberWide of 3 replaced the default with the answer row whose FloatValue is 3.
            var windowset = logic.ApplyLayoutQuestionsForNormalQuickCode(new QuickCode { BrandID = 1, WSID = 7, NumberWide = 3, QuickCodeType = QuickCodeTypes.QuickCode }, out _);
            Assert.Equal(3f, windowset.LayoutQuestions[0].CurrentAnswer.FloatValue);
        }
    }
}
