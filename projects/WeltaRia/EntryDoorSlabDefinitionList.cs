using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The slab definitions of an entry door group.</summary>
    public class EntryDoorSlabDefinitionList : System.Collections.Generic.List<EntryDoorSlabDefinition>
    {
    }
}
