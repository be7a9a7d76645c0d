namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>The unit keeps its width when its windowset's sizes are synced (the user sized it).</summary>
        public virtual bool StickyWidth { get; set; }

        /// <summary>The unit keeps its height when its windowset's sizes are synced (the user sized it).</summary>
        public virtual bool StickyHeight { get; set; }

        /// <summary>The unit's mulls are always mirrored.</summary>
        public virtual bool AllwaysMirror { get; set; }
    }
}
