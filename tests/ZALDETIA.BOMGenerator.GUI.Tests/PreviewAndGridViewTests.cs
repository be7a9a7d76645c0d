/*
 * Exercises frmPreview and frmGridViewProperties over an AdvancedHelperClass whose private BOM
 * DataSets are set by reflection. Table builds a one-table DataSet from a space-separated column
 * list. Helper assembles three unit types and two units into the helper. Each test opens a form,
 * reads its private controls by name and checks which units each per-type control offers. The grid
 * view properties tests run the form as a dialog through MessageBoxCloser and do their work inside
 * the callback while it is open.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using WeltaRiaEditor;
using Xunit;
using ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector;
using ZALDETIA.BOMGenerator.Logic;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    /// <summary>The views over the helper's BOM tables as File > Reload BOM Data leaves them: a window (10) and a mull (20).</summary>
    public class PreviewAndGridViewTests
    {
        /// <summary>
        /// Columns ending in TypeID, and sdt_ID, are typed int; all others are string. A row may
        /// give fewer values than there are columns, and Rows.Add leaves the remaining cells
        /// DBNull; for example, the unit rows give 9 of 15 values.
        /// </summary>
        private static DataSet Table(string columns, params object[][] rows)
        {
            var table = new DataTable();
            foreach (string column in columns.Split(' '))
                table.Columns.Add(column, column.EndsWith("TypeID") || column == "sdt_ID" ? typeof(int) : typeof(string));
            foreach (object[] row in rows)
                table.Rows.Add(row);
            var set = new DataSet();
            set.Tables.Add(table);
            return set;
        }

        private static AdvancedHelperClass Helper()
        {
            // The configuration object is made without a constructor. The connection string names
            // a local address with a one second connection timeout, so any connection attempt
            // gives up quickly.
            var helper = new AdvancedHelperClass((WeltaRia.PKToolsConfig)FormatterServices.GetUninitializedObject(typeof(WeltaRia.PKToolsConfig)));
            helper.Settings.ConnectionString = "Server=127.0.0.1,1;Database=BOM;connection timeout=1";
            Action<string, DataSet> set = (name, data) => typeof(AdvancedHelperClass).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(helper, data);
            set("oBaseUnitTypesDataSet", Table("sdt_ID sdt_Name", new object[] { 1, "Window" }, new object[] { 2, "Wrapping" }, new object[] { 3, "Mull" }));
            string unit = "sd_ID sd_ShortDescription sd_Series sd_ProductType sd_Shape sd_ProductConfiguration sd_BaseProductType sd_SubUnitType sd_DescriptionTypeID "
                + "sd_SeriesID sd_ProductTypeID sd_ShapeID sd_BaseProductTypeID sd_ProductConfigurationID sd_SubUnitTypeID";
            set("oBaseUnitDataSet", Table(unit, new object[] { "10", "CA", "Vinyl", "", "", "", "", "", 1 }, new object[] { "20", "ML", "", "", "", "", "", "", 3 }));
            set("oAssembliesDataSet", Table("asm_ID"));
            set("oInstructionsDataSet", Table("inst_ID inst_Clasification"));
            set("oPartDataSet", Table("prt_ID"));
            set("oRoutingCodesDataSet", Table("rc_ID"));
            return helper;
        }

        private static T Field<T>(Form form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>View > Preview: each drop-down lists its type's units; the selected one's BOM is read from the brand's catalog (none here, so the tree stays empty).</summary>
        [Fact]
        public void ThePreviewListsEachTypesUnitsAndReadsTheSelectedOnesBOMFromTheCatalog()
        {
            using (var form = new frmPreview(Helper()))
            {
                form.Show();
                // Its posted messages are handled while it is open, not in the next test's dialog.
                Application.DoEvents();
                // The first 13 characters are "CA", the series "Vinyl" and the " - " separators;
                // the rest of LongDescription is not compared.
                Assert.Equal(new[] { "CA - Vinyl - " }, Field<ComboBox>(form, "cbxWindowBaseUnits").Items.Cast<BaseUnit>().Select(u => u.LongDescription.Substring(0, 13)));
                Assert.Equal("LongDescription", Field<ComboBox>(form, "cbxWindowBaseUnits").DisplayMember);
                Assert.Equal(new[] { "20" }, Field<ComboBox>(form, "cbxMullBaseUnits").Items.Cast<BaseUnit>().Select(u => u.ID));
                Assert.Empty(Field<ComboBox>(form, "cbxWrappingBaseUnits").Items);
                Assert.Empty(Field<TreeView>(form, "trvPreview").Nodes);
            }
        }

        /// <summary>View > Grid View's properties: each tab's selector lists its type's units; the units chosen on the open tab are the grid's products.</summary>
        [Fact]
        public void TheGridViewsPropertiesOfferEachTypesUnitsAndHandOnThoseChosenOnTheOpenTab()
        {
            // Each test builds its own helper and an editor over a new
            // EditorMemory.MemoryDataAccess.
            using (var form = new frmGridViewProperties(Helper(), WeltaRiaEditor.Tests.EditorMemory.Editor(new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess())))
            {
                var mulls = Field<BaseUnitSelector>(form, "oMullSelector");
                string[] offered = null;
                // As frmGridView opens it: a dialog, read once OK closes it.
                MessageBoxCloser.Answer(() => form.ShowDialog(), f =>
                {
                    // Window units come first, then mull units; the expected "10", "20" means each
                    // selector offers exactly its own type's unit.
                    offered = Field<BaseUnitSelector>(form, "oWindowSelector").AvailableBaseUnits.Concat(mulls.AvailableBaseUnits).Select(u => u.ID).ToArray();
                    Field<TabControl>(form, "tabcBaseUnits").SelectedTab = Field<TabPage>(form, "tabMulls");
                    // The grid is found inside the mull selector. Clearing the selection and then
                    // making row 0 current leaves unit 20 as the only unit chosen on the open
                    // Mulls tab.
                    var rows = (DataGridView)mulls.Controls.Find("dgvFilteredBaseUnits", true)[0];
                    rows.ClearSelection();
                    rows.CurrentCell = rows.Rows[0].Cells[0];
                    return DialogResult.OK;
                });

                Assert.Equal(new[] { "10", "20" }, offered);
                Assert.Equal(DialogResult.OK, form.DialogResult);
                Assert.Equal(new[] { "20" }, form.SelectedBaseUnits.Cast<BaseUnit>().Select(u => u.ID));
            }
        }

        /// <summary>View > Grid View's properties show each criterion of the open tab's selector whole, beside the grid of its units.</summary>
        [Fact]
        public void TheGridViewsPropertiesShowEveryCriterionBesideTheUnitsGrid()
        {
            using (var form = new frmGridViewProperties(Helper(), WeltaRiaEditor.Tests.EditorMemory.Editor(new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess())))
            {
                string[] hidden = null;
                bool apart = false;
                MessageBoxCloser.Answer(() => form.ShowDialog(), f =>
                {
                    var selector = Field<BaseUnitSelector>(form, "oWindowSelector");
                    // Screen rectangles let controls with different parents be compared directly.
                    Func<Control, Rectangle> screen = c => c.RectangleToScreen(c.ClientRectangle);
                    // A control counts as shown only if its screen rectangle lies inside the
                    // client rectangle of every ancestor below the form. A criterion clipped by
                    // any panel on the way fails.
                    Func<Control, bool> shown = c =>
                    {
                        for (Control a = c.Parent; a != form; a = a.Parent)
                            if (!screen(a).Contains(screen(c))) return false;
                        return true;
                    };
                    Control criteria = selector.Controls.Find("tableLayoutPanelSelectionCriteria", true)[0], grid = selector.Controls.Find("dgvFilteredBaseUnits", true)[0];
                    hidden = criteria.Controls.Cast<Control>().Where(c => !shown(c)).Select(c => c.Name).ToArray();
                    // The grid must itself be shown and must not overlap the criteria panel at any
                    // point.
                    apart = shown(grid) && !screen(criteria).IntersectsWith(screen(grid));
                    // Cancel closes the dialog; only the layout is checked here.
                    return DialogResult.Cancel;
                });

                Assert.Equal(new string[0], hidden);
                Assert.True(apart);
            }
        }
    }
}
