/*
 * Covers the marketing text form's grid: loading texts for product tree nodes, committing edits,
 * the Delete key, copy and paste, and read-only header rows. Each test primes the in-memory data
 * access with tree nodes and texts, then shows the form with its progress box and message boxes
 * answered. It drives the grid either through the form's private commit handler or by sending key
 * events to the inner data grid view. Saves are checked by formatting each recorded text as node
 * ID, numeric node type, display order and text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class MarketingTextTests
    {
        [Fact]
        public void MarketingTextSavesTheEditedTextsAndDeletesTheClearedOneThroughTheDataAccess()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetAllTreeNodes"] = new ProductTreeNodeList { new ProductTreeNode { ID = 5, Name = "Windows" } };
            // Two texts for node 5 at display orders 0 and 1; as the saved and deleted orders
            // below show, order n sits in grid column n + 2.
            dataAccess.Answers["GetMarketingText"] = new List<ProductTreeMarketingText>
            {
                new ProductTreeMarketingText(5, TormeVex.InTreeTypes.ProductTreeNode, 0, "Best seller"),
                new ProductTreeMarketingText(5, TormeVex.InTreeTypes.ProductTreeNode, 1, "Old"),
            };
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            // The change-control record is set through reflection; the save is expected to log a
            // SaveChangeControlChange call through it.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            // The progress box hides itself once the worker is done; the message boxes are answered.
            Func<Form, DialogResult> answer = f => f is TormeVex.ZALDETIAThreadBox4 ? DialogResult.None : DialogResult.OK;
            using (var form = new FormMarketingText(editor))
            {
                MessageBoxCloser.Answer(() => form.Show(), answer);
                // Mono leaves a form shown modeless disabled once the modal progress box it opened is hidden.
                form.Enabled = true;
                var grid = (iGrid)form.Controls.Find("igMarketingText", true)[0];
                // The grid's before-commit handler, invoked directly with the arguments the grid
                // passes when an edit is committed.
                MethodInfo commit = typeof(FormMarketingText).GetMethod("igMarketingText_BeforeComitEdit", BindingFlags.NonPublic | BindingFlags.Instance);
                // The first text changed, the second cleared, a third typed: as the grid commits each edit.
                foreach (var (col, text) in new[] { (2, "Top seller"), (3, ""), (4, "New") })
                {
                    // The handler runs while the cell still holds its old text; the new value is
                    // written afterwards.
                    commit.Invoke(form, new object[] { grid, new iGBeforeCommitEditEventArgs(0, col, text, text, -1, null, null) });
                    grid.Cells[0, col].Value = text;
                }
                // Save's message boxes are answered OK and their texts collected.
                List<string> said = MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), answer);
                Assert.Contains("Successfully saved.", said);
            }
            var saved = (IEnumerable<ProductTreeMarketingText>)dataAccess.Calls.Single(c => c.MethodName == "SaveMarketingText").Args[0];
            // Node type 3 is the numeric InTreeTypes.ProductTreeNode; the changed text keeps order
            // 0 and the typed one lands at order 2.
            Assert.Equal(new[] { "5 3 0 Top seller", "5 3 2 New" }, saved.Select(t => $"{t.TreeNodeID} {(int)t.NodeType} {t.DisplayOrder} {t.Text}"));
            var deleted = (IEnumerable<ProductTreeMarketingText>)dataAccess.Calls.Single(c => c.MethodName == "DeleteMarketingText").Args[0];
            // The cleared text is deleted at its old order 1 rather than saved empty.
            Assert.Equal(new[] { "5 3 1 " }, deleted.Select(t => $"{t.TreeNodeID} {(int)t.NodeType} {t.DisplayOrder} {t.Text}"));
            Assert.Contains(dataAccess.Calls, c => c.MethodName == "SaveChangeControlChange");
        }

        [Fact]
        public void TheDeleteKeyInTheGridClearsTheSelectedTextWhichTheSaveDeletes()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetAllTreeNodes"] = new ProductTreeNodeList { new ProductTreeNode { ID = 5, Name = "Windows" } };
            dataAccess.Answers["GetMarketingText"] = new List<ProductTreeMarketingText> { new ProductTreeMarketingText(5, TormeVex.InTreeTypes.ProductTreeNode, 0, "Best seller") };
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            Func<Form, DialogResult> answer = f => f is TormeVex.ZALDETIAThreadBox4 ? DialogResult.None : DialogResult.OK;
            using (var form = new FormMarketingText(editor))
            {
                MessageBoxCloser.Answer(() => form.Show(), answer);
                form.Enabled = true;
                // The key as the window hands it to the grid the user types in.
                DataGridView cells = ((iGrid)form.Controls.Find("igMarketingText", true)[0]).Controls.OfType<DataGridView>().Single();
                // Column 2 holds the text at display order 0.
                cells.CurrentCell = cells.Rows[0].Cells[2];
                // OnKeyDown is protected, so reflection raises the key event directly on the data
                // grid view.
                typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(cells, new object[] { new KeyEventArgs(Keys.Delete) });
                // Delete leaves an empty string in the cell, not null.
                Assert.Equal(string.Empty, cells.Rows[0].Cells[2].Value);
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), answer);
            }
            var deleted = (IEnumerable<ProductTreeMarketingText>)dataAccess.Calls.Single(c => c.MethodName == "DeleteMarketingText").Args[0];
            // The emptied text reaches the data access as a delete at order 0.
            Assert.Equal(new[] { "5 3 0 " }, deleted.Select(t => $"{t.TreeNodeID} {(int)t.NodeType} {t.DisplayOrder} {t.Text}"));
        }

        [Fact]
        public void CtrlCAndCtrlVCopyTheSelectedTextCellAloneNotItsRow()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetAllTreeNodes"] = new ProductTreeNodeList { new ProductTreeNode { ID = 5, Name = "Windows" }, new ProductTreeNode { ID = 6, Name = "Doors" } };
            dataAccess.Answers["GetMarketingText"] = new List<ProductTreeMarketingText> { new ProductTreeMarketingText(5, TormeVex.InTreeTypes.ProductTreeNode, 0, "Best seller") };
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            // No change-control record is set here, since this test never saves.
            Func<Form, DialogResult> answer = f => f is TormeVex.ZALDETIAThreadBox4 ? DialogResult.None : DialogResult.OK;
            using (var form = new FormMarketingText(editor))
            {
                MessageBoxCloser.Answer(() => form.Show(), answer);
                form.Enabled = true;
                DataGridView cells = ((iGrid)form.Controls.Find("igMarketingText", true)[0]).Controls.OfType<DataGridView>().Single();
                MethodInfo key = typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance);
                // The user picks one cell (cell selection, no row selected), copies it and pastes it one column on.
                cells.CurrentCell = cells.Rows[0].Cells[2];
                key.Invoke(cells, new object[] { new KeyEventArgs(Keys.Control | Keys.C) });
                cells.CurrentCell = cells.Rows[0].Cells[3];
                key.Invoke(cells, new object[] { new KeyEventArgs(Keys.Control | Keys.V) });
                // There is one row per tree node; the paste fills only column 3 with the copied
                // text and adds no row.
                Assert.Equal(new object[] { 2, "Best seller", "Best seller" }, new[] { cells.Rows.Count, cells.Rows[0].Cells[2].Value, cells.Rows[0].Cells[3].Value });
            }
        }

        [Fact]
        public void MarketingTextLoadsASeriesFamilyAndItsHeaderRowsCannotBeEdited()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetAllTreeNodes"] = new ProductTreeNodeList { new ProductTreeNode { ID = 5, Name = "Windows" } };
            // With no texts, the rows come only from the tree nodes and from the template returned
            // by GetTemplatesByType.
            dataAccess.Answers["GetMarketingText"] = new List<ProductTreeMarketingText>();
            dataAccess.Answers["GetTemplatesByType"] = new TemplateList { new Template { ID = 7, DisplayName = "Classic" } };
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            Func<Form, DialogResult> answer = f => f is TormeVex.ZALDETIAThreadBox4 ? DialogResult.None : DialogResult.OK;
            using (var form = new FormMarketingText(editor))
            {
                MessageBoxCloser.Answer(() => form.Show(), answer);
                form.Enabled = true;
                var grid = (iGrid)form.Controls.Find("igMarketingText", true)[0];
                // The family header comes first, then the Classic template under it, then the
                // Windows tree node.
                Assert.Equal(new object[] { "Series Family", "Classic", "Windows" }, Enumerable.Range(0, grid.Rows.Count).Select(r => grid.Rows[r].Cells["TreeNameColumn"].Value).ToArray());
                // The header row takes no typing; the family's own row does.
                DataGridView cells = grid.Controls.OfType<DataGridView>().Single();
                cells.CurrentCell = cells.Rows[0].Cells[2];
                Assert.False(cells.BeginEdit(false));
                cells.CurrentCell = cells.Rows[1].Cells[2];
                Assert.True(cells.BeginEdit(false));
            }
        }
    }
}
