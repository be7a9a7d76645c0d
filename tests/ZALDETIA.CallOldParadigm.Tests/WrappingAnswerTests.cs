/*
 * Checks that a line saved with a non-default wrapping answer keeps that answer when it is edited.
 * The built brand's PK database is given wrapping data for wrap 1: a Jamb Depth question in its
 * own group, answered 4 9/16 or 6 9/16, and a Brickmould question in the Exterior group, answered
 * None. A new line from window set 7 must carry the default answer. Its saved unit is then
 * rewritten to the wide answer and passed through SetPKData with a colour change. It must come
 * back with Black and the wide answer, and with no trace of the default.
 */
using System;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.NameValue;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class WrappingAnswerTests
    {
        [Fact]
        public void ASavedLinesWrappingAnswerReloadsWhenTheLineIsEdited()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                // The brand of CallConfiguratorTests, its unit's wrapping (WRAP1) asking the brickmould, then the jamb depth in a group of its own.
                CallConfigurator callConfigurator = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { folder, pkRoot });
                // Fresh GUIDs per run; each one is bound below as a parameter and then looked for
                // in the saved unit XML.
                Guid group = Guid.NewGuid(), jambDepth = Guid.NewGuid(), standard = Guid.NewGuid(), wide = Guid.NewGuid(), exterior = Guid.NewGuid(), brickmould = Guid.NewGuid(), none = Guid.NewGuid();
                object[] values = { "@Group", group.ToString(), "@JambDepth", jambDepth.ToString(), "@Standard", standard.ToString(), "@Wide", wide.ToString(),
                    "@Exterior", exterior.ToString(), "@Brickmould", brickmould.ToString(), "@None", none.ToString() };
                // Opened directly on the PK's ParadigmPlus.db3 and disposed once every statement
                // has run.
                using (var connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkRoot, "pk101", "ParadigmPlus.db3")))
                {
                    connection.Open();
                    // Order matters here. The INSERT ... SELECT links Jamb Depth to every row in
                    // WrappingAnswers while only the two jamb answers exist. None is added after
                    // it, so None belongs only to Brickmould.
                    foreach (string sql in new[] {
                        "INSERT INTO WrappingQuestionGroups VALUES (@Group, 'Casing-Jambs-Trim', 'Casing-Jambs-Trim', 1), (@Exterior, 'Exterior', 'Exterior', 0)",
                        "DROP TABLE WrappingQuestions",
                        "CREATE TABLE WrappingQuestions (QuestionID text, GroupID text, QuestionOrder int, CausesRedraw int, QuestionType int, uomConversion int, DisplayName text, Visible int, BackendName text)",
                        "INSERT INTO WrappingQuestions VALUES (@JambDepth, @Group, 1, 0, 0, 0, 'Jamb Depth', 1, 'Jamb Depth')",
                        "INSERT INTO WrappingQuestions VALUES (@Brickmould, @Exterior, 1, 0, 0, 0, 'Brickmould', 1, 'Brickmould')",
                        "INSERT INTO WrapToQuestions VALUES (1, @JambDepth, '4 9/16'), (1, @Brickmould, 'None')",
                        "CREATE TABLE WrappingAnswers (AnswerID text, Visible int, DisplayName text, StringValue text, FloatValue real, AnswerOrder int, BackendName text, HelpImage text, HelpDescription text)",
                        "INSERT INTO WrappingAnswers VALUES (@Standard, 1, '4 9/16', '4 9/16', 0, 1, '4 9/16', '', ''), (@Wide, 1, '6 9/16', '6 9/16', 0, 2, '6 9/16', '', '')",
                        "CREATE TABLE WrappingAnswersHoverData (AnswerID text, Text text)",
                        "CREATE TABLE WrapQuestionsToAnswers (WrapID int, QuestionID text, AnswerID text)",
                        "INSERT INTO WrapQuestionsToAnswers SELECT 1, @JambDepth, AnswerID FROM WrappingAnswers",
                        "INSERT INTO WrappingAnswers VALUES (@None, 1, 'None', 'None', 0, 1, 'None', '', '')",
                        "INSERT INTO WrapQuestionsToAnswers VALUES (1, @Brickmould, @None)" })
                        using (var command = new System.Data.SQLite.SQLiteCommand(sql, connection))
                        {
                            // values alternates names and values, so i steps by 2; all seven pairs
                            // are bound to every statement.
                            for (int i = 0; i < values.Length; i += 2)
                                command.Parameters.AddWithValue((string)values[i], values[i + 1]);
                            command.ExecuteNonQuery();
                        }
                }
                // Made through the CallConfigurator only after the wrapping rows are in place, so
                // the new line's unit reads them.
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;
                // The new line's unit is saved with its wrapping's default answer.
                Assert.Contains("<currentanswerid Value=\"" + standard + "\" />", line.UnitConfiguration);

                // The line as saved with the wide jamb, edited: read back, its window's colour changed, and saved again.
                line.UnitConfiguration = line.UnitConfiguration.Replace(standard.ToString(), wide.ToString()).Replace("<answername Value=\"4 9/16\" />", "<answername Value=\"6 9/16\" />");
                // This is the edited line as it would be read back, with both the default's answer
                // ID and its answer name already replaced by the wide ones.
                Assert.True(callConfigurator.SetPKData(ref line, new NameGuidValueList { new NameGuidValue(Guid.Empty, "COLOR", "BLACK") }));
                Assert.Contains("<answername Value=\"Black\" />", line.UnitConfiguration);
                Assert.Contains("<currentanswerid Value=\"" + wide + "\" />", line.UnitConfiguration);
                // Any remaining copy of the default's ID would mean the reload fell back to it.
                Assert.DoesNotContain(standard.ToString(), line.UnitConfiguration);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
