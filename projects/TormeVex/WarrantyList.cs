using System.Collections.Generic;

namespace TormeVex
{
    public class WarrantyList : List<Warranty>
    {
    }
}
