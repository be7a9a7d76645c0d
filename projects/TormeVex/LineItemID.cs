using System;

namespace TormeVex
{
    /// <summary>A line item's ID with the IDs of its sub-lines.</summary>
    public class LineItemID
    {
        public Guid ParentLineItemID { get; set; }

        public LineItemIDList ChildIDs { get; } = new LineItemIDList();
    }
}
