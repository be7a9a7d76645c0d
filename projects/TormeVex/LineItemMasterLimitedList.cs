/*
 * A List<LineItemMasterLimited> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemMasterLimitedList : List<LineItemMasterLimited>
    {
    }
}
