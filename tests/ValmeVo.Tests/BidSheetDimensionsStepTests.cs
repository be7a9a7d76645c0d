/*
 * Drives the bid sheet's dimensions step. Selecting an option makes it current, clears the other
 * option and sets the sheet's dimension kind. A width header command then selects a column of the
 * call size grid, which the step accepts. Adding a height row afterwards makes FinishStep return
 * false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using TormeVex;
using ValmeVo.ViewModels;
using ValmeVoTypes;
using Xunit;

namespace ValmeVo.Tests
{
    public class BidSheetDimensionsStepTests
    {
        [Fact]
        public void AChosenOptionIsTheSheetsSizesAndAGridHeaderSelectsItsColumn()
        {
            // The sheet allows at most two configurations; the grid selection below first stays
            // within that and then goes past it.
            BidSheet sheet = new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct()) { MaximumConfigurationsAllowed = 2 };
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 1, BrandID = 7 });
            BidSheetDimensionsStepViewModel step = new BidSheetDimensionsStepViewModel(sheet);
            // The first option is taken to be call size and the second frame size, as the
            // assertion on SelectedDimensionOption checks.
            ABidSheetDimensionsStepViewModelBase callSize = step.DimensionOptions[0], frameSize = step.DimensionOptions[1];

            // The option's radio button: the last one clicked is current and the sheet's kind of size.
            frameSize.IsSelectedOption = true;
            callSize.IsSelectedOption = true;
            Assert.Same(callSize, step.CurrentDimensionOption);
            Assert.False(frameSize.IsSelectedOption);
            Assert.Equal(DimensionOptionTypes.CallSize, sheet.SelectedDimensionOption);

            // The call size grid as the configurator's function 215 fills it: 2 widths by 2 heights.
            var cells = new List<CallSizeCell>();
            for (int i = 0; i < 4; i++)
                cells.Add(new CallSizeCell { Column = i % 2, Row = i / 2 });
            // Cells is set by reflection on the option's runtime type, and the same list goes to
            // the sheet, so the command and the step share one set of cells.
            callSize.GetType().GetProperty("Cells").SetValue(callSize, cells);
            sheet.CallSizeCells = cells;
            ICommand selectWidth = (ICommand)callSize.GetType().GetProperty("SelectWidthCommand").GetValue(callSize);

            // The arguments are the header index and its new check state; column 1 selects cells 1
            // and 3.
            selectWidth.Execute(new object[] { 1, (bool?)true });
            Assert.Equal(new[] { false, true, false, true }, cells.Select(c => c.IsSelected));
            Assert.True(step.IsValidToAdvance());
            Assert.True(step.FinishStep());

            ((ICommand)callSize.GetType().GetProperty("SelectHeightCommand").GetValue(callSize)).Execute(new object[] { 0, (bool?)true });
            // Row 0 adds cell 0, leaving three cells selected against the sheet's maximum of two,
            // and the step no longer finishes.
            Assert.False(step.FinishStep());
        }
    }
}
