using System.Collections.Generic;

namespace WeltaRia.DoorModels
{
    /// <summary>The presets of a door model.</summary>
    public class DoorModelPresetList : List<DoorModelPreset>
    {
    }
}
