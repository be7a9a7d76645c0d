using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A configured product selection: its window sets.</summary>
    public class AWindowGroup
    {
        public List<AWindowset> WindowSets { get; } = new List<AWindowset>();
    }
}
