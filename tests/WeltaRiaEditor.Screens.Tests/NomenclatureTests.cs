/*
 * Drives four nomenclature screens end to end against an in-memory data access, whose Answers are
 * keyed by data access method name and whose Calls record each call with its arguments. The tests
 * seed answers, show the form, work its controls as a user would, and then check what reached the
 * data access. Message boxes raised by saves and deletes are answered through MessageBoxCloser so
 * the button clicks return. The screens covered are inherited answers on a product tree, window
 * set mappings for a version, a zip backup and restore round trip, and rule reordering with
 * deletes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class NomenclatureTests
    {
        [Fact]
        public void ProductTreeMappingGreysTheSubtreeOfATickedNodeAndSavesOnlyTheNodesTicked()
        {
            // The three answers give the form one question with answers Red and Blue, a
            // three-level tree Windows, Casement, Picture, and the stored mapping of tree node 2
            // (Casement) to Red.
            var dataAccess = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            var red = new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = "Red", BackendName = "R" };
            var blue = new FullAnswer { AnswerID = Guid.NewGuid(), DisplayName = "Blue", BackendName = "B" };
            dataAccess.Answers["LoadAllNomenclatureQuestions"] = new FullQuestionList { new FullQuestion { DisplayName = "Colour", BackendName = "C", Answers = new FullAnswerList { red, blue } } };
            dataAccess.Answers["GetAllTreeNodes"] = new ProductTreeNodeList
            {
                new ProductTreeNode { ID = 1, Name = "Windows" },
                new ProductTreeNode { ID = 2, ParentTreeID = 1, Name = "Casement" },
                new ProductTreeNode { ID = 3, ParentTreeID = 2, Name = "Picture" },
            };
            // The mapping is keyed by tree node ID, with the set of answer IDs mapped directly on
            // that node.
            dataAccess.Answers["GetNomenclatureTreeNodesToAnswers"] = new Dictionary<int, HashSet<Guid>> { { 2, new HashSet<Guid> { red.AnswerID } } };
            var version = new NomenclatureVersion { ID = 5, DisplayName = "2024" };
            // Root node 1 is Windows, the first row the grid lists.
            version.NomenclatureDetails.RootNodeID = 1;
            using (var form = new FormNomenclatureProductTreeMapping(WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess), version))
            {
                form.Show();
                // As the assertions use it, column 0 holds node names, column 2 is Red and column
                // 3 is Blue, in the question's answer order.
                var grid = (iGrid)form.Controls.Find("iGridMain", true)[0];
                // Red is mapped on Casement, so Picture's red cell is inherited: read-only.
                Assert.Equal(new object[] { "Windows", "Casement", "Picture" }, Enumerable.Range(0, 3).Select(i => grid.Cells[i, 0].Value).ToArray());
                // NotSet is the cell's unflagged state: Casement holds the Red mapping itself and
                // Windows is above it, so neither is locked.
                Assert.Equal(new[] { iGBool.NotSet, iGBool.NotSet, iGBool.True }, Enumerable.Range(0, 3).Select(i => grid.Cells[i, 2].ReadOnly).ToArray());
                // The user ticks Blue on Windows: both rows below it take it.
                var cells = (DataGridView)grid.Controls[0];
                // The editor cells are reached as the DataGridView hosted as the iGrid's first
                // child; beginning an edit on row 0, column 3 is the tick on Windows.
                cells.CurrentCell = cells.Rows[0].Cells[3];
                cells.BeginEdit(true);
                // The lock follows the tick at once, before any save: rows 1 and 2 are below
                // Windows.
                Assert.Equal(new[] { iGBool.True, iGBool.True }, new[] { grid.Cells[1, 3].ReadOnly, grid.Cells[2, 3].ReadOnly });
                // A ZALDETIAThreadBox4 window is answered with None and any other with OK; the
                // returned texts end with the save confirmation.
                var said = MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), f => f is TormeVex.ZALDETIAThreadBox4 ? DialogResult.None : DialogResult.OK);
                Assert.Equal("Successfully saved.", said.Last());
                var saved = (List<Tuple<int, Guid>>)dataAccess.Calls.Last(c => c.MethodName == "SaveNewNomenclatureTreeNodeMappings").Args[0];
                // Only directly ticked cells are saved: Red on 2 from the stored mapping and Blue
                // on 1 from the tick, with no pairs for the inherited cells of rows 2 and 3.
                Assert.Equal(new[] { Tuple.Create(2, red.AnswerID), Tuple.Create(1, blue.AnswerID) }, saved);
            }
        }

        [Fact]
        public void WindowSetsOfAVersionUntickedAreDeletedAndTickedOnesSavedWithTheirDescription()
        {
            var dataAccess = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // The number before the dash is the window set ID, as the save's arguments show: 7 is
            // deleted and 8 is saved. Set 7 is already mapped to the version with the description
            // Old.
            dataAccess.Answers["LoadAllNomenclatureWindowsets"] = new List<string> { "7-Casement", "8-Picture" };
            dataAccess.Answers["GetNomenclatureVersionsToWindowSets"] = new TormeVex.NameValue.NameIDList { new TormeVex.NameValue.NameID { ID = 7, Name = "Old" } };
            var editor = WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess);
            // ChangeControl is set through reflection, giving the editor a PKChangeControl over
            // the same data access for the save.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            // The version ID is taken from the number before the dash, so the save below carries
            // 12.
            using (var form = new FormNomenclatureToWindowSets(editor, "12-2024"))
            {
                form.Show();
                var grid = (DataGridView)form.Controls.Find("dgvWindowSets", true)[0];
                // Row 0 is set 7: ticked because the version maps it, with its stored description
                // in column 2.
                Assert.Equal(new object[] { true, "Old" }, new[] { grid.Rows[0].Cells[0].Value, grid.Rows[0].Cells[2].Value });
                // Unticking set 7 and ticking set 8 with a new description makes one delete and
                // one add.
                grid.Rows[0].Cells[0].Value = false;
                grid.Rows[1].Cells[0].Value = true;
                grid.Rows[1].Cells[2].Value = "Fixed";
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), f => DialogResult.OK);
            }
            var args = dataAccess.Calls.Single(c => c.MethodName == "SaveNomenclatureVersionsToWindowSets").Args;
            // The save takes the version (12), the IDs unticked ([7]) and the newly ticked sets
            // with their descriptions, flattened here to "8 Fixed".
            Assert.Equal(new object[] { 12, new List<int> { 7 }, "8 Fixed" }, new[] { args[0], args[1], string.Join(";", ((TormeVex.NameValue.NameIDList)args[2]).Select(n => n.ID + " " + n.Name)) });
        }

        [Fact]
        public void NomenclatureDataBackedUpToAZipIsHandedBackToTheImportOnRestore()
        {
            var dataAccess = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            var table = new System.Data.DataTable();
            table.Columns.Add("ID", typeof(int));
            table.Columns.Add("DisplayName");
            // A leading space, a comma and quotes, a null and an empty string test that each value
            // returns exactly as it was saved.
            table.Rows.Add(1, " Red, \"bright\"");
            table.Rows.Add(2, null);
            table.Rows.Add(3, "");
            // Backup reads its tables through this answer; the restore's import reports success
            // through the next.
            dataAccess.Answers["GetDataFromNomenclatureTablesAsync"] = System.Threading.Tasks.Task.FromResult(new Dictionary<string, System.Data.DataTable> { { "NomenclatureAnswers", table } });
            dataAccess.Answers["ImportNomenclatureDataIntoDbAsync"] = System.Threading.Tasks.Task.FromResult(new ImportNomenclatureDataIntoDbOperationResult { Success = true });
            var editor = WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess);
            // A unique temp path keeps runs apart; the file is removed after both passes.
            string zip = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".zip");
            // The file chosen is an earlier backup: the save dialog asked to replace it.
            System.IO.File.WriteAllText(zip, "an earlier backup");
            bool restored = false;
            // The same form runs twice on one zip, first with true to back up and then with false
            // to restore, so the restore reads what the backup wrote over the earlier file.
            foreach (bool backup in new[] { true, false })
            {
                using (var form = new FormNomenclatureDataBackupRestoreProgressReporter(editor, zip, backup))
                {
                    form.NomenclatureMappingDataRestoredSuccessfully += (s, e) => restored = true;
                    form.Show();
                    var close = form.Controls.Find("btnClose", true)[0];
                    // Up to 200 waits of 10 ms, about two seconds, pumping messages; the test
                    // takes Close becoming enabled as the end of the form's work.
                    for (int i = 0; i < 200 && !close.Enabled; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
                    Assert.True(close.Enabled);
                }
            }
            System.IO.File.Delete(zip);
            // The import's second argument holds the tables read back from the zip, one result per
            // table.
            var inputs = ((IEnumerable<ProcessCSVFileOperationResult>)dataAccess.Calls.Single(c => c.MethodName == "ImportNomenclatureDataIntoDbAsync").Args[1]).ToList();
            Assert.Equal("NomenclatureAnswers", inputs.Single().TableName);
            // NULL and an empty name come back as they were saved.
            Assert.Equal(new[] { "1| Red, \"bright\"", "2|NULL", "3|" }, inputs[0].Data.Rows.Cast<System.Data.DataRow>().Select(r => r[0] + "|" + (r[1] == DBNull.Value ? "NULL" : r[1])).ToArray());
            Assert.True(restored);
        }

        [Fact]
        public void RulesMovedAndDeletedAreSavedInTheirNewOrder()
        {
            var dataAccess = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // The rules come out of order; the list shows them by RuleOrder: Red (20), Blue (21),
            // Green (22).
            dataAccess.Answers["LoadNomenclatureRules"] = new NomenclatureRuleList
            {
                new NomenclatureRule { ID = 21, RuleOrder = 2, NomenclatureAnswerDisplayName = "Blue" },
                new NomenclatureRule { ID = 20, RuleOrder = 1, NomenclatureAnswerDisplayName = "Red" },
                new NomenclatureRule { ID = 22, RuleOrder = 3, NomenclatureAnswerDisplayName = "Green" },
            };
            var editor = WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess);
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            using (var form = new FormNomenclatureRules(editor, "12-2024"))
            {
                form.Show();
                var rules = (ListView)form.Controls.Find("lvRules", true)[0];
                Assert.Equal(new[] { "Red", "Blue", "Green" }, rules.Items.Cast<ListViewItem>().Select(i => i.SubItems[2].Text).ToArray());
                // Down moves Red below Blue, giving Blue, Red, Green.
                rules.Items[0].Selected = true;
                ((Button)form.Controls.Find("btnDown", true)[0]).PerformClick();
                // Red is still selected after the move, so this delete removes rule 20 and leaves
                // Blue, Green.
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnDelete", true)[0]).PerformClick(), f => DialogResult.Yes);
                rules.Items[1].Selected = true;
                // Item 1 is now Green, so the second delete removes rule 22.
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnDelete", true)[0]).PerformClick(), f => DialogResult.Yes);
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), f => DialogResult.OK);
            }
            // Both deletes reach the data access as one list, in the order they were made.
            Assert.Equal(new List<int> { 20, 22 }, dataAccess.Calls.Single(c => c.MethodName == "DeleteNomenclatureRules").Args[0]);
            var order = (NomenclatureRuleList)dataAccess.Calls.Single(c => c.MethodName == "SaveNomenclatureRuleOrder").Args[0];
            // Only the surviving rule, Blue, is saved, renumbered from 2 to 1.
            Assert.Equal(new[] { "21 1" }, order.Select(r => r.ID + " " + r.RuleOrder).ToArray());
        }
    }
}
