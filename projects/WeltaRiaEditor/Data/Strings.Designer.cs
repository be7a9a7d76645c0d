namespace WeltaRiaEditor.Data
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("WeltaRiaEditor.Data.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string Dimensions {
            get {
                return ResourceManager.GetString("Dimensions", resourceCulture);
            }
        }
        
        internal static string EntryDoorDefaultSlabName {
            get {
                return ResourceManager.GetString("EntryDoorDefaultSlabName", resourceCulture);
            }
        }
        
        internal static string LockTypes_CallSizeGridHeaders {
            get {
                return ResourceManager.GetString("LockTypes_CallSizeGridHeaders", resourceCulture);
            }
        }
        
        internal static string LockTypes_ClientGroupingManagement {
            get {
                return ResourceManager.GetString("LockTypes_ClientGroupingManagement", resourceCulture);
            }
        }
        
        internal static string LockTypes_ConfiguratorLimitationValues {
            get {
                return ResourceManager.GetString("LockTypes_ConfiguratorLimitationValues", resourceCulture);
            }
        }
        
        internal static string LockTypes_CreateNewPK {
            get {
                return ResourceManager.GetString("LockTypes_CreateNewPK", resourceCulture);
            }
        }
        
        internal static string LockTypes_CreateNewPKHard {
            get {
                return ResourceManager.GetString("LockTypes_CreateNewPKHard", resourceCulture);
            }
        }
        
        internal static string LockTypes_CreateNewPKSoft {
            get {
                return ResourceManager.GetString("LockTypes_CreateNewPKSoft", resourceCulture);
            }
        }
        
        internal static string LockTypes_CustomCalculation {
            get {
                return ResourceManager.GetString("LockTypes_CustomCalculation", resourceCulture);
            }
        }
        
        internal static string LockTypes_CustomFunction {
            get {
                return ResourceManager.GetString("LockTypes_CustomFunction", resourceCulture);
            }
        }
        
        internal static string LockTypes_DetailDrawings {
            get {
                return ResourceManager.GetString("LockTypes_DetailDrawings", resourceCulture);
            }
        }
        
        internal static string LockTypes_DimensionFiltering {
            get {
                return ResourceManager.GetString("LockTypes_DimensionFiltering", resourceCulture);
            }
        }
        
        internal static string LockTypes_DoorModel {
            get {
                return ResourceManager.GetString("LockTypes_DoorModel", resourceCulture);
            }
        }
        
        internal static string LockTypes_DrawingOffset {
            get {
                return ResourceManager.GetString("LockTypes_DrawingOffset", resourceCulture);
            }
        }
        
        internal static string LockTypes_DrawingParameterLookupTable {
            get {
                return ResourceManager.GetString("LockTypes_DrawingParameterLookupTable", resourceCulture);
            }
        }
        
        internal static string LockTypes_EDMLModel {
            get {
                return ResourceManager.GetString("LockTypes_EDMLModel", resourceCulture);
            }
        }
        
        internal static string LockTypes_EntryDoorCallSizeAssignment {
            get {
                return ResourceManager.GetString("LockTypes_EntryDoorCallSizeAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_EntryDoorGlassDefinitions {
            get {
                return ResourceManager.GetString("LockTypes_EntryDoorGlassDefinitions", resourceCulture);
            }
        }
        
        internal static string LockTypes_EntryDoorGroups {
            get {
                return ResourceManager.GetString("LockTypes_EntryDoorGroups", resourceCulture);
            }
        }
        
        internal static string LockTypes_EntryDoorOffsets {
            get {
                return ResourceManager.GetString("LockTypes_EntryDoorOffsets", resourceCulture);
            }
        }
        
        internal static string LockTypes_EntryDoorQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_EntryDoorQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_EntryDoorSlabDefinitions {
            get {
                return ResourceManager.GetString("LockTypes_EntryDoorSlabDefinitions", resourceCulture);
            }
        }
        
        internal static string LockTypes_GrilleAppFields {
            get {
                return ResourceManager.GetString("LockTypes_GrilleAppFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_GrilleAppQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_GrilleAppQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_GrilleAssignment {
            get {
                return ResourceManager.GetString("LockTypes_GrilleAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_GrillePatternFields {
            get {
                return ResourceManager.GetString("LockTypes_GrillePatternFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_GrillePatternQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_GrillePatternQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_ImportTrackPoint {
            get {
                return ResourceManager.GetString("LockTypes_ImportTrackPoint", resourceCulture);
            }
        }
        
        internal static string LockTypes_LayoutQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_LayoutQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_LooksSetup {
            get {
                return ResourceManager.GetString("LockTypes_LooksSetup", resourceCulture);
            }
        }
        
        internal static string LockTypes_MullAssignment {
            get {
                return ResourceManager.GetString("LockTypes_MullAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_MullFields {
            get {
                return ResourceManager.GetString("LockTypes_MullFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_MullQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_MullQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_MullValueFields {
            get {
                return ResourceManager.GetString("LockTypes_MullValueFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_NomenclatureRuleEditor {
            get {
                return ResourceManager.GetString("LockTypes_NomenclatureRuleEditor", resourceCulture);
            }
        }
        
        internal static string LockTypes_NomenclatureVersionWindowSets {
            get {
                return ResourceManager.GetString("LockTypes_NomenclatureVersionWindowSets", resourceCulture);
            }
        }
        
        internal static string LockTypes_PriceBook {
            get {
                return ResourceManager.GetString("LockTypes_PriceBook", resourceCulture);
            }
        }
        
        internal static string LockTypes_PricingCustomFunction {
            get {
                return ResourceManager.GetString("LockTypes_PricingCustomFunction", resourceCulture);
            }
        }
        
        internal static string LockTypes_PricingDimLookup {
            get {
                return ResourceManager.GetString("LockTypes_PricingDimLookup", resourceCulture);
            }
        }
        
        internal static string LockTypes_PricingMod {
            get {
                return ResourceManager.GetString("LockTypes_PricingMod", resourceCulture);
            }
        }
        
        internal static string LockTypes_PricingNonDimLookup {
            get {
                return ResourceManager.GetString("LockTypes_PricingNonDimLookup", resourceCulture);
            }
        }
        
        internal static string LockTypes_PricingRangeLookup {
            get {
                return ResourceManager.GetString("LockTypes_PricingRangeLookup", resourceCulture);
            }
        }
        
        internal static string LockTypes_PricingVariable {
            get {
                return ResourceManager.GetString("LockTypes_PricingVariable", resourceCulture);
            }
        }
        
        internal static string LockTypes_ProductListDelete {
            get {
                return ResourceManager.GetString("LockTypes_ProductListDelete", resourceCulture);
            }
        }
        
        internal static string LockTypes_ProductListQAtoTileMapping {
            get {
                return ResourceManager.GetString("LockTypes_ProductListQAtoTileMapping", resourceCulture);
            }
        }
        
        internal static string LockTypes_ProductListQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_ProductListQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_ProductListSetup {
            get {
                return ResourceManager.GetString("LockTypes_ProductListSetup", resourceCulture);
            }
        }
        
        internal static string LockTypes_ProductListTilesSetup {
            get {
                return ResourceManager.GetString("LockTypes_ProductListTilesSetup", resourceCulture);
            }
        }
        
        internal static string LockTypes_QuestionExtraFields {
            get {
                return ResourceManager.GetString("LockTypes_QuestionExtraFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_RoomQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_RoomQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_RuleDetails {
            get {
                return ResourceManager.GetString("LockTypes_RuleDetails", resourceCulture);
            }
        }
        
        internal static string LockTypes_RuleList {
            get {
                return ResourceManager.GetString("LockTypes_RuleList", resourceCulture);
            }
        }
        
        internal static string LockTypes_RuleLookupAttribute {
            get {
                return ResourceManager.GetString("LockTypes_RuleLookupAttribute", resourceCulture);
            }
        }
        
        internal static string LockTypes_RuleLookupDimension {
            get {
                return ResourceManager.GetString("LockTypes_RuleLookupDimension", resourceCulture);
            }
        }
        
        internal static string LockTypes_RuleLookupRange {
            get {
                return ResourceManager.GetString("LockTypes_RuleLookupRange", resourceCulture);
            }
        }
        
        internal static string LockTypes_RuleOrder {
            get {
                return ResourceManager.GetString("LockTypes_RuleOrder", resourceCulture);
            }
        }
        
        internal static string LockTypes_StackingRelationships {
            get {
                return ResourceManager.GetString("LockTypes_StackingRelationships", resourceCulture);
            }
        }
        
        internal static string LockTypes_StandardSizeRecAwardSetup {
            get {
                return ResourceManager.GetString("LockTypes_StandardSizeRecAwardSetup", resourceCulture);
            }
        }
        
        internal static string LockTypes_StepsAssignment {
            get {
                return ResourceManager.GetString("LockTypes_StepsAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_TemplateDefinitions {
            get {
                return ResourceManager.GetString("LockTypes_TemplateDefinitions", resourceCulture);
            }
        }
        
        internal static string LockTypes_Tree {
            get {
                return ResourceManager.GetString("LockTypes_Tree", resourceCulture);
            }
        }
        
        internal static string LockTypes_Window {
            get {
                return ResourceManager.GetString("LockTypes_Window", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowDimensionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WindowDimensionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowFields {
            get {
                return ResourceManager.GetString("LockTypes_WindowFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowGrilleAppAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WindowGrilleAppAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowGrillePatternAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WindowGrillePatternAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowLimitationValues {
            get {
                return ResourceManager.GetString("LockTypes_WindowLimitationValues", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WindowQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSet {
            get {
                return ResourceManager.GetString("LockTypes_WindowSet", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetDimensionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetDimensionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetFields {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetFields", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetLimitationValues {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetLimitationValues", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetMullAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetMullAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetStackingInclusions {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetStackingInclusions", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetStandard {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetStandard", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSetSystemSettings {
            get {
                return ResourceManager.GetString("LockTypes_WindowSetSystemSettings", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowStackingInclusions {
            get {
                return ResourceManager.GetString("LockTypes_WindowStackingInclusions", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowStandards {
            get {
                return ResourceManager.GetString("LockTypes_WindowStandards", resourceCulture);
            }
        }
        
        internal static string LockTypes_WindowSystemSettings {
            get {
                return ResourceManager.GetString("LockTypes_WindowSystemSettings", resourceCulture);
            }
        }
        
        internal static string LockTypes_Wrapping {
            get {
                return ResourceManager.GetString("LockTypes_Wrapping", resourceCulture);
            }
        }
        
        internal static string LockTypes_WrappingQuestionAssignment {
            get {
                return ResourceManager.GetString("LockTypes_WrappingQuestionAssignment", resourceCulture);
            }
        }
        
        internal static string LockTypes_WrappingQuestionGroup {
            get {
                return ResourceManager.GetString("LockTypes_WrappingQuestionGroup", resourceCulture);
            }
        }
        
        internal static string MullValueQuestionName {
            get {
                return ResourceManager.GetString("MullValueQuestionName", resourceCulture);
            }
        }
        
        internal static string Wrapping {
            get {
                return ResourceManager.GetString("Wrapping", resourceCulture);
            }
        }

    }
}
