/*
 * A list of customer price items with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class CustomerPriceItemList : List<CustomerPriceItem> { }
}
