using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class CustomerPriceItemList : List<CustomerPriceItem> { }
}
