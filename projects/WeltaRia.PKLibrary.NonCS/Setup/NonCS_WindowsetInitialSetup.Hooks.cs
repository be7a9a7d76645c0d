using System.Collections.Generic;
using System.Xml;
using TormeVex.Brands;
using WeltaRia.Data;

namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The configurator's hooks into a PK's windowset setup: question defaulting and the
    /// sub-units a windowset starts with and lays out, the window set's initialize, layout, sync and
    /// stacking events, its PK serialization and the brand, tree and image lists it offers. A PK's
    /// WindowsetInitialSetup overrides those it needs; by itself a hook changes nothing and hands
    /// back what it was given.
    /// </summary>
    public partial class NonCS_WindowsetInitialSetup
    {
        public virtual void WindowQuestionDefaulting(AWindow SourceWindow) { }
        /// <summary>The unit's question defaulting, as its dimension defaulting runs it; no caller tells what the flag changes, so it is not read.</summary>
        public virtual void WindowQuestionDefaulting(AWindow SourceWindow, bool Flag) { WindowQuestionDefaulting(SourceWindow); }
        public virtual void LayoutQuestionDefaulting(AWindowset windowset) { }
        public virtual void GrilleAppDefaulting(AGrilleApp SourceGA) { }
        public virtual void WindowDimensionDefaulting(AWindow window) { }
        public virtual void WindowsetDimensionDefaulting(AWindowset windowset) { }

        protected virtual void CreateInitialSubUnits(AWindowset windowset) { }
        protected virtual void CreateInitialSubUnits(AWindowset windowset, AWindow window) { }
        public virtual string[] GetSubUnitNames(ref AWindowset windowset, ref SubUnitTypes SUType, ref bool ShownSeparate) { return new string[0]; }
        /// <summary>A window's sub-unit names: its window set's.</summary>
        public virtual string[] GetSubUnitNames(ref AWindowset windowset, ref AWindow window, ref SubUnitTypes SUType, ref bool ShownSeparate)
        {
            return GetSubUnitNames(ref windowset, ref SUType, ref ShownSeparate);
        }
        /// <summary>A stile and rail unit's sub-unit names: the window's.</summary>
        protected virtual string[] GetSubUnitNamesSR(ref AWindowset windowset, ref AWindow window, ref SubUnitTypes SUType, ref bool ShownSeparate)
        {
            return GetSubUnitNames(ref windowset, ref window, ref SUType, ref ShownSeparate);
        }
        public virtual List<SubUnitTypes> GetSubUnitTypesToBreakout(ref AWindowset windowset, ref WindowTemplateCombo wtc) { return new List<SubUnitTypes>(); }
        protected virtual bool UpdateSubUnitLayout(AWindow window, SubUnitUpdateLayoutContext PreviousContext) { return false; }
        protected virtual void SetNewSubUnitAnswers(AWindow subunit, SubUnitUpdateLayoutContext oContext) { }
        protected virtual bool StileRailPanelIsGlass(AWindow window) { return false; }

        public virtual void BeforeWindowSetInitialize(AWindowset windowset) { }
        public virtual void AfterWindowSetInitialize(AWindowset windowset) { }
        public virtual void BeforeWindowSetApplyLayoutChanges(AWindowset windowset) { }
        public virtual void AfterWindowSetApplyLayoutChanges(AWindowset windowset) { }
        public virtual void BeforeLayoutQuestionChange(AWindowset windowset, Question question, Question tempquestion) { }
        public virtual void AfterLayoutQuestionChange(AWindowset windowset, Question question, Question tempquestion) { }
        public virtual void BeforeSyncWindowSetData(SyncWindowSetDataParameters Params) { }
        public virtual void AfterSyncWindowSetData(SyncWindowSetDataParameters Params) { }
        public virtual void AfterConfigurationLoaded(AVSACommon SourceCommon) { }

        public virtual void BeforeStackingRulesDisplayed2(BeforeStackingRulesDisplayedParameters Params) { }
        public virtual void StackingScriptBeforeLayout(AVSACommon existingCommon, AWindowset newWS) { }
        /// <summary>Whether the chosen stacking points are applied: they are.</summary>
        public virtual bool BeforeApplyStackingPoints(BeforeApplyStackingPointsParameters Params) { return true; }

        public virtual BrandList ModifyBrandList(BrandList lBrands) { return lBrands; }
        public virtual TreeNodeList ModifyProductTree(TreeNodeList tree, int LowerWSID) { return tree; }
        public virtual WindowSetImagesList ModifyWindowSetImagesList(WindowSetImagesList wsImages, int LowerWSID) { return wsImages; }
        public virtual bool IsInternalUser() { return false; }

        /// <summary>The PK's own values a saved window, window set or group carries: none read, no message.</summary>
        public virtual string LoadWindowPKSerialization(AWindow window, XmlNode windownode) { return string.Empty; }
        public virtual string LoadWindowsetPKSerialization(AWindowset windowset, XmlNode windowsetnode) { return string.Empty; }
        public virtual string LoadWindowGroupPKSerialization(AWindowGroup windowgroup, XmlNode windowgroupnode) { return string.Empty; }
        public virtual string GetWindowPKSerialization(AWindow window, XmlWriter XmlWriter, bool ForStandard, bool ForHashCode) { return string.Empty; }
    }
}
