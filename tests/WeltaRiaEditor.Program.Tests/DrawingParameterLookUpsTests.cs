/*
 * Drives the Drawing Parameter Lookups menu item from FormMain to its screen. The test first gives
 * an in-memory data access canned answers for three calls: the parameter query, the lookup table
 * names and the selected table's records. It then puts the editor's app object into FormMain's
 * private field and clicks the item. The answer callback reads the opened screen's tree, grid and
 * name box before cancelling it. The recorded calls then show which arguments the screen passed to
 * the data access.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using TormeVex.NameValue;
using WeltaRiaEditor.Tests;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace WeltaRiaEditor.Program.Tests
{
    /// <summary>Templates > Drawing Parameter Lookups: WeltaRiaEditor's lookup tables screen over the editor's app object.</summary>
    public class DrawingParameterLookUpsTests
    {
        [Fact]
        public void TheItemOpensTheScreenWhichListsTheTablesAndTheParametersAndLoadsTheSelectedTable()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            var parameters = new DataSet();
            // A one-table data set with ID, BackendName and ValueType columns; the single row's
            // BackendName, SashOffset, is what the screen's first tree node is expected to show.
            parameters.Tables.Add().Columns.AddRange(new[] { new DataColumn("ID", typeof(int)), new DataColumn("BackendName"), new DataColumn("ValueType", typeof(int)) });
            parameters.Tables[0].Rows.Add(3, "SashOffset", 0);
            // Answers is keyed by data access method name; each entry is the result the in-memory
            // data access hands back for that call.
            dataAccess.Answers["ExecuteSQLQuery"] = parameters;
            dataAccess.Answers["GetRuleLookupTableNames"] = new List<NameID> { new NameID { ID = 4, Name = "Offsets" } };
            var table = new RuleLookupAttrRecordList();
            // The record list's parent lookup carries ID 4 and the name Offsets, the same pair the
            // table names list returns, so the loaded table's name box is expected to read
            // Offsets.
            table.ParentLookup.ID = 4;
            table.ParentLookup.Name = "Offsets";
            dataAccess.Answers["GetRuleLookupAttributeRecordList"] = table;
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            var form = new FormMain(new WeltaRia.PKToolsConfig(WeltaRia.PKToolsConfig.PKTools.PKToolsEditor), new clsApplicationObject { AppConfig = new clsApplicationConfiguration(AppDomain.CurrentDomain.BaseDirectory), User = new clsUser { UserName = "demo" } });
            // Set by reflection after construction, so FormMain's menus work over the in-memory
            // editor instead of one built from a catalog.
            typeof(FormMain).GetField("m_oEditorAppObject", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(form, editor);
            MessageBoxCloser.Answer(() => form.Show(), f => DialogResult.OK);
            string[] shown = null;
            // The search covers only the top menus' drop-downs and one level beneath them, so the
            // item must sit no deeper than that.
            var item = form.MainMenuStrip.Items.OfType<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.OfType<ToolStripMenuItem>().SelectMany(i => new[] { i }.Concat(i.DropDownItems.OfType<ToolStripMenuItem>()))).First(i => i.Name == "mnuDrawingParameterLookups");
            MessageBoxCloser.Answer(() => item.PerformClick(), f =>
            {
                // The screen is read inside the callback while it is still open; the array's order
                // matches the expected values below.
                shown = new[] { f.GetType().Name, ((TreeView)f.Controls.Find("tvOutputFields", true)[0]).Nodes[0].Text, ((NameID)((DataGridView)f.Controls.Find("dgLookUpTables", true)[0]).Rows[0].DataBoundItem).Name, f.Controls.Find("txtName", true)[0].Text };
                return DialogResult.Cancel;
            });
            Assert.Equal(new[] { "FormDrawingParameterLookUps", "SashOffset", "Offsets", "Offsets" }, shown);
            // The screen asks for the drawing-parameter, dimensional tables, with 0 as the third
            // argument.
            Assert.Equal(new object[] { RuleLookupUseTypes.DrawingParameter, RuleLookupTypes.Dimensional, 0 }, dataAccess.Calls.Single(c => c.MethodName == "GetRuleLookupTableNames").Args);
            Assert.Equal(4, dataAccess.Calls.Single(c => c.MethodName == "GetRuleLookupAttributeRecordList").Args[0]);
            // Cleared before Close so FormMain's closing does not act on the in-memory editor.
            typeof(FormMain).GetField("m_oEditorAppObject", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(form, null);
            form.Close();
        }
    }
}
