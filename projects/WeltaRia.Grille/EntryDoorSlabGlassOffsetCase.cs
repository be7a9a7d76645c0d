namespace WeltaRia
{
    /// <summary>A case of an entry door slab's glass offsets: the slab definition and main glass answer it applies to.</summary>
    public class EntryDoorSlabGlassOffsetCase
    {
        public EntryDoorSlabGlassOffsetCase(EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer)
        {
            SlabDefinition = slabDefinition;
            MainGlassAnswer = mainGlassAnswer;
        }

        public EntryDoorSlabDefinition SlabDefinition { get; }
        public Answer MainGlassAnswer { get; }
    }
}
