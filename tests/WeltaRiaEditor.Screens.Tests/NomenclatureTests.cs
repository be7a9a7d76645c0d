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
            dataAccess.Answers["GetNomenclatureTreeNodesToAnswers"] = new Dictionary<int, HashSet<Guid>> { { 2, new HashSet<Guid> { red.AnswerID } } };
            var version = new NomenclatureVersion { ID = 5, DisplayName = "2024" };
            version.NomenclatureDetails.RootNodeID = 1;
            using (var form = new FormNomenclatureProductTreeMapping(WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess), version))
            {
                form.Show();
                var grid = (iGrid)form.Controls.Find("iGridMain", true)[0];
                // Red is mapped on Casement, so Picture's red cell is inherited: read-only.
                Assert.Equal(new object[] { "Windows", "Casement", "Picture" }, Enumerable.Range(0, 3).Select(i => grid.Cells[i, 0].Value).ToArray());
                Assert.Equal(new[] { iGBool.NotSet, iGBool.NotSet, iGBool.True }, Enumerable.Range(0, 3).Select(i => grid.Cells[i, 2].ReadOnly).ToArray());
                // The user ticks Blue on Windows: both rows below it take it.
                var cells = (DataGridView)grid.Controls[0];
                cells.CurrentCell = cells.Rows[0].Cells[3];
                cells.BeginEdit(true);
                Assert.Equal(new[] { iGBool.True, iGBool.True }, new[] { grid.Cells[1, 3].ReadOnly, grid.Cells[2, 3].ReadOnly });
                var said = MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), f => f is TormeVex.ZALDETIAThreadBox4 ? DialogResult.None : DialogResult.OK);
                Assert.Equal("Successfully saved.", said.Last());
                var saved = (List<Tuple<int, Guid>>)dataAccess.Calls.Last(c => c.MethodName == "SaveNewNomenclatureTreeNodeMappings").Args[0];
                Assert.Equal(new[] { Tuple.Create(2, red.AnswerID), Tuple.Create(1, blue.AnswerID) }, saved);
            }
        }
    }
}
