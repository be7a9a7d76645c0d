using System.Collections.Generic;

namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>The cells of its window set's grid the window fills.</summary>
        public List<GridPosition> GridPositions { get; set; } = new List<GridPosition>();
    }
}
