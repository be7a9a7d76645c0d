namespace WeltaRia
{
    public partial class BeforeStackingRulesDisplayedParameters
    {
        /// <summary>Why the stacking rules are shown: a unit added beside another, or a mull.</summary>
        public enum StackingRulesMode
        {
            Standard,
            Mull,
            WindowsetMode, WindowMode,
        }

        public AWindowGroup WindowGroup { get; set; }
        /// <summary>The window set being stacked.</summary>
        public AWindowset NewWindowSet { get; set; }
        /// <summary>The window set it stacks beside, whose stacking points are offered.</summary>
        public AWindowset LowerWindowset { get; set; }
        public StackingRulesMode Mode { get; set; }

        /// <summary>How the new window set is stacked.</summary>
        public StackingTypes StackingType
        {
            get { return NewWindowSet == null ? StackingTypes.NotSet : NewWindowSet.StackingType; }
        }
    }
}
