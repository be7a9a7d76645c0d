using System;

namespace WeltaRia.BusinessLogic
{
    public partial class MullingSite
    {
        /// <summary>Names the site in a stacking check of the selected sites.</summary>
        public Guid ID { get; set; } = Guid.NewGuid();
        /// <summary>The unit of the group the site is beside.</summary>
        public AWindowset Windowset { get; set; }
        /// <summary>Whether the site is on the unit's right; else on its left.</summary>
        public bool OnRight { get; set; }
    }
}
