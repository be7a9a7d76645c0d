namespace WeltaRia
{
    /// <summary>A group of glass offsets of an entry door slab.</summary>
    public class EntryDoorSlabGlassOffsetGroup
    {
    }
}
