namespace WeltaRia.BusinessLogic
{
    /// <summary>A window set being stacked beside the window group's units, at the mulling sites chosen.</summary>
    public partial class SideBySideStackingParams
    {
        public SideBySideStackingParams(AWindowGroup windowGroup, AWindowset newWindowset, MullingSiteList mullingSites, bool copyingUnit)
        {
            NewWindowset = newWindowset;
            MullingSites = mullingSites;
            CopyingUnit = copyingUnit;
            BeforeStackingRulesDisplayed = new BeforeStackingRulesDisplayedParameters
            {
                WindowGroup = windowGroup,
                NewWindowSet = newWindowset,
                Mode = BeforeStackingRulesDisplayedParameters.StackingRulesMode.Standard,
            };
        }

        public AWindowset NewWindowset { get; private set; }
        public MullingSiteList MullingSites { get; private set; }
        public bool CopyingUnit { get; private set; }
        public BeforeStackingRulesDisplayedParameters BeforeStackingRulesDisplayed { get; private set; }
        /// <summary>Whether the user placed the new unit on stacking points of their own.</summary>
        public bool DidCustomAlignment { get; set; }
    }
}
