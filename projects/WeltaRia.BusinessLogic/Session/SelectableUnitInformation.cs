using System;

namespace WeltaRia.BusinessLogic
{
    /// <summary>A unit of the configuration that the user can select: a window, or a mulled unit made of several.</summary>
    public class SelectableUnitInformation
    {
        public Guid ID { get; set; }
        public bool IsWindow { get; set; }
        /// <summary>The window, where the unit is one.</summary>
        public AWindow Window { get; set; }
    }
}
