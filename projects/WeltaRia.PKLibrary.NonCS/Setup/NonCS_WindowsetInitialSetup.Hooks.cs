namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The configurator's hooks into a PK's windowset setup: question defaulting and the
    /// sub-units a windowset starts with and lays out. A PK's WindowsetInitialSetup overrides those
    /// it needs; by itself a hook changes nothing and hands back what it was given.
    /// </summary>
    public partial class NonCS_WindowsetInitialSetup
    {
        public virtual void WindowQuestionDefaulting(AWindow SourceWindow) { }
        public virtual void LayoutQuestionDefaulting(AWindowset windowset) { }
        public virtual void GrilleAppDefaulting(AGrilleApp SourceGA) { }

        protected virtual void CreateInitialSubUnits(AWindowset windowset) { }
        protected virtual void CreateInitialSubUnits(AWindowset windowset, AWindow window) { }
        public virtual string[] GetSubUnitNames(ref AWindowset windowset, ref SubUnitTypes SUType, ref bool ShownSeparate) { return new string[0]; }
        protected virtual bool UpdateSubUnitLayout(AWindow window, SubUnitUpdateLayoutContext PreviousContext) { return false; }
        protected virtual void SetNewSubUnitAnswers(AWindow subunit, SubUnitUpdateLayoutContext oContext) { }
        protected virtual bool StileRailPanelIsGlass(AWindow window) { return false; }
    }
}
