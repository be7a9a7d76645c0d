/*
 * Builds one catalog assembly holding an instruction and a part that has its own instruction. It
 * adds two products, and only the first lists the assembly. It then checks the grid GridOverview
 * lays out: the column count, the row types from row 2 down, the part instruction text and the
 * product header in row 0. It also checks that only the assigned product's cell on the assembly
 * row is shaded light gray.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.BOMGenerator.GUI;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    /// <summary>The grid view's overview (GridOverview): BOM items down, products across, as frmGridView hands them in.</summary>
    public class GridOverviewTests
    {
        [Fact]
        public void GridShowsEachItemUnderItsAssemblyAndMarksTheProductsItIsAssignedTo()
        {
            Assembly frame = new Assembly { ID = "1", Name = "Frame" };
            frame.AssignedInstructions.Add(new Instruction { ID = "3", Name = "Cut" });
            Part hinge = new Part { ID = "7", Name = "Hinge" };
            hinge.AssignedInstructions.Add(new Instruction { ID = "4", Name = "Drill" });
            frame.AssignedParts.Add(hinge);

            BaseUnit casement = new BaseUnit { ID = "10", ShortDescription = "CA", Series = "Vinyl" };
            // The product holds its own Assembly object with the catalog one's ID and name, not
            // the same instance. The second product gets no assemblies, so its column stays
            // unshaded.
            casement.AssignedAssemblies.Add(new Assembly { ID = "1", Name = "Frame" });
            BaseUnit picture = new BaseUnit { ID = "11", ShortDescription = "PW" };
            BaseUnitList products = new BaseUnitList();
            products.Add(casement);
            products.Add(picture);
            AssemblyList assemblies = new AssemblyList();
            assemblies.Add(frame);

            using (GridOverview overview = new GridOverview())
            {
                overview.Products = products;
                overview.Assemblies = assemblies;
                DataGridView grid = (DataGridView)overview.Controls.Find("dgvMainGrid", true)[0];

                // Seven columns means five item columns at indexes 0 to 4, then one per product:
                // CA at 5 and PW at 6.
                Assert.Equal(7, grid.Columns.Count);
                Assert.Equal(new[] { "Assembly", "InstructionsLabel", "AssemblyInstruction", "PartsLabel", "AssemblyPart", "PartInstruction" },
                    new[] { 2, 3, 4, 5, 6, 7 }.Select(r => (string)grid.Rows[r].Cells["colmRowType"].Value));
                Assert.Equal("Drill", grid.Rows[7].Cells["colmPartInstructions"].Value);
                // The header text must begin with the short description, a CRLF and the series;
                // anything after that is not checked.
                Assert.StartsWith("CA\r\nVinyl", (string)grid.Rows[0].Cells[5].Value);
                Assert.Equal(Color.LightGray, grid.Rows[2].Cells[5].Style.BackColor);
                Assert.NotEqual(Color.LightGray, grid.Rows[2].Cells[6].Style.BackColor);
            }
        }
    }
}
