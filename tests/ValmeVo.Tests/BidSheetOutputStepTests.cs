using System;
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
            Assert.False(step.CreateBidSheetCommand.CanExecute(null));

            step.FileLocation = "bids.csv";
            Assert.True(step.CreateBidSheetCommand.CanExecute(null));
            step.IncludeDealerPrice = false;
            Assert.False(step.CreateBidSheetCommand.CanExecute(null));

            step.IncludeCustomerPrice = true;
            Assert.False(step.CreateBidSheetCommand.CanExecute(null));
            step.CustomerModifierValue = 10;
            Assert.True(step.CreateBidSheetCommand.CanExecute(null));
        }
    }
}
