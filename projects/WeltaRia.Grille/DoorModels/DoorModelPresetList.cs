using System;
using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia.DoorModels
{
    /// <summary>The presets of a door model.</summary>
    public class DoorModelPresetList : List<DoorModelPreset>
    {
    }
}
