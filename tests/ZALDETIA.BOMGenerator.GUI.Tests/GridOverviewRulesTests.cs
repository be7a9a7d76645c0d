/*
 * Checks that GridOverview writes the rule comments a product's own copies carry into that
 * product's column of the main grid. The catalog assembly list gives the rows. The product's
 * assigned copies, with the same IDs, give each cell's text. That text is a category heading, a
 * blank line and one "+" line per comment.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using WeltaRiaEditor;
using Xunit;
using ZALDETIA.BOMGenerator.GUI;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    public class GridOverviewRulesTests
    {
        [Fact]
        public void TheRuleCommentsTheGridViewKeepsByCategory_AreShownInTheProductsCells()
        {
            Assembly frame = new Assembly { ID = "1", Name = "Frame" };
            frame.AssignedInstructions.Add(new Instruction { ID = "3", Name = "Cut" });
            // A product's own copies carry the rule comments, keyed as frmGridView keeps them.
            Assembly assigned = new Assembly { ID = "1", Name = "Frame", UserData = new Dictionary<BOMRuleCategories, string[]> { { BOMRuleCategories.AssemblyExclusion, new[] { "No frame on pictures" } } } };
            // The exclusion category here holds an empty array, so the instruction row's cell is
            // expected to hold only the value category's text.
            assigned.AssignedInstructions.Add(new Instruction { ID = "3", Name = "Cut", UserData = new Dictionary<BOMRuleCategories, string[]>
                { { BOMRuleCategories.AssemblyInstructionExclusion, new string[0] }, { BOMRuleCategories.AssemblyInstructionValue, new[] { "Cut at 45" } } } });
            BaseUnit casement = new BaseUnit { ID = "10", ShortDescription = "CA" };
            casement.AssignedAssemblies.Add(assigned);
            BaseUnitList products = new BaseUnitList();
            products.Add(casement);
            AssemblyList assemblies = new AssemblyList();
            assemblies.Add(frame);

            using (GridOverview overview = new GridOverview())
            {
                overview.Products = products;
                overview.Assemblies = assemblies;
                // Find searches nested controls because the second argument is true, and it
                // matches the grid by its control name, so renaming dgvMainGrid breaks this
                // lookup.
                DataGridView grid = (DataGridView)overview.Controls.Find("dgvMainGrid", true)[0];

                // Row 2 is the assembly row and row 4 its instruction row, as GridOverviewTests
                // lays them out. Column 5 is the first product's column.
                Assert.Equal("--Assembly Exclusion Assignment Descriptions--\r\n\r\n+ No frame on pictures\r\n", grid.Rows[2].Cells[5].Value);
                Assert.Equal("--Assembly Instruction Value Assignment Descriptions--\r\n\r\n+ Cut at 45\r\n", grid.Rows[4].Cells[5].Value);
            }
        }
    }
}
