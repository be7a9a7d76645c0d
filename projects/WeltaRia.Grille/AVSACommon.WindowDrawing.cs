namespace WeltaRia
{
    public abstract partial class AVSACommon
    {
        /// <summary>The window group of the common's units: its first unit's.</summary>
        public AWindowGroup GetWindowGroup()
        {
            return Windows.Count == 0 ? null : ((AWindow)Windows[0]).GetWindowGroup();
        }
    }
}
