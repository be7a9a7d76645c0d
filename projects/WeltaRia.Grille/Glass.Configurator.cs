using System.Collections.Generic;

namespace WeltaRia
{
    public partial class Glass
    {
        /// <summary>The drawing offsets of the pane; the standard serialization empties them with its segments.</summary>
        public List<DrawingOffset> Offsets { get; } = new List<DrawingOffset>();
    }
}
