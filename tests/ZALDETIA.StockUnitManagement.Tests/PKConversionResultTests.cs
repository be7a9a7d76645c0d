/*
 * Tests PKConversionResult's two ways of building a result. The first merges two existing results:
 * it joins their short messages with " / ", keeps the worse colour and carries each error flag
 * across. The second reads a line item master, a changes XML string and a success flag. From these
 * it sets the message, the colour and the HardStop, FatalError and Warning flags according to each
 * message's ErrorLevel.
 */
using System.Drawing;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.StockUnitManagement.Tests
{
    public class PKConversionResultTests
    {
        [Fact]
        public void MergingTwoResults_KeepsTheWorstColourAndJoinsTheMessages()
        {
            var warning = new PKConversionResult { Warning = true, ShortMessage = "Changed", ResultColor = PKConversionResult.RESULTCOLOR_WARNING, ContinueWithoutUserClick = true };
            var fatal = new PKConversionResult { FatalError = true, ShortMessage = "Broken", ResultColor = PKConversionResult.RESULTCOLOR_FATALERROR, ContinueWithoutUserClick = false };
            var ok = new PKConversionResult { ShortMessage = PKConversionResult.OK_MESSAGE, ResultColor = PKConversionResult.RESULTCOLOR_OK };

            // Both the warning and the fatal flags survive the merge, and ContinueWithoutUserClick
            // ends up false because the fatal side has it false.
            var merged = new PKConversionResult(warning, fatal);
            Assert.Equal("Changed / Broken", merged.ShortMessage);
            Assert.Equal(PKConversionResult.RESULTCOLOR_FATALERROR, merged.ResultColor);
            Assert.True(merged.FatalError && merged.Warning && !merged.ContinueWithoutUserClick);

            // OK_MESSAGE is dropped when it meets a real message, so merging ok with warning gives
            // just "Changed" with no separator.
            Assert.Equal("Changed", new PKConversionResult(ok, warning).ShortMessage);
        }

        [Fact]
        public void MergingWithABlankResult_KeepsTheOtherMessageAlone()
        {
            var changed = new PKConversionResult { ShortMessage = "Changed" };

            // A blank result adds neither its message nor a " / " separator.
            Assert.Equal("Changed", new PKConversionResult(new PKConversionResult(), changed).ShortMessage);
        }

        [Fact]
        public void UpdateResult_ReadsSuccessHardStopAndTheFailureMessageLevels()
        {
            // A default configuration object is enough for these constructor calls.
            var config = new clsApplicationConfiguration();

            // Success with an empty Changes element gives the OK message and leaves MessagesXML
            // null.
            var ok = new PKConversionResult(new clsLineItemMaster(), "<Changes/>", true, config, null, false, 7);
            Assert.Equal(PKConversionResult.OK_MESSAGE, ok.ShortMessage);
            Assert.Null(ok.MessagesXML);

            // A hard-stop line sets HardStop and the hard-stop colour even though the run
            // succeeded.
            var stopped = new PKConversionResult(new clsLineItemMaster { StopType = StopTypeEnum.e_HardStop }, "", true, config, null, false, 7);
            Assert.True(stopped.HardStop);
            Assert.Equal(PKConversionResult.RESULTCOLOR_HARDSTOP, stopped.ResultColor);

            // On failure, ErrorLevel 2 marks the result fatal.
            var fatal = new PKConversionResult(new clsLineItemMaster(), "<Changes><M Text=\"x\" ErrorLevel=\"2\"/></Changes>", false, config, null, false, 7);
            Assert.True(fatal.FatalError);
            Assert.Equal("Unit has fatal errors", fatal.ShortMessage);

            // ErrorLevel 0 gives "Unit has errors" and sets HardStop rather than FatalError.
            var errors = new PKConversionResult(new clsLineItemMaster(), "<Changes><M Text=\"x\" ErrorLevel=\"0\"/></Changes>", false, config, null, false, 7);
            Assert.True(errors.HardStop);
            Assert.Equal("Unit has errors", errors.ShortMessage);

            // ErrorLevel 1 gives a warning with the warning colour.
            var warned = new PKConversionResult(new clsLineItemMaster(), "<Changes><M Text=\"x\" ErrorLevel=\"1\"/></Changes>", false, config, null, false, 7);
            Assert.True(warned.Warning);
            Assert.Equal(PKConversionResult.RESULTCOLOR_WARNING, warned.ResultColor);
        }
    }
}
