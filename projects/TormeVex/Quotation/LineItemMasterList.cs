using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class LineItemMasterList : List<clsLineItemMaster> { }
}
