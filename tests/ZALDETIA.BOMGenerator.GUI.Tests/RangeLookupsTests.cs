using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor;
using WeltaRiaEditor.Tests;
using Xunit;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    public class RangeLookupsTests
    {
        private static T Field<T>(Form form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>
        /// The range tables are listed from BOM_LookupTables (the data access's BOMPart range tables) and the
        /// selected one is read under BillOfMaterials: its stored boundaries, each lowered by 0.00001 with a
        /// first marker row for the minimum, show as ranges from one maximum to the next, with its variable.
        /// </summary>
        [Fact]
        public void TheRangeTablesAreListedAndTheSelectedOneShowsItsRanges()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetRuleLookupTableNames"] = new List<NameID> { new NameID { ID = 7, Name = "MullBars" } };
            var records = new RuleLookupDimRecordList { ParentLookup = new RuleLookup { ID = 7, Name = "MullBars", GroupID = 3, BOMLookupType = BOMRuleLookupTypes.MullWidth } };
            records.Add(new RuleLookupDimRecord { Width = -0.00001, AttrValue = "-" });
            records.Add(new RuleLookupDimRecord { Width = 9.99999, AttrValue = "A" });
            records.Add(new RuleLookupDimRecord { Width = 19.99999, AttrValue = "B" });
            dataAccess.Answers["GetRuleLookupDimensionRecordList"] = records;

            using (var form = new FormEditRangeLookups())
            {
                form.Initialize(null, EditorMemory.Editor(dataAccess));
                form.Show();

                var names = dataAccess.Calls.First(c => c.MethodName == "GetRuleLookupTableNames");
                Assert.Equal(new object[] { RuleLookupUseTypes.BOMPart, RuleLookupTypes.Range, 0 }, names.Args);
                var read = dataAccess.Calls.First(c => c.MethodName == "GetRuleLookupDimensionRecordList");
                Assert.Equal(new object[] { 7, RuleLookupUseTypes.BillOfMaterials, true }, read.Args);

                Assert.Equal("MullBars", Field<TextBox>(form, "tbxRangeName").Text);
                Assert.Equal("Mull Thickness", Field<ComboBox>(form, "cboRangeVariables").SelectedItem.ToString());
                var rows = Field<DataGridView>(form, "dgvRangeRecords").Rows;
                Assert.Equal(2, rows.Count);
                Assert.Equal(0, (double)rows[0].Cells[0].Value, 6);
                Assert.Equal(10, (double)rows[0].Cells[1].Value, 6);
                Assert.Equal("A", rows[0].Cells[2].Value);
                Assert.Equal(10, (double)rows[1].Cells[0].Value, 6);
                Assert.Equal(20, (double)rows[1].Cells[1].Value, 6);
                Assert.Equal("B", rows[1].Cells[2].Value);
            }
        }

        /// <summary>
        /// A range table saved under each variable (a dimension, the mull length, the mull thickness) goes to the
        /// data access under a type the range-table list asks BOM_LookupTables for (blt_Type IN (3,4,5)), so it is
        /// listed; the rows' insert, over the catalog helper (none here), fails after the table's save.
        /// </summary>
        [Fact]
        public void ARangeTableSavedUnderEachVariableIsStoredUnderATypeTheListReads()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetWindowDimensions"] = new List<Question> { new Question { DisplayName = "Width", BackendName = "Width" } };
            var editor = EditorMemory.Editor(dataAccess);
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(0, System.Guid.Empty, "editor", editor.DataAccess));

            using (var form = new FormEditRangeLookups())
            {
                form.Initialize(null, editor);
                form.Show();
                var variables = Field<ComboBox>(form, "cboRangeVariables");
                for (int i = 0; i < variables.Items.Count; i++)
                {
                    form.GetType().GetMethod("btnRangeAdd_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, null });
                    Field<TextBox>(form, "tbxRangeName").Text = "Range" + i;
                    Field<DataGridView>(form, "dgvRangeRecords").Rows.Add(0.0, 10.0, "A");
                    variables.SelectedIndex = i;
                    Assert.ThrowsAny<TargetInvocationException>(() => form.GetType().GetMethod("Save", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null));
                }

                var saved = dataAccess.Calls.Where(c => c.MethodName == "AddRuleLookupTable").Select(c => (RuleLookup)c.Args[0]).ToList();
                Assert.Equal(new[] { 3, 4, 5 }, saved.Select(l => System.Convert.ToInt32(l.BOMLookupType)).OrderBy(t => t));
                Assert.All(saved, l => Assert.Equal(RuleLookupTypes.Range, l.LookupType));
            }
        }

        /// <summary>
        /// A save reads the ranges in order: a row whose min or max lies inside the row before it is refused with
        /// a message, its cells turn red and nothing is written.
        /// </summary>
        [Fact]
        public void OverlappingRangesAreRefusedAndNothingIsSaved()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetWindowDimensions"] = new List<Question>();

            using (var form = new FormEditRangeLookups())
            {
                form.Initialize(null, EditorMemory.Editor(dataAccess));
                form.Show();
                form.GetType().GetMethod("btnRangeAdd_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, null });
                Field<TextBox>(form, "tbxRangeName").Text = "Widths";
                var records = Field<DataGridView>(form, "dgvRangeRecords");
                records.Rows.Add(0.0, 10.0, "A");
                records.Rows.Add(5.0, 15.0, "B");

                bool saved = true;
                string said = MessageBoxCloser.Run(() => saved = (bool)form.GetType().GetMethod("Save", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null));

                Assert.False(saved);
                Assert.Equal("Ranges can't overlap and must be in order.", said);
                Assert.Equal(System.Drawing.Color.Red, records.Rows[1].Cells[0].Style.BackColor);
                Assert.Equal(System.Drawing.Color.White, records.Rows[0].Cells[0].Style.BackColor);
                Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "AddDimAttrPricingGroup" || c.MethodName == "AddRuleLookupTable");
            }
        }

        /// <summary>
        /// A copy whose save is refused (the table shows no ranges) leaves the source table current, so a later
        /// edit or delete acts on it and not on the unsaved copy.
        /// </summary>
        [Fact]
        public void ARefusedCopyLeavesTheSourceTableCurrent()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetRuleLookupTableNames"] = new List<NameID> { new NameID { ID = 7, Name = "MullBars" } };
            var records = new RuleLookupDimRecordList { ParentLookup = new RuleLookup { ID = 7, Name = "MullBars", GroupID = 3, BOMLookupType = BOMRuleLookupTypes.MullWidth } };
            dataAccess.Answers["GetRuleLookupDimensionRecordList"] = records;
            dataAccess.Answers["IsRuleLookupNameAvailable"] = true;

            using (var form = new FormEditRangeLookups())
            {
                form.Initialize(null, EditorMemory.Editor(dataAccess));
                form.Show();
                bool copied = true;
                var said = MessageBoxCloser.Answer(() => copied = (bool)form.GetType().GetMethod("CopyRange", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null), f => DialogResult.OK);

                Assert.False(copied);
                Assert.Equal(2, said.Count);
                Assert.Equal(3, Field<RuleLookup>(form, "_currentLookup").GroupID);
                Assert.Equal("MullBars", Field<TextBox>(form, "tbxRangeName").Text);
                Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "AddRuleLookupTable");
            }
        }
    }
}
