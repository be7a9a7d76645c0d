namespace WeltaRia
{
    public partial class SyncWindowSetDataParameters
    {
        /// <summary>The window set whose answers are synced from.</summary>
        public AWindowset SourceWindowset { get; set; }
        /// <summary>The window set that takes them.</summary>
        public AWindowset TargetWindowset { get; set; }
    }
}
