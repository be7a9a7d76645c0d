using System.Collections;

namespace WeltaRia
{
    /// <summary>A configured product selection.</summary>
    public abstract class AWindowGroup
    {
        /// <summary>The drawing of the group, as the render control's prime containers.</summary>
        public abstract ArrayList GetPrimeContainers();
    }
}
