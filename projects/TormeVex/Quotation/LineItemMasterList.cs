using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList : List<clsLineItemMaster> { }
}
