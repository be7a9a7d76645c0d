/*
 * A List<LineItemHeldItem> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemHeldItemList : List<LineItemHeldItem>
    {
    }
}
