/*
 * A List<LineItemMasterReorderLine> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemMasterReorderLineList : List<LineItemMasterReorderLine>
    {
    }
}
