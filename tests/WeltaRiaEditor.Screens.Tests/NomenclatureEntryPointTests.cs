/*
 * Round-trips a nomenclature version through the entry point form. The form shows a version loaded
 * from a subclass of the in-memory data access, exports it to a temporary file and imports that
 * file back. The subclass intercepts two calls by method name and passes every other call to its
 * base, so answers primed by name still apply. The recorded calls then give the saved version's
 * fields, its one question-to-answer link and the data copy call that follows.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Windows.Forms;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class NomenclatureEntryPointTests
    {
        /// <summary>The data access in memory, where a version is found by ID and a saved nomenclature takes ID 3.</summary>
        private class NomenclatureDataAccess : WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess
        {
            /// <summary>
            /// The version returned when LoadNomenclatureVersion is called with an int ID.
            /// </summary>
            public NomenclatureVersion Version;

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // The saved nomenclature gets ID 3 in place, and the call still goes on to the
                // base; 3 is the ID the copy call later receives.
                if (call.MethodName == "SaveNomenclature")
                    ((Nomenclature)call.Args[0]).ID = 3;
                // This call is answered here rather than by name because the result depends on the
                // argument: an int ID gets Version, and anything else gets an empty version.
                if (call.MethodName == "LoadNomenclatureVersion")
                    return new ReturnMessage(call.Args[0] is int ? Version : new NomenclatureVersion(), call.Args, call.Args.Length, call.LogicalCallContext, call);
                return base.Invoke(msg);
            }
        }

        [Fact]
        public void AVersionShownAndExportedToXmlImportsBackAsANewVersionWithItsVisibleQuestionsAndAnswers()
        {
            var dataAccess = new NomenclatureDataAccess();
            var colour = new FullQuestion { QuestionID = Guid.NewGuid(), DisplayName = "Colour", BackendName = "C", QuestionOrder = 1 };
            var red = new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = "Red", BackendName = "R", AnswerOrder = 1 };
            // The answer whose display name is a single space stays out of the tree, as the
            // Red-only child list below shows.
            colour.Answers = new FullAnswerList { red, new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = " ", BackendName = "Blank" } };
            var search = new FullQuestion { QuestionID = Guid.NewGuid(), DisplayName = "Search", BackendName = "FeatureSearch_StdPK", Answers = new FullAnswerList { new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = "Any", BackendName = "A" } } };
            // The entry 12-2024 leads to the version whose ID label shows 12, loaded through the
            // intercepted call.
            dataAccess.Answers["LoadAllNomenclatureVersions"] = new System.Collections.Generic.List<string> { "12-2024" };
            dataAccess.Answers["LoadAllNomenclatureQuestions"] = new FullQuestionList { colour, search };
            dataAccess.Version = new NomenclatureVersion { ID = 12, BackendName = "V2024", DisplayName = "2024", EffectiveDate = new DateTime(2024, 3, 1) };
            dataAccess.Version.NomenclatureDetails = new Nomenclature { ID = 3, BackendName = "WIN", DisplayName = "Windows" };
            // The imported version is saved as ID 13, which the question-to-answer and copy calls
            // then receive.
            dataAccess.Answers["SaveNomenclatureVersion"] = 13;
            var editor = WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess);
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            // The export writes this temporary file and the import reads it; the file is deleted
            // once the form is disposed.
            string file = Path.GetTempFileName();
            using (var form = new FormNomenclatureEntryPoint(editor))
            {
                form.Show();
                // Without a brand of its own nomenclature: mapping on, export and creation off.
                Assert.Equal(new[] { "Windows", "12", "V2024", "2024" }, new[] { "lblNomenclatureNameValue", "lblVersionIDValue", "lblBackendNameValue", "lblDisplayNameValue" }.Select(n => form.Controls.Find(n, true)[0].Text).ToArray());
                Assert.Equal(new[] { true, false, false }, new[] { "btnMappingRules", "btnExport", "btnCreateNomenclature" }.Select(n => form.Controls.Find(n, true)[0].Enabled).ToArray());
                var tree = (TreeView)form.Controls.Find("tvVersionQA", true)[0];
                Assert.Equal(new[] { "Colour", "Search" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
                Assert.Equal(new[] { "Red" }, tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
                MethodInfo export = typeof(FormNomenclatureEntryPoint).GetMethod("ExportNomenclatureVersion", BindingFlags.NonPublic | BindingFlags.Instance);
                MethodInfo import = typeof(FormNomenclatureEntryPoint).GetMethod("ImportNomenclatureVersion", BindingFlags.NonPublic | BindingFlags.Instance);
                // Export and import run one after the other on the same file, so the import reads
                // exactly what the export wrote.
                export.Invoke(form, new object[] { file });
                import.Invoke(form, new object[] { file });
            }
            File.Delete(file);
            var saved = (NomenclatureVersion)dataAccess.Calls.Single(c => c.MethodName == "SaveNomenclatureVersion").Args[0];
            // The saved version keeps the exported names and effective date along with its
            // nomenclature's names.
            Assert.Equal(new object[] { "V2024", "2024", new DateTime(2024, 3, 1), "WIN", "Windows" }, new object[] { saved.BackendName, saved.DisplayName, saved.EffectiveDate, saved.NomenclatureDetails.BackendName, saved.NomenclatureDetails.DisplayName });
            // The feature search question and the blank answer are not exported, so only Colour's Red comes back.
            Assert.Equal(new object[] { 13, colour.QuestionID, red.AnswerID }, dataAccess.Calls.Single(c => c.MethodName == "SaveNomenclatureVersionQuestionToAnswer").Args);
            Assert.Equal(new object[] { 3, 13 }, dataAccess.Calls.Single(c => c.MethodName == "CopyNomenclatureVersionDataFromPreviousVersion").Args);
        }
    }
}
