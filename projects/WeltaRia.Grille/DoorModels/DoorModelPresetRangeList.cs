using System.Collections.Generic;

namespace WeltaRia.DoorModels
{
    /// <summary>The size ranges of a door model preset.</summary>
    public class DoorModelPresetRangeList : List<DoorModelPresetRange>
    {
    }
}
