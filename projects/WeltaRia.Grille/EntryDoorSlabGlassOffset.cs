using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A glass offset of an entry door slab.</summary>
    public class EntryDoorSlabGlassOffset
    {
    }
}
