using System.Collections;

namespace WeltaRia
{
    public partial class AMullWindowGroup
    {
        /// <summary>The mulls joining the group's windows.</summary>
        public ArrayList Mulls { get; } = new ArrayList();

        /// <summary>The groups nested in this one.</summary>
        public ArrayList Children { get; } = new ArrayList();
    }
}
