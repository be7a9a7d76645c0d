/*
 * Covers the bid sheet output step: when CreateBidSheetCommand may run, how customer prices are
 * derived from the list or dealer price, and the CSV the step writes for call size and block size
 * sheets. The CSV tests call the step's non-public methods by reflection in this order: generate
 * the answer combinations, build the rows, then write them. Between building and writing, the
 * tests set the rows' prices and sizes by hand.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using TormeVex;
using ValmeVo.ViewModels;
using ValmeVoTypes;
using Xunit;

namespace ValmeVo.Tests
{
    public class BidSheetOutputStepTests
    {
        [Fact]
        public void BidSheetIsMadeOnlyWithAFileAndAPriceAndACustomerModifierAboveZero()
        {
            BidSheetOutputStepViewModel step = new BidSheetOutputStepViewModel(new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct()));
            // A new step has no file location, and the command cannot run.
            Assert.False(step.CreateBidSheetCommand.CanExecute(null));

            step.FileLocation = "bids.csv";
            Assert.True(step.CreateBidSheetCommand.CanExecute(null));
            // Dropping the dealer price turns the command off, so at least one price column is
            // needed.
            step.IncludeDealerPrice = false;
            Assert.False(step.CreateBidSheetCommand.CanExecute(null));

            step.IncludeCustomerPrice = true;
            // Including the customer price with no modifier above zero keeps the command off, and
            // a modifier of 10 turns it on.
            Assert.False(step.CreateBidSheetCommand.CanExecute(null));
            step.CustomerModifierValue = 10;
            Assert.True(step.CreateBidSheetCommand.CanExecute(null));
        }

        [Fact]
        public void CustomerPriceModifiersDiscountFromListAndMarkUpFromDealer()
        {
            BidSheetOutputStepViewModel step = new BidSheetOutputStepViewModel(new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct()));
            // The option derived from the list price comes first and is selected from the start;
            // the second option is derived from the dealer price.
            CustomerPriceOption fromList = step.CustomerPriceOptions[0], fromDealer = step.CustomerPriceOptions[1];
            Assert.Same(fromList, step.SelectedCustomerPriceOption);
            Assert.Equal(CustomerPriceOptionTypes.ListPrice, fromList.OptionType);
            Assert.Equal(CustomerPriceOptionTypes.DealerPrice, fromDealer.OptionType);
            // Picks a modifier kind on the option by index and prices basePrice with value. From a
            // list price of 100 this gives 100 - 10 = 90, 100 less 10% = 90, and 100 * 0.5 = 50.
            double Price(CustomerPriceOption option, int modifier, double basePrice, double value)
            {
                option.SelectedModOption = option.ModifierOptions[modifier];
                return option.CalcPrice(basePrice, value);
            }
            // Amount, percent and multiplier off the list price; amount, percent and gross margin on the dealer price.
            Assert.Equal(new[] { 90.0, 90.0, 50.0 }, new[] { Price(fromList, 0, 100, 10), Price(fromList, 1, 100, 10), Price(fromList, 2, 100, 0.5) });
            // From a dealer price of 75: 75 + 10 = 85, 75 plus 20% = 90, and a 25% gross margin
            // gives 75 / (1 - 0.25) = 100, of which the 25 added is a quarter.
            Assert.Equal(new[] { 85.0, 90.0, 100.0 }, new[] { Price(fromDealer, 0, 75, 10), Price(fromDealer, 1, 75, 20), Price(fromDealer, 2, 75, 25) });
        }

        [Fact]
        public void CsvHasOneColumnPerQuestionAndRowsOfABrandWithoutAnswersWriteDashes()
        {
            // A call size sheet with two windowsets of different brands and one selected cell,
            // width 2030 by height 3040.
            BidSheet sheet = new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct()) { MaximumConfigurationsAllowed = 10, SelectedDimensionOption = DimensionOptionTypes.CallSize };
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 1, BrandID = 7, Name = "DH" });
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 2, BrandID = 8, Name = "CA" });
            sheet.WidthHeaders.Add(new CallSizeHeader { Name = "2030", Index = 0 });
            sheet.HeightHeaders.Add(new CallSizeHeader { Name = "3040", Index = 0 });
            sheet.CallSizeCells.Add(new CallSizeCell { Column = 0, Row = 0, IsSelected = true });
            // Brand 7 answers Color twice; brand 8 answers nothing, so its rows carry no changes.
            var answers = new List<GlobalChangeDataAnswer> { new GlobalChangeDataAnswer { Name = "White", IsSelected = true }, new GlobalChangeDataAnswer { Name = "Tan", IsSelected = true } };
            // Brand data is keyed by its ID as the string "7", alongside BrandID 7 of the DH
            // windowset.
            sheet.QuestionCombinations = new List<GlobalChangeDataForBrand>
            {
                new GlobalChangeDataForBrand { ID = "7", QuestionGroups = new List<GlobalChangeDataQuestionGroup>
                    { new GlobalChangeDataQuestionGroup("Options", new List<GlobalChangeDataQuestion> { new GlobalChangeDataQuestion("Color", answers) }) } }
            };
            // The temp file already exists; the CSV replaces its contents, and the finally block
            // deletes it.
            BidSheetOutputStepViewModel step = new BidSheetOutputStepViewModel(sheet) { FileLocation = Path.GetTempFileName() };
            // Run invokes a non-public instance method of the step by name and returns its result.
            object Run(string name, params object[] args) => typeof(BidSheetOutputStepViewModel).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(step, args);
            try
            {
                // Rows are built from the combinations, so these are generated first; DH gets one
                // combination per selected Color answer, White and Tan.
                Run("GenerateGlobalChangeCombinations");
                var rows = (List<BidSheetRow>)Run("GetBidSheetPossibleRowsForCallSize");
                // Dealer price is WSID * 100.5, so DH (WSID 1) costs 100.5 and CA (WSID 2) costs
                // 201, written as $100.50 and $201.00.
                rows.ForEach(r => r.DealerPrice = r.Wsid * 100.5);
                Run("WriteBidSheetCsv", rows);
                // Color gets its own column between the sizes and the price, and the frame sizes
                // are never set, so they are written as 0.
                Assert.Equal(new[]
                {
                    "Unit,Call Width,Call Height,Frame Width,Frame Height,Color,Dealer Price",
                    "DH,2030,3040,0,0,White,$100.50", "DH,2030,3040,0,0,Tan,$100.50", "CA,2030,3040,0,0,-,$201.00"
                }, File.ReadAllLines(step.FileLocation));
            }
            finally
            {
                File.Delete(step.FileLocation);
            }
        }

        [Fact]
        public void BlockSizeRowsAreOnePerSelectedBlockSizeWithTheChosenPriceColumnsAndNotes()
        {
            BidSheet sheet = new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct()) { MaximumConfigurationsAllowed = 10, SelectedDimensionOption = DimensionOptionTypes.BlockSize };
            sheet.SelectedWindowsets.Add(new BidSheetWindowset { WSID = 1, BrandID = 7, Name = "DH" });
            // Of the three block sizes only 24x36 and 36x48 are selected, so 30x40 gives no row.
            sheet.BlockSizes.Add(new BlockSizeAnswer { Name = "24x36", IsSelected = true });
            sheet.BlockSizes.Add(new BlockSizeAnswer { Name = "30x40" });
            sheet.BlockSizes.Add(new BlockSizeAnswer { Name = "36x48", IsSelected = true });
            // Including the list and customer prices adds their columns after the dealer price.
            BidSheetOutputStepViewModel step = new BidSheetOutputStepViewModel(sheet) { FileLocation = Path.GetTempFileName(), IncludeListPrice = true, IncludeCustomerPrice = true, IncludeDefaultsInOutput = true };
            object Run(string name, params object[] args) => typeof(BidSheetOutputStepViewModel).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(step, args);
            try
            {
                Run("GenerateGlobalChangeCombinations");
                var rows = (List<BidSheetRow>)Run("GetBidSheetPossibleRowsForBlockSize");
                // Every row gets the same hand-set values; 23.5 is written as it stands, while the
                // unset frame height is written as 0.
                rows.ForEach(r => { r.FrameWidth = 23.5f; r.DealerPrice = 100; r.ListPrice = 150; r.CustomerPrice = 135.5; r.Notes = "Color"; });
                Run("WriteBidSheetCsv", rows);
                // With no question data on this sheet, no question columns sit between the sizes
                // and the prices.
                Assert.Equal(new[]
                {
                    "Unit,Block Size,Frame Width,Frame Height,Dealer Price,List Price,Customer Price,Notes",
                    "DH,24x36,23.5,0,$100.00,$150.00,$135.50,Color", "DH,36x48,23.5,0,$100.00,$150.00,$135.50,Color"
                }, File.ReadAllLines(step.FileLocation));
            }
            finally
            {
                File.Delete(step.FileLocation);
            }
        }
    }
}
