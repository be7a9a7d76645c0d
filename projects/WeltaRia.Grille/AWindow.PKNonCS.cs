namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>True while the unit keeps its height when its column is resized (kept with the unit's PK data).</summary>
        public bool StickyHeight { get; set; }
    }
}
