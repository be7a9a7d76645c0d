using System.Collections;

namespace TormeVex
{
    /// <summary>The line item IDs of a line item master as a tree: one LineItemID per top-level line item.</summary>
    public class LineItemIDList : ArrayList
    {
    }
}
