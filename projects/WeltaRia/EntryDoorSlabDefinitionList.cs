using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The slab definitions of an entry door group.</summary>
    public class EntryDoorSlabDefinitionList : System.Collections.Generic.List<EntryDoorSlabDefinition>
    {
    }
}
