/*
 * Pairs a slab definition with a glass answer record, and can copy the pair by cloning each part.
 */
namespace WeltaRiaEditor
{
    public class EntryDoorSlabGlassOffsetCase
    {
        public EntryDoorSlabDefinition SlabDefinition { get;  set; }
        public RecordIdAndName GlassAnswer { get;  set; }
        

        public EntryDoorSlabGlassOffsetCase() 
            : this(new EntryDoorSlabDefinition(), new RecordIdAndName())
        { }

        /// <summary>
        /// Keeps the given objects as references without copying them.
        /// </summary>
        public EntryDoorSlabGlassOffsetCase(EntryDoorSlabDefinition Definition, RecordIdAndName Answer) 
        {
            GlassAnswer = Answer;
            SlabDefinition = Definition;
        }

        /// <summary>
        /// The initializer replaces the parameterless constructor's fresh defaults with clones of
        /// this case's parts.
        /// </summary>
        public EntryDoorSlabGlassOffsetCase Clone() {
            return new EntryDoorSlabGlassOffsetCase() { 
                GlassAnswer = this.GlassAnswer.Clone(),
                SlabDefinition = this.SlabDefinition.Clone()
            };
        }
    }
}
