/*
 * Exercises two editor screens by reaching their private fields and methods through reflection.
 * The compression test stores one model, runs the form's load and compression routines
 * synchronously, then reads the data access's recorded calls for the type filters and for the
 * saved definitions. The mapping report test builds one question with two answers, only one of
 * which a nomenclature rule maps. It checks the grid's rows and levels, and how the answers filter
 * and collapsing change which rows are visible.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    /// <summary>The editor's screens that no menu item opens: the EDML compression and the nomenclature mapping report.</summary>
    public class EditorToolsTests
    {
        /// <summary>
        /// Reads a private instance field by name; a misspelt name makes GetField return null, and
        /// the GetValue call then throws a NullReferenceException.
        /// </summary>
        private static object FieldOf(object form, string name)
        {
            return form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>
        /// Invokes a private instance method by name on the calling thread; an exception thrown
        /// inside it surfaces wrapped in a TargetInvocationException.
        /// </summary>
        private static void Work(object form, string method, params object[] args)
        {
            form.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, args);
        }

        [Fact]
        public void CompressionListsTheUncompressedModelsByTheirTypeNumbersAndSavesEachThroughTheDataAccess()
        {
            var document = new XmlDocument();
            // A one-element document holding a simple model with ID Sill serialised as EDML; its
            // outer XML becomes the stored definition.
            document.AppendChild(new ZALDETIA.EDMLCore.Elements.Model.SimpleModel { ID = "Sill" }.GenerateEDML(document, document));
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // The same one-item list answers each GetEDMLModels call, so the simple query and the
            // complex query each list Sill.
            dataAccess.Answers["GetEDMLModels"] = new List<EDMLCoreModelDetails> { new EDMLCoreModelDetails { ID = 7, Name = "Sill" } };
            dataAccess.Answers["GetEDMLModel"] = new EDMLCoreModelDetails { ID = 7, Name = "Sill", Definition = document.OuterXml };
            using (var form = new CompressEDMLDefinitionsForm(EditorMemory.Editor(dataAccess)))
            {
                // The load's and the compression's work, as their workers run it, here on this thread: under
                // Mono the form's workers calling back into it crash the runtime now and then.
                Work(form, "_loadModelsThread", true);
                // Two entries: Sill once from the simple-type query and once from the complex-type
                // query.
                Assert.Equal(2, form.Models.Count);
                Work(form, "_compressModelsThread");
                // The last log line that starts with Saving must report Done, so the final save
                // has to have completed.
                Assert.Contains("Done", ((ListBox)FieldOf(form, "lbxLog")).Items.Cast<string>().Last(l => l.StartsWith("Saving")));
            }
            // The simple and complex models not yet compressed, by the numbers EDMLModels.Type holds.
            Assert.Equal(new object[] { EdmlModelTypes.SimpleModel, true, EdmlModelTypes.ComplexModel, true },
                dataAccess.Calls.Where(c => c.MethodName == "GetEDMLModels").Take(2).SelectMany(c => new[] { c.Args[0], c.Args[2] }).ToArray());
            // The saved details come in load order, the simple model's first and the complex
            // model's second.
            var saved = dataAccess.Calls.Where(c => c.MethodName == "SaveEDMLModel").Select(c => (EDMLCoreModelDetails)c.Args[0]).ToList();
            // Pairing each name with its number pins the enum values, SimpleModel as 1 and
            // ComplexModel as 2.
            Assert.Equal(new[] { "SimpleModel:1", "ComplexModel:2" }, saved.Select(d => d.ModelType + ":" + (int)d.ModelType));
            // The saved details keep the stored ID and name, and the compressed definition still
            // carries the model's ID.
            Assert.Equal((7, "Sill"), (saved[0].ID, saved[0].Name));
            Assert.Contains("Sill", saved[0].Definition);
        }

        [Fact]
        public void MappingReportListsEachAnswersRulesUnderItsQuestionAndGroupAndFiltersTheAnswersWithoutRules()
        {
            var clear = new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = "Clear" };
            var tinted = new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = "Tinted" };
            var glass = new FullQuestion { QuestionID = Guid.NewGuid(), DisplayName = "Glass", Answers = new FullAnswerList { clear, tinted } };
            var rule = new NomenclatureRule { ID = 12, RuleOrder = 3 };
            rule.MappedQuestions.Add(new FullQuestion { QuestionID = glass.QuestionID, Answers = new FullAnswerList { new FullAnswer { AnswerID = clear.AnswerID } } });
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["LoadAllNomenclatureVersions"] = new List<string> { "3-Main" };
            dataAccess.Answers["LoadNomenclatureRules"] = new NomenclatureRuleList { rule };
            dataAccess.Answers["LoadBareboneLayoutQuestions"] = new FullQuestionGroupList();
            dataAccess.Answers["LoadBareboneGrilleQuestions"] = new FullQuestionGroupList();
            dataAccess.Answers["LoadBareboneWindowQuestions"] = new FullQuestionGroupList { new FullQuestionGroup { GroupName = "Options", Questions = new FullQuestionList { glass } } };
            using (var report = new FormNomenclatureMappingExceptionReport(EditorMemory.Editor(dataAccess), null))
            {
                report.Show();
                // Only the grid is read through reflection; the filter checkbox is set further
                // down.
                var grid = (iGrid)FieldOf(report, "grdQARuleMapping");
                // The version entry 3-Main yields 3 as the argument to the rule load.
                Assert.Equal(3, dataAccess.Calls.Single(c => c.MethodName == "LoadNomenclatureRules").Args[0]);
                // Group and question rows carry no rule text; the mapped answer shows rule ID 12
                // with its order 3 in brackets, and the unmapped answer shows No Rules.
                Assert.Equal(new[] { "Options:", "Glass:", "Clear:12 (3)", "Tinted:No Rules" }, grid.Rows.Select(r => r.Cells["dn"].Value + ":" + r.Cells["ru"].Value));
                Assert.Equal(new[] { 0, 1, 2, 2 }, grid.Rows.Select(r => r.Level));
                ((CheckBox)FieldOf(report, "chkShowAnswers")).Checked = true;
                // With the filter on, only the answer that has rules is hidden, while the group,
                // question and unmapped answer stay visible.
                Assert.Equal(new[] { true, true, false, true }, grid.Rows.Select(r => r.Visible));
                grid.Rows.CollapseAll();
                Assert.Equal(new[] { true, false, false, false }, grid.Rows.Select(r => r.Visible));
            }
        }
    }
}
