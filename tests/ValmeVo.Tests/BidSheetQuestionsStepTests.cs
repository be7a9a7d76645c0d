/*
 * Gives the questions step a global-changes XML with two brands, of which only brand 7 is
 * selected. Once the step is current, it should offer only that brand's visible questions that
 * have answers, without the blank answer, and share its list with the sheet. The step should
 * accept the chosen answers only while the rows they multiply into stay within the sheet's maximum
 * of two.
 */
using System;
using System.Linq;
using TormeVex;
using ValmeVo.ViewModels;
using ValmeVoTypes;
using Xunit;

namespace ValmeVo.Tests
{
    public class BidSheetQuestionsStepTests
    {
        /// <summary>
        /// Brand 7 has Color, with a blank answer between White and Tan, plus a hidden question and
        /// a question with no answers; brand 8 has no selected windowset.
        /// </summary>
        private const string GlobalChanges =
            "<GlobalChanges>" +
            "<Group name='Windows' brandid='7'><Header><Name>Options</Name>" +
            "<Question><Name>Color</Name><Visible>True</Visible><Answer><Name>White</Name></Answer><Answer><Name> </Name></Answer><Answer><Name>Tan</Name></Answer></Question>" +
            "<Question><Name>Hidden</Name><Visible>False</Visible><Answer><Name>A</Name></Answer></Question>" +
            "<Question><Name>Empty</Name><Visible>True</Visible></Question>" +
            "</Header></Group>" +
            "<Group name='Doors' brandid='8'><Header><Name>Options</Name>" +
            "<Question><Name>Swing</Name><Visible>True</Visible><Answer><Name>Left</Name></Answer></Question>" +
            "</Header></Group>" +
            "</GlobalChanges>";

        [Fact]
        public void StepOffersTheSelectedBrandsVisibleAnsweredQuestionsAndRefusesTooManyRows()
        {
            BidSheet sheet = new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct { GlobalChanges = GlobalChanges }) { MaximumConfigurationsAllowed = 2 };
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 1, BrandID = 7 });
            sheet.SelectedDimensionOption = DimensionOptionTypes.CallSize;
            sheet.CallSizeCells.Add(new CallSizeCell { Column = 0, Row = 0, IsSelected = true });
            BidSheetQuestionsStepViewModel step = new BidSheetQuestionsStepViewModel(sheet);

            // The questions are read only after the step is made current.
            step.IsCurrentStep = true;

            GlobalChangeDataForBrand brand = Assert.Single(step.GlobalChanges);
            Assert.Equal("7", brand.ID);
            GlobalChangeDataQuestion color = Assert.Single(brand.QuestionGroups.Single().Questions);
            Assert.Equal(new[] { "White", "Tan" }, color.Answers.Select(a => a.Name));
            // The sheet holds the same list object the step shows, not a copy.
            Assert.Same(step.GlobalChanges, sheet.QuestionCombinations);

            color.Answers.ForEach(a => a.IsSelected = true);
            // Two answers times one selected cell make two rows, which is the maximum; a second
            // cell makes four, and the step refuses.
            Assert.True(step.FinishStep());
            sheet.CallSizeCells.Add(new CallSizeCell { Column = 1, Row = 0, IsSelected = true });
            Assert.False(step.FinishStep());
        }
    }
}
