using Xunit;

namespace ZALDETIA.Controls.LineItemControl.Tests
{
    /// <summary>WPFLineItemDisplayControl's rows run on WPF, which Mono lacks; their edit and cancel switches are checked through the column names they match.</summary>
    public class LineItemDisplayColumnsTests
    {
        [Fact]
        public void TheCustomersPriceCellIsEditedUnderTheDealersPriceColumn()
        {
            // ProcessEditAction and CancelTxtEditing match the price cell as DealerCalculatedPrice, then
            // take its price type; the customer's cell is added as CustomerCalculatedPrice.
            Assert.Equal(LineItemDisplayColumns.DealerCalculatedPrice, LineItemDisplayColumns.CustomerCalculatedPrice);
        }
    }
}
