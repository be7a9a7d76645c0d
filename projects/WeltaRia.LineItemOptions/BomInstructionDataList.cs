using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    /// <summary>The instructions of one BOM level, with the window, window set and glass they belong to.</summary>
    public class BomInstructionDataList : List<BomInstructionData>
    {
        public int WindowNumber { get; set; }
        public int WindowSetNumber { get; set; }
        public int WindowSetID { get; set; }
        public int GlassNumber { get; set; }
    }
}
