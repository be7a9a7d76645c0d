namespace WeltaRia
{
    public partial class AWindowGroup
    {
        /// <summary>Set by a PK library when a change (WeltaRia.PKLibrary.Derived's "Force Mull Break") asks the group's StartYs to be worked out again.</summary>
        public bool ForceCalculateStartYs { get; set; }
    }
}
