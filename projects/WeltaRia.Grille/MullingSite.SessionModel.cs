using System;

namespace WeltaRia.BusinessLogic
{
    public partial class MullingSite
    {
        /// <summary>Names the site in a stacking check of the selected sites.</summary>
        public Guid ID { get; set; } = Guid.NewGuid();
    }
}
