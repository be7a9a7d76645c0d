/*
 * A List<LineItemMasterHashCode> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemMasterHashCodeList : List<LineItemMasterHashCode>
    {
    }
}
