using System.Collections.Generic;

namespace TormeVex
{
    public partial class WarrantyList : List<Warranty>
    {
    }
}
