using System.Collections.Generic;
using System.Xml;
using TormeVex.Brands;
using WeltaRia.Data;

namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The configurator's hooks into a PK's windowset setup: defaulting, initialising, layout,
    /// stacking, syncing, sub-units, product tree and brand lists, and the PK's own serialization.
    /// A PK's WindowsetInitialSetup overrides those it needs; by itself a hook changes nothing and
    /// hands back what it was given.
    /// </summary>
    public partial class NonCS_WindowsetInitialSetup
    {
        public virtual void WindowQuestionDefaulting(AWindow SourceWindow) { }
        public virtual void WindowDimensionDefaulting(AWindow window) { }
        public virtual void WindowsetDimensionDefaulting(AWindowset windowset) { }
        public virtual void LayoutQuestionDefaulting(AWindowset windowset) { }
        public virtual void GrilleAppDefaulting(AGrilleApp SourceGA) { }

        public virtual void BeforeWindowSetInitialize(AWindowset windowset) { }
        public virtual void AfterWindowSetInitialize(AWindowset windowset) { }
        public virtual void AfterConfigurationLoaded(AVSACommon SourceCommon) { }
        public virtual void BeforeLayoutQuestionChange(AWindowset windowset, Question question, Question tempquestion) { }
        public virtual void AfterLayoutQuestionChange(AWindowset windowset, Question question, Question tempquestion) { }
        public virtual void BeforeWindowSetApplyLayoutChanges(AWindowset windowset) { }
        public virtual void AfterWindowSetApplyLayoutChanges(AWindowset windowset) { }
        public virtual void StackingScriptBeforeLayout(AVSACommon existingCommon, AWindowset newWS) { }
        public virtual void BeforeStackingRulesDisplayed2(BeforeStackingRulesDisplayedParameters Params) { }
        public virtual void BeforeSyncWindowSetData(SyncWindowSetDataParameters Params) { }
        public virtual void AfterSyncWindowSetData(SyncWindowSetDataParameters Params) { }

        /// <summary>True lets the configurator apply the stacking points.</summary>
        public virtual bool BeforeApplyStackingPoints(BeforeApplyStackingPointsParameters Params) { return true; }

        public virtual TreeNodeList ModifyProductTree(TreeNodeList tree, int LowerWSID) { return tree; }
        public virtual WindowSetImagesList ModifyWindowSetImagesList(WindowSetImagesList wsImages, int LowerWSID) { return wsImages; }
        public virtual BrandList ModifyBrandList(BrandList lBrands) { return lBrands; }
        public virtual bool IsInternalUser() { return false; }

        /// <summary>The PK's own data written with a unit, and the message of reading it back ("" when all went well).</summary>
        public virtual string GetWindowPKSerialization(AWindow window, XmlWriter XmlWriter, bool ForStandard, bool ForHashCode) { return string.Empty; }
        public virtual string LoadWindowPKSerialization(AWindow window, XmlNode windownode) { return string.Empty; }
        public virtual string LoadWindowsetPKSerialization(AWindowset windowset, XmlNode windowsetnode) { return string.Empty; }
        public virtual string LoadWindowGroupPKSerialization(AWindowGroup windowgroup, XmlNode windowgroupnode) { return string.Empty; }

        /// <summary>The sub-units a windowset or unit starts with, their names, and their layout as it changes.</summary>
        protected virtual void CreateInitialSubUnits(AWindowset windowset) { }
        protected virtual void CreateInitialSubUnits(AWindowset windowset, AWindow window) { }
        public virtual List<SubUnitTypes> GetSubUnitTypesToBreakout(ref AWindowset windowset, ref WindowTemplateCombo wtc) { return new List<SubUnitTypes>(); }
        public virtual string[] GetSubUnitNames(ref AWindowset windowset, ref SubUnitTypes SUType, ref bool ShownSeparate) { return new string[0]; }
        public virtual string[] GetSubUnitNames(ref AWindowset windowset, ref AWindow window, ref SubUnitTypes SUType, ref bool ShownSeparate) { return new string[0]; }
        protected virtual string[] GetSubUnitNamesSR(ref AWindowset windowset, ref AWindow window, ref SubUnitTypes SUType, ref bool ShownSeparate) { return new string[0]; }
        protected virtual bool UpdateSubUnitLayout(AWindow window, SubUnitUpdateLayoutContext PreviousContext) { return false; }
        protected virtual void SetNewSubUnitAnswers(AWindow subunit, SubUnitUpdateLayoutContext oContext) { }
        protected virtual bool StileRailPanelIsGlass(AWindow window) { return false; }
    }
}
