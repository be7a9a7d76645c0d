namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The group is being loaded from a saved configuration: its answers may not yet match.</summary>
        public bool LoadingConfiguration { get; set; }
    }
}
