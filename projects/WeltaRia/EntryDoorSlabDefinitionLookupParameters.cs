namespace WeltaRia
{
    /// <summary>What an entry door slab definition is looked up by.</summary>
    public class EntryDoorSlabDefinitionLookupParameters
    {
    }
}
