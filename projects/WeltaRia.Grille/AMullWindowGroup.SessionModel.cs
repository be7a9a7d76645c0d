namespace WeltaRia
{
    public partial class AMullWindowGroup
    {
        /// <summary>Whether the group's special order was approved once (it stays so while the line is edited).</summary>
        public bool OnceSpecialOrderApproved { get; set; }

        /// <summary>The window group the mulled windows belong to.</summary>
        public AWindowGroup ParentWindowGroup
        {
            get { return Windows.Count == 0 || Windows[0].ParentWindowset == null ? null : Windows[0].ParentWindowset.ParentWindowGroup; }
        }
    }
}
