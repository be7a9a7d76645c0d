/*
 * A List<LineItemRetention> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemRetentionList : List<LineItemRetention>
    {
    }
}
