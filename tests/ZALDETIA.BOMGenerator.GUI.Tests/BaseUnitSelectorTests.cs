using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    /// <summary>The base unit selector the grid view's properties and the main window pick products with.</summary>
    public class BaseUnitSelectorTests
    {
        /// <summary>
        /// The short description criterion keeps the units that hold it, case sensitively; Add is offered only while
        /// no unit has exactly the criteria typed: a short description that only part of a unit's holds still lets a new unit be added.
        /// </summary>
        [Fact]
        public void ShortDescriptionCriterionKeepsTheUnitsThatHoldItCaseSensitivelyAndAddIsOfferedOnlyWhileNoUnitHasExactlyIt()
        {
            using (BaseUnitSelector selector = new BaseUnitSelector())
            {
                selector.AvailableBaseUnits.Add(new BaseUnit { ID = "1", ShortDescription = "Front Door" });
                selector.AvailableBaseUnits.Add(new BaseUnit { ID = "2", ShortDescription = "front door" });
                selector.AvailableBaseUnits.Add(new BaseUnit { ID = "3", ShortDescription = "Casement" });
                Control add = selector.Controls.Find("btnAdd", true)[0];
                foreach (var typed in new[] { new { Text = "Door", Offered = true }, new { Text = "Front Door", Offered = false } })
                {
                    selector.Controls.Find("tbxShortDescription", true)[0].Text = typed.Text;
                    selector.SetAvailableCriteria(new AssemblyList(), new RoutingCodeList(), new InstructionList(), new PartList(), new InstructionList());

                    Assert.Equal(new[] { "1" }, selector.CurrentFilteredBaseUnits.Select(u => u.ID));
                    Assert.Equal(typed.Offered, add.Enabled);
                }
            }
        }
    }
}
