using System.Collections;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// A stained-glass design of a window: its glass layers (SGLayer), clusters (ClusterLayer) and the
    /// caming, box channel, spacer and backer that hold them. The configurator's stained glass derives from it.
    /// </summary>
    public abstract partial class AStainedGlass
    {
        public SGUnitType UnitType { get; set; }
        public ConfigurationStatus Status { get; set; }
        public string TotalThickness { get; set; } = "";
        public string DesignName { get; set; } = "";
        public ArrayList SGList { get; } = new ArrayList();
        public ArrayList ClusterList { get; } = new ArrayList();
        public SGComponent Caming { get; set; }
        public SGComponent Box { get; set; }
        public SGComponent Spacer { get; set; }
        public SGComponent Backer { get; set; }
    }
}
