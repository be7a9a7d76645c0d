using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A touch quote's takeoff values handed to the PK library once the product of a new line is chosen.</summary>
    public class FromTakeoffAfterProductSelectionParameters
    {
        public AWindowGroup WindowGroup { get; set; }
        public List<UnitTakeoffData> TakeoffData { get; set; }
        /// <summary>The window set of the group the values are for.</summary>
        public int WindowSetIndex { get; set; }
    }
}
