/*
 * Checks that a line's SmartClone copies its serialized drawing stream only when its third flag is
 * true. A line item's SmartClone with both flags false leaves the item's drawing null.
 */
using System.IO;
using TormeVex.Quotation;
using Xunit;

namespace TormeVex.Tests
{
    public class LineItemMasterTests
    {
        [Fact]
        public void ACopyKeepsTheLinesDrawingOnlyWhenAskedTo()
        {
            clsLineItemMaster line = new clsLineItemMaster(1) { SerializedDrawingPrimes = new MemoryStream(new byte[] { 1, 2, 3 }) };
            line.LineItems.Add(new clsLineItem { SerializedDrawingPrimes = new MemoryStream(new byte[] { 4 }) });

            Assert.Equal(new byte[] { 1, 2, 3 }, line.SmartClone(2, true, true, true).SerializedDrawingPrimes.ToArray());
            Assert.Null(line.SmartClone(2, true, false, true).SerializedDrawingPrimes);
            Assert.Null(line.LineItems[0].SmartClone(false, false).SerializedDrawingPrimes);
        }
    }
}
