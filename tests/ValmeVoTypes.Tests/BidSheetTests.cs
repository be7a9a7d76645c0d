/*
 * Checks how BidSheet counts the configurations a selection would make and how it clears its
 * selections. Each case starts from a sheet limited to 10 configurations and adds windowsets, a
 * dimension option and per-brand answers. GetNumCombos is then compared with counts worked out by
 * hand and with the limit. The clearing case hands the sheet list instances it keeps and checks
 * afterwards that those same instances were emptied, not replaced.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ValmeVoTypes;
using Xunit;

namespace ValmeVoTypes.Tests
{
    public class BidSheetTests
    {
        /// <summary>
        /// The limit of 10 lies between the 9 and 12 combinations the call size case produces, so
        /// selecting one more cell crosses it.
        /// </summary>
        private static BidSheet NewSheet()
        {
            return new BidSheet(null, Guid.NewGuid(), null) { MaximumConfigurationsAllowed = 10 };
        }

        /// <summary>
        /// Answers are named by the question name plus their position and selected by the flags in
        /// order: Question("Color", true, true, false) gives Color0 and Color1 selected and Color2
        /// not.
        /// </summary>
        private static GlobalChangeDataQuestion Question(string name, params bool[] selected)
        {
            return new GlobalChangeDataQuestion(name, selected.Select((s, i) => new GlobalChangeDataAnswer { Name = name + i, IsSelected = s }).ToList());
        }

        [Fact]
        public void CallSizeRowsAreWindowsetsTimesSelectedCellsTimesTheirBrandsAnswerCombinations()
        {
            BidSheet sheet = NewSheet();
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 1, BrandID = 7 });
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 2, BrandID = 8 });
            sheet.SelectedDimensionOption = DimensionOptionTypes.CallSize;
            // Four cells in row 0, of which only columns 0 to 2 are selected, so three cells
            // count.
            for (int i = 0; i < 4; i++)
            {
                sheet.CallSizeCells.Add(new CallSizeCell { Column = i, Row = 0, IsSelected = i < 3 });
            }
            // Brand 7: two answers of one question and one of another make 2 combinations; a
            // question with nothing selected multiplies nothing. Brand 8 has no questions.
            sheet.QuestionCombinations = new List<GlobalChangeDataForBrand>
            {
                new GlobalChangeDataForBrand
                {
                    ID = "7",
                    QuestionGroups = new List<GlobalChangeDataQuestionGroup>
                    {
                        new GlobalChangeDataQuestionGroup("Options", new List<GlobalChangeDataQuestion>
                        {
                            Question("Color", true, true, false), Question("Glass", true), Question("Grille", false, false)
                        })
                    }
                }
            };

            // The brands come back in windowset order, and brand 8 is listed even though it has no
            // question combinations.
            Assert.Equal(new[] { 7, 8 }, sheet.GetSelectedBrands());
            // Worked count: brand 7 has 2 selected Color answers times 1 Glass answer, so 2
            // combinations; three cells times 2 gives 6. Brand 8 counts as one combination, so
            // three cells times 1 gives 3; the total of 9 stays within 10.
            Assert.Equal(3 * 2 + 3 * 1, sheet.GetNumCombos());
            Assert.True(sheet.GetNumCombos() <= sheet.MaximumConfigurationsAllowed);
            // With four cells selected the count becomes 4 × 2 + 4 × 1 = 12, which is over the
            // limit.
            sheet.CallSizeCells[3].IsSelected = true;
            Assert.True(sheet.GetNumCombos() > sheet.MaximumConfigurationsAllowed);
        }

        [Fact]
        public void FrameSizeRowsCountTheStepsOfBothRangesAndNoneUntilTheIncrementsAreSet()
        {
            BidSheet sheet = NewSheet();
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 1, BrandID = 7 });
            sheet.SelectedDimensionOption = DimensionOptionTypes.FrameSize;
            // As the frame size step stores the limits: the increment is not set yet.
            sheet.FrameWidthInfo = new FrameSizeData { IsWidth = true, MinSize = 24, MaxSize = 36, SizeIncrement = -1 };
            sheet.FrameHeightInfo = new FrameSizeData { MinSize = 30, MaxSize = 40, SizeIncrement = -1 };
            // An increment of -1 leaves the range incomplete, and the count stays 0 while either
            // range is incomplete.
            Assert.False(sheet.FrameWidthInfo.IsComplete());
            Assert.Equal(0, sheet.GetNumCombos());

            sheet.FrameWidthInfo.SizeIncrement = 6;
            sheet.FrameHeightInfo.SizeIncrement = 4;
            // Width 24 to 36 in steps of 6 gives 24, 30 and 36; height 30 to 40 in steps of 4
            // gives 30, 34 and 38. That is 3 × 3 with one windowset.
            Assert.Equal(3 * 3, sheet.GetNumCombos());
        }

        [Fact]
        public void ChangingTheWindowsetsClearsTheSizesTheStepsShareAndTheAnswers()
        {
            BidSheet sheet = NewSheet();
            // The sheet keeps these exact list objects, so checking them after the clear shows
            // they were emptied in place.
            var stepCells = new List<CallSizeCell> { new CallSizeCell { IsSelected = true } };
            var stepBlocks = new List<BlockSizeAnswer> { new BlockSizeAnswer { Name = "A" } };
            sheet.CallSizeCells = stepCells;
            sheet.BlockSizes = stepBlocks;
            sheet.FrameWidthInfo = new FrameSizeData();
            sheet.QuestionCombinations = new List<GlobalChangeDataForBrand>
            {
                new GlobalChangeDataForBrand { ID = "7", QuestionGroups = new List<GlobalChangeDataQuestionGroup>
                    { new GlobalChangeDataQuestionGroup("Options", new List<GlobalChangeDataQuestion> { Question("Color", true) }) } }
            };
            int cleared = 0;
            // Counts ClearDimensions raises; the two clear calls together are expected to raise it
            // once.
            sheet.ClearDimensions += (s, e) => cleared++;
            Assert.True(sheet.HasDimensionsSelected());
            Assert.True(sheet.HasQuestionsSelected());

            sheet.ClearSelectedDimensions();
            sheet.ClearSelectedQuestions();

            // The steps find their own lists empty and load them again.
            Assert.Empty(stepCells);
            Assert.Empty(stepBlocks);
            // The frame width data is set to null rather than emptied.
            Assert.Null(sheet.FrameWidthInfo);
            Assert.Equal(1, cleared);
            Assert.False(sheet.HasDimensionsSelected());
            Assert.False(sheet.HasQuestionsSelected());
            Assert.Empty(sheet.QuestionCombinations);
        }
    }
}
