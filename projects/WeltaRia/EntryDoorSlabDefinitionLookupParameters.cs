namespace WeltaRia
{
    /// <summary>What an entry door slab definition is looked up by.</summary>
    public class EntryDoorSlabDefinitionLookupParameters
    {

        public EntryDoorGroupSizeType GroupSizeType { get; set; }

        public int GroupId { get; set; }

        public Answer CallWidth { get; set; }

        public Answer CallHeight { get; set; }

        /// <summary>The cache key of the lookup.</summary>
        public string GetKey()
        {
            return string.Join("|", GroupId, CallWidth == null ? null : CallWidth.BackendName, CallHeight == null ? null : CallHeight.BackendName, GroupSizeType);
        }
    }
}
