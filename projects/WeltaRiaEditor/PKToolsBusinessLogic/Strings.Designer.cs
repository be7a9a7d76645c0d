namespace WeltaRiaEditor.PKToolsBusinessLogic {
    using System.Diagnostics;
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class Strings {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;
        internal Strings() {
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("WeltaRiaEditor.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        public static string AnswerNotAssignedToSelectedGrilleAppQuestion {
            get {
                return ResourceManager.GetString("AnswerNotAssignedToSelectedGrilleAppQuestion", resourceCulture);
            }
        }
        public static string AnswerNotAssignedToSelectedGrillePatternQuestion {
            get {
                return ResourceManager.GetString("AnswerNotAssignedToSelectedGrillePatternQuestion", resourceCulture);
            }
        }
        public static string AnswerNotAssignedToSelectedLayoutQuestion {
            get {
                return ResourceManager.GetString("AnswerNotAssignedToSelectedLayoutQuestion", resourceCulture);
            }
        }
        public static string AnswerNotAssignedToSelectedWrappingQuestion {
            get {
                return ResourceManager.GetString("AnswerNotAssignedToSelectedWrappingQuestion", resourceCulture);
            }
        }
        public static string AnswerNotAssignedToTheSelectedQuestion {
            get {
                return ResourceManager.GetString("AnswerNotAssignedToTheSelectedQuestion", resourceCulture);
            }
        }
        public static string Assembly {
            get {
                return ResourceManager.GetString("Assembly", resourceCulture);
            }
        }
        public static string AssemblyInstruction {
            get {
                return ResourceManager.GetString("AssemblyInstruction", resourceCulture);
            }
        }
        public static string AttributesTableFormat_Internationalized {
            get {
                return ResourceManager.GetString("AttributesTableFormat_Internationalized", resourceCulture);
            }
        }
        public static string AttributesTableFormat_Original {
            get {
                return ResourceManager.GetString("AttributesTableFormat_Original", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_ExtensibleMullQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_ExtensibleMullQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_GeneralQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_GeneralQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_GrilleAppQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_GrilleAppQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_GrillePatternQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_GrillePatternQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_GrilleQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_GrilleQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_MullQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_MullQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_WindowDimension {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_WindowDimension", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_WindowGroupDimension {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_WindowGroupDimension", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_WindowQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_WindowQuestion", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_WindowSetDimension {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_WindowSetDimension", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_WindowSetProperty {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_WindowSetProperty", resourceCulture);
            }
        }
        public static string AvailableStepQuestionTypes_WrappingQuestion {
            get {
                return ResourceManager.GetString("AvailableStepQuestionTypes_WrappingQuestion", resourceCulture);
            }
        }
        public static string CommonLogicValues_AlwaysDisplay {
            get {
                return ResourceManager.GetString("CommonLogicValues_AlwaysDisplay", resourceCulture);
            }
        }
        public static string CommonLogicValues_NeverDisplay {
            get {
                return ResourceManager.GetString("CommonLogicValues_NeverDisplay", resourceCulture);
            }
        }
        public static string CommonLogicValues_Normal {
            get {
                return ResourceManager.GetString("CommonLogicValues_Normal", resourceCulture);
            }
        }
        public static string CommonLogicValues_VisibleOnOne {
            get {
                return ResourceManager.GetString("CommonLogicValues_VisibleOnOne", resourceCulture);
            }
        }
        public static string ConditionTypes_Equal {
            get {
                return ResourceManager.GetString("ConditionTypes_Equal", resourceCulture);
            }
        }
        public static string ConditionTypes_GreaterThan {
            get {
                return ResourceManager.GetString("ConditionTypes_GreaterThan", resourceCulture);
            }
        }
        public static string ConditionTypes_GreaterThanOrEqual {
            get {
                return ResourceManager.GetString("ConditionTypes_GreaterThanOrEqual", resourceCulture);
            }
        }
        public static string ConditionTypes_LessThan {
            get {
                return ResourceManager.GetString("ConditionTypes_LessThan", resourceCulture);
            }
        }
        public static string ConditionTypes_LessThanOrEqual {
            get {
                return ResourceManager.GetString("ConditionTypes_LessThanOrEqual", resourceCulture);
            }
        }
        public static string ConditionTypes_Like {
            get {
                return ResourceManager.GetString("ConditionTypes_Like", resourceCulture);
            }
        }
        public static string ConditionTypes_Modulus {
            get {
                return ResourceManager.GetString("ConditionTypes_Modulus", resourceCulture);
            }
        }
        public static string ConditionTypes_NotEqual {
            get {
                return ResourceManager.GetString("ConditionTypes_NotEqual", resourceCulture);
            }
        }
        public static string ConditionTypes_NotLike {
            get {
                return ResourceManager.GetString("ConditionTypes_NotLike", resourceCulture);
            }
        }
        public static string ConditionTypes_NotModulus {
            get {
                return ResourceManager.GetString("ConditionTypes_NotModulus", resourceCulture);
            }
        }
        public static string ConditionTypes_NotSpecified {
            get {
                return ResourceManager.GetString("ConditionTypes_NotSpecified", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_Frame {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_Frame", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_Glass {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_Glass", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_NotSet {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_NotSet", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_RoughOpening {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_RoughOpening", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_Sash {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_Sash", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_SubUnit {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_SubUnit", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_WindowGroup {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_WindowGroup", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_Windowset {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_Windowset", resourceCulture);
            }
        }
        public static string CustomCalculationDimensions_Wrapping {
            get {
                return ResourceManager.GetString("CustomCalculationDimensions_Wrapping", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_Area {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_Area", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_Diagonal {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_Diagonal", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_NotSet {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_NotSet", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_OtherDimensionalVariable {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_OtherDimensionalVariable", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_PerimeterLineal {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_PerimeterLineal", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_PerimeterRadius {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_PerimeterRadius", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_UnitedInch {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_UnitedInch", resourceCulture);
            }
        }
        public static string CustomCalculationVariables_UnitedInchRadius {
            get {
                return ResourceManager.GetString("CustomCalculationVariables_UnitedInchRadius", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_AnswerDisplayPropertyOverridesAction {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_AnswerDisplayPropertyOverridesAction", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_AnswerDisplayPropertyOverridesCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_AnswerDisplayPropertyOverridesCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_BOMCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_BOMCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_BOMValue {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_BOMValue", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_DetailDrawingCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_DetailDrawingCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_LimitationAction {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_LimitationAction", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_LimitationCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_LimitationCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_NotSet {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_NotSet", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_PricingAction {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_PricingAction", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_PricingCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_PricingCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_PricingValue {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_PricingValue", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_QAAction {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_QAAction", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_QACondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_QACondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_QASettingAction {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_QASettingAction", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_QASettingCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_QASettingCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_SetDrawingParameterCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_SetDrawingParameterCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_SetDrawingParameterValue {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_SetDrawingParameterValue", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_StepsCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_StepsCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_SwitchParametricCondition {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_SwitchParametricCondition", resourceCulture);
            }
        }
        public static string CustomFunctionTypes_SwitchParametricValue {
            get {
                return ResourceManager.GetString("CustomFunctionTypes_SwitchParametricValue", resourceCulture);
            }
        }
        public static string CustomSizings_CustomBoth {
            get {
                return ResourceManager.GetString("CustomSizings_CustomBoth", resourceCulture);
            }
        }
        public static string CustomSizings_CustomHeight {
            get {
                return ResourceManager.GetString("CustomSizings_CustomHeight", resourceCulture);
            }
        }
        public static string CustomSizings_CustomWidth {
            get {
                return ResourceManager.GetString("CustomSizings_CustomWidth", resourceCulture);
            }
        }
        public static string CustomSizings_None {
            get {
                return ResourceManager.GetString("CustomSizings_None", resourceCulture);
            }
        }
        public static string CustomSizings_NotSpecified {
            get {
                return ResourceManager.GetString("CustomSizings_NotSpecified", resourceCulture);
            }
        }
        public static string DecreaseQuantityBy {
            get {
                return ResourceManager.GetString("DecreaseQuantityBy", resourceCulture);
            }
        }
        public static string DecreaseValueBy {
            get {
                return ResourceManager.GetString("DecreaseValueBy", resourceCulture);
            }
        }
        public static string DetailDrawingType_Drawing {
            get {
                return ResourceManager.GetString("DetailDrawingType_Drawing", resourceCulture);
            }
        }
        public static string DetailDrawingType_Photo {
            get {
                return ResourceManager.GetString("DetailDrawingType_Photo", resourceCulture);
            }
        }
        public static string DimensionMissingFromSystemID {
            get {
                return ResourceManager.GetString("DimensionMissingFromSystemID", resourceCulture);
            }
        }
        public static string DivideQuantityBy {
            get {
                return ResourceManager.GetString("DivideQuantityBy", resourceCulture);
            }
        }
        public static string DivideValueBy {
            get {
                return ResourceManager.GetString("DivideValueBy", resourceCulture);
            }
        }
        public static string EntryDoorGroupSizeTypeCallSize {
            get {
                return ResourceManager.GetString("EntryDoorGroupSizeTypeCallSize", resourceCulture);
            }
        }
        public static string EntryDoorGroupSizeTypeNominalSize {
            get {
                return ResourceManager.GetString("EntryDoorGroupSizeTypeNominalSize", resourceCulture);
            }
        }
        public static string EntryDoorNewOffsetGroupName {
            get {
                return ResourceManager.GetString("EntryDoorNewOffsetGroupName", resourceCulture);
            }
        }
        public static string ExtensibleMullQuestionMissingFromTheSystem {
            get {
                return ResourceManager.GetString("ExtensibleMullQuestionMissingFromTheSystem", resourceCulture);
            }
        }
        public static string GeneratingBomRules {
            get {
                return ResourceManager.GetString("GeneratingBomRules", resourceCulture);
            }
        }
        public static string GeneratingDrawing {
            get {
                return ResourceManager.GetString("GeneratingDrawing", resourceCulture);
            }
        }
        public static string GeneratingEdmlDefinitions {
            get {
                return ResourceManager.GetString("GeneratingEdmlDefinitions", resourceCulture);
            }
        }
        public static string GeneratingEntryDoorGlassImageLocationSetting {
            get {
                return ResourceManager.GetString("GeneratingEntryDoorGlassImageLocationSetting", resourceCulture);
            }
        }
        public static string GeneratingEntryDoorGroupSetting {
            get {
                return ResourceManager.GetString("GeneratingEntryDoorGroupSetting", resourceCulture);
            }
        }
        public static string GeneratingGrilleAppAnswersDisplayPropertyOverrides {
            get {
                return ResourceManager.GetString("GeneratingGrilleAppAnswersDisplayPropertyOverrides", resourceCulture);
            }
        }
        public static string GeneratingGrilleAppPatternDisplayPropertyOverrides {
            get {
                return ResourceManager.GetString("GeneratingGrilleAppPatternDisplayPropertyOverrides", resourceCulture);
            }
        }
        public static string GeneratingGrilleAppQuestionDefaults {
            get {
                return ResourceManager.GetString("GeneratingGrilleAppQuestionDefaults", resourceCulture);
            }
        }
        public static string GeneratingGrilleAppQuestionFilters {
            get {
                return ResourceManager.GetString("GeneratingGrilleAppQuestionFilters", resourceCulture);
            }
        }
        public static string GeneratingGrilleAppQuestionSetting {
            get {
                return ResourceManager.GetString("GeneratingGrilleAppQuestionSetting", resourceCulture);
            }
        }
        public static string GeneratingLimitations {
            get {
                return ResourceManager.GetString("GeneratingLimitations", resourceCulture);
            }
        }
        public static string GeneratingNFRC {
            get {
                return ResourceManager.GetString("GeneratingNFRC", resourceCulture);
            }
        }
        public static string GeneratingPricing {
            get {
                return ResourceManager.GetString("GeneratingPricing", resourceCulture);
            }
        }
        public static string GeneratingSteps {
            get {
                return ResourceManager.GetString("GeneratingSteps", resourceCulture);
            }
        }
        public static string GeneratingWindowAnswersDisplayPropertyOverrides {
            get {
                return ResourceManager.GetString("GeneratingWindowAnswersDisplayPropertyOverrides", resourceCulture);
            }
        }
        public static string GeneratingWindowQuestionDefaults {
            get {
                return ResourceManager.GetString("GeneratingWindowQuestionDefaults", resourceCulture);
            }
        }
        public static string GeneratingWindowQuestionFilters {
            get {
                return ResourceManager.GetString("GeneratingWindowQuestionFilters", resourceCulture);
            }
        }
        public static string GeneratingWindowQuestionSetting {
            get {
                return ResourceManager.GetString("GeneratingWindowQuestionSetting", resourceCulture);
            }
        }
        public static string GeneratingWindowTemplateTransforms {
            get {
                return ResourceManager.GetString("GeneratingWindowTemplateTransforms", resourceCulture);
            }
        }
        public static string GeneratingWrappingAnswersDisplayPropertyOverrides {
            get {
                return ResourceManager.GetString("GeneratingWrappingAnswersDisplayPropertyOverrides", resourceCulture);
            }
        }
        public static string GeneratingWrappingQuestionSetting {
            get {
                return ResourceManager.GetString("GeneratingWrappingQuestionSetting", resourceCulture);
            }
        }
        public static string GrilleAppQuestionMissingFromSystem {
            get {
                return ResourceManager.GetString("GrilleAppQuestionMissingFromSystem", resourceCulture);
            }
        }
        public static string GrilleAppQuestions {
            get {
                return ResourceManager.GetString("GrilleAppQuestions", resourceCulture);
            }
        }
        public static string GrilleApps {
            get {
                return ResourceManager.GetString("GrilleApps", resourceCulture);
            }
        }
        public static string GrillePatternQuestionMissingFromSystem {
            get {
                return ResourceManager.GetString("GrillePatternQuestionMissingFromSystem", resourceCulture);
            }
        }
        public static string GrillePatternQuestions {
            get {
                return ResourceManager.GetString("GrillePatternQuestions", resourceCulture);
            }
        }
        public static string GrillePatterns {
            get {
                return ResourceManager.GetString("GrillePatterns", resourceCulture);
            }
        }
        public static string IncreaseQuantityBy {
            get {
                return ResourceManager.GetString("IncreaseQuantityBy", resourceCulture);
            }
        }
        public static string IncreaseValueBy {
            get {
                return ResourceManager.GetString("IncreaseValueBy", resourceCulture);
            }
        }
        public static string LayoutQuestionMissingFromSystem {
            get {
                return ResourceManager.GetString("LayoutQuestionMissingFromSystem", resourceCulture);
            }
        }
        public static string LayoutQuestionTypes_Look {
            get {
                return ResourceManager.GetString("LayoutQuestionTypes_Look", resourceCulture);
            }
        }
        public static string LayoutQuestionTypes_NumberHigh {
            get {
                return ResourceManager.GetString("LayoutQuestionTypes_NumberHigh", resourceCulture);
            }
        }
        public static string LayoutQuestionTypes_NumberWide {
            get {
                return ResourceManager.GetString("LayoutQuestionTypes_NumberWide", resourceCulture);
            }
        }
        public static string LayoutQuestionTypes_Other {
            get {
                return ResourceManager.GetString("LayoutQuestionTypes_Other", resourceCulture);
            }
        }
        public static string MessageLookupTableCellHasDelimiter {
            get {
                return ResourceManager.GetString("MessageLookupTableCellHasDelimiter", resourceCulture);
            }
        }
        public static string MessageLookupTableCellTooLong {
            get {
                return ResourceManager.GetString("MessageLookupTableCellTooLong", resourceCulture);
            }
        }
        public static string MessageLookupTableDuplicateRows {
            get {
                return ResourceManager.GetString("MessageLookupTableDuplicateRows", resourceCulture);
            }
        }
        public static string MessageLookupTableEveryCellMustHaveValue {
            get {
                return ResourceManager.GetString("MessageLookupTableEveryCellMustHaveValue", resourceCulture);
            }
        }
        public static string MessageLookupTableHasInvalidColumn {
            get {
                return ResourceManager.GetString("MessageLookupTableHasInvalidColumn", resourceCulture);
            }
        }
        public static string MessageLookupTableHasUnsupportedColumn {
            get {
                return ResourceManager.GetString("MessageLookupTableHasUnsupportedColumn", resourceCulture);
            }
        }
        public static string MessageLookupTableMustHaveColumns {
            get {
                return ResourceManager.GetString("MessageLookupTableMustHaveColumns", resourceCulture);
            }
        }
        public static string MessageLookupTableRowTooLong {
            get {
                return ResourceManager.GetString("MessageLookupTableRowTooLong", resourceCulture);
            }
        }
        public static string MullOrientations_Horizontal {
            get {
                return ResourceManager.GetString("MullOrientations_Horizontal", resourceCulture);
            }
        }
        public static string MullOrientations_Vertical {
            get {
                return ResourceManager.GetString("MullOrientations_Vertical", resourceCulture);
            }
        }
        public static string MullQuestions {
            get {
                return ResourceManager.GetString("MullQuestions", resourceCulture);
            }
        }
        public static string MullQuestionTypes_FreeNumeric {
            get {
                return ResourceManager.GetString("MullQuestionTypes_FreeNumeric", resourceCulture);
            }
        }
        public static string MullQuestionTypes_Locked {
            get {
                return ResourceManager.GetString("MullQuestionTypes_Locked", resourceCulture);
            }
        }
        public static string MullQuestionTypes_MultiChoiceAndFree {
            get {
                return ResourceManager.GetString("MullQuestionTypes_MultiChoiceAndFree", resourceCulture);
            }
        }
        public static string MullQuestionTypes_MultiChoiceNumeric {
            get {
                return ResourceManager.GetString("MullQuestionTypes_MultiChoiceNumeric", resourceCulture);
            }
        }
        public static string Mulls {
            get {
                return ResourceManager.GetString("Mulls", resourceCulture);
            }
        }
        public static string MullTypes_AlignedWith {
            get {
                return ResourceManager.GetString("MullTypes_AlignedWith", resourceCulture);
            }
        }
        public static string MullTypes_CommonFrame {
            get {
                return ResourceManager.GetString("MullTypes_CommonFrame", resourceCulture);
            }
        }
        public static string MullTypes_FactoryMull {
            get {
                return ResourceManager.GetString("MullTypes_FactoryMull", resourceCulture);
            }
        }
        public static string MullTypes_FieldMull {
            get {
                return ResourceManager.GetString("MullTypes_FieldMull", resourceCulture);
            }
        }
        public static string MultiplyQuantityBy {
            get {
                return ResourceManager.GetString("MultiplyQuantityBy", resourceCulture);
            }
        }
        public static string MultiplyValueBy {
            get {
                return ResourceManager.GetString("MultiplyValueBy", resourceCulture);
            }
        }
        public static string ObtainingBomExclusionRules {
            get {
                return ResourceManager.GetString("ObtainingBomExclusionRules", resourceCulture);
            }
        }
        public static string ObtainingBomValueRules {
            get {
                return ResourceManager.GetString("ObtainingBomValueRules", resourceCulture);
            }
        }
        public static string Part {
            get {
                return ResourceManager.GetString("Part", resourceCulture);
            }
        }
        public static string PartInstruction {
            get {
                return ResourceManager.GetString("PartInstruction", resourceCulture);
            }
        }
        public static string PrefixTheValueWith {
            get {
                return ResourceManager.GetString("PrefixTheValueWith", resourceCulture);
            }
        }
        public static string PriceBookRenamed {
            get {
                return ResourceManager.GetString("PriceBookRenamed", resourceCulture);
            }
        }
        public static string PriceModCategory_CatalogListPrice {
            get {
                return ResourceManager.GetString("PriceModCategory_CatalogListPrice", resourceCulture);
            }
        }
        public static string PriceModCategory_Discount {
            get {
                return ResourceManager.GetString("PriceModCategory_Discount", resourceCulture);
            }
        }
        public static string PriceModCategory_Promotion {
            get {
                return ResourceManager.GetString("PriceModCategory_Promotion", resourceCulture);
            }
        }
        public static string PriceModProperties_ItemNumber {
            get {
                return ResourceManager.GetString("PriceModProperties_ItemNumber", resourceCulture);
            }
        }
        public static string PriceModProperties_Quantity {
            get {
                return ResourceManager.GetString("PriceModProperties_Quantity", resourceCulture);
            }
        }
        public static string PriceModProperties_Value {
            get {
                return ResourceManager.GetString("PriceModProperties_Value", resourceCulture);
            }
        }
        public static string PriceModTypes_NotSet {
            get {
                return ResourceManager.GetString("PriceModTypes_NotSet", resourceCulture);
            }
        }
        public static string PriceModTypes_PerContinuousMull {
            get {
                return ResourceManager.GetString("PriceModTypes_PerContinuousMull", resourceCulture);
            }
        }
        public static string PriceModTypes_PerGlass {
            get {
                return ResourceManager.GetString("PriceModTypes_PerGlass", resourceCulture);
            }
        }
        public static string PriceModTypes_PerIntermediateRail {
            get {
                return ResourceManager.GetString("PriceModTypes_PerIntermediateRail", resourceCulture);
            }
        }
        public static string PriceModTypes_PerIntermediateStile {
            get {
                return ResourceManager.GetString("PriceModTypes_PerIntermediateStile", resourceCulture);
            }
        }
        public static string PriceModTypes_PerMull {
            get {
                return ResourceManager.GetString("PriceModTypes_PerMull", resourceCulture);
            }
        }
        public static string PriceModTypes_PerRail {
            get {
                return ResourceManager.GetString("PriceModTypes_PerRail", resourceCulture);
            }
        }
        public static string PriceModTypes_PerSash {
            get {
                return ResourceManager.GetString("PriceModTypes_PerSash", resourceCulture);
            }
        }
        public static string PriceModTypes_PerSlab {
            get {
                return ResourceManager.GetString("PriceModTypes_PerSlab", resourceCulture);
            }
        }
        public static string PriceModTypes_PerStile {
            get {
                return ResourceManager.GetString("PriceModTypes_PerStile", resourceCulture);
            }
        }
        public static string PriceModTypes_PerUnit {
            get {
                return ResourceManager.GetString("PriceModTypes_PerUnit", resourceCulture);
            }
        }
        public static string PriceModTypes_PerUnitToUnitMull {
            get {
                return ResourceManager.GetString("PriceModTypes_PerUnitToUnitMull", resourceCulture);
            }
        }
        public static string PriceModTypes_PerWindowset {
            get {
                return ResourceManager.GetString("PriceModTypes_PerWindowset", resourceCulture);
            }
        }
        public static string PriceModTypes_PerWoodPanel {
            get {
                return ResourceManager.GetString("PriceModTypes_PerWoodPanel", resourceCulture);
            }
        }
        public static string PriceModTypes_PerWrapping {
            get {
                return ResourceManager.GetString("PriceModTypes_PerWrapping", resourceCulture);
            }
        }
        public static string ProcessingPriceBookIdName {
            get {
                return ResourceManager.GetString("ProcessingPriceBookIdName", resourceCulture);
            }
        }
        public static string ProductListQuestions {
            get {
                return ResourceManager.GetString("ProductListQuestions", resourceCulture);
            }
        }
        public static string ProductLists {
            get {
                return ResourceManager.GetString("ProductLists", resourceCulture);
            }
        }
        public static string PTreeRowType_Orphans {
            get {
                return ResourceManager.GetString("PTreeRowType_Orphans", resourceCulture);
            }
        }
        public static string PTreeRowType_QuickCode {
            get {
                return ResourceManager.GetString("PTreeRowType_QuickCode", resourceCulture);
            }
        }
        public static string PTreeRowType_TreeNode {
            get {
                return ResourceManager.GetString("PTreeRowType_TreeNode", resourceCulture);
            }
        }
        public static string PTreeRowType_WindowSet {
            get {
                return ResourceManager.GetString("PTreeRowType_WindowSet", resourceCulture);
            }
        }
        public static string QuestionAnswerInformationMissingForAtLeastOneRule {
            get {
                return ResourceManager.GetString("QuestionAnswerInformationMissingForAtLeastOneRule", resourceCulture);
            }
        }
        public static string QuestionConditionTypes_FreeNumeric {
            get {
                return ResourceManager.GetString("QuestionConditionTypes_FreeNumeric", resourceCulture);
            }
        }
        public static string QuestionConditionTypes_FreeText {
            get {
                return ResourceManager.GetString("QuestionConditionTypes_FreeText", resourceCulture);
            }
        }
        public static string QuestionConditionTypes_MultiChoiceAnswer {
            get {
                return ResourceManager.GetString("QuestionConditionTypes_MultiChoiceAnswer", resourceCulture);
            }
        }
        public static string QuestionConditionTypes_NotSpecified {
            get {
                return ResourceManager.GetString("QuestionConditionTypes_NotSpecified", resourceCulture);
            }
        }
        public static string QuestionTypes_FreeNumeric {
            get {
                return ResourceManager.GetString("QuestionTypes_FreeNumeric", resourceCulture);
            }
        }
        public static string QuestionTypes_FreeText {
            get {
                return ResourceManager.GetString("QuestionTypes_FreeText", resourceCulture);
            }
        }
        public static string QuestionTypes_MultiChoiceNumeric {
            get {
                return ResourceManager.GetString("QuestionTypes_MultiChoiceNumeric", resourceCulture);
            }
        }
        public static string QuestionTypes_MultiChoiceText {
            get {
                return ResourceManager.GetString("QuestionTypes_MultiChoiceText", resourceCulture);
            }
        }
        public static string RatioTypes_EqualSplit {
            get {
                return ResourceManager.GetString("RatioTypes_EqualSplit", resourceCulture);
            }
        }
        public static string RatioTypes_SpecifyCenter {
            get {
                return ResourceManager.GetString("RatioTypes_SpecifyCenter", resourceCulture);
            }
        }
        public static string RatioTypes_SpecifyFlankers {
            get {
                return ResourceManager.GetString("RatioTypes_SpecifyFlankers", resourceCulture);
            }
        }
        public static string RatioTypes_SpecifyLeftOrBottom {
            get {
                return ResourceManager.GetString("RatioTypes_SpecifyLeftOrBottom", resourceCulture);
            }
        }
        public static string RatioTypes_SpecifyRatios {
            get {
                return ResourceManager.GetString("RatioTypes_SpecifyRatios", resourceCulture);
            }
        }
        public static string RatioTypes_SpecifyRightOrTop {
            get {
                return ResourceManager.GetString("RatioTypes_SpecifyRightOrTop", resourceCulture);
            }
        }
        public static string RoomQuestions {
            get {
                return ResourceManager.GetString("RoomQuestions", resourceCulture);
            }
        }
        public static string Rooms {
            get {
                return ResourceManager.GetString("Rooms", resourceCulture);
            }
        }
        public static string RoundingDirectionsApplication_Down {
            get {
                return ResourceManager.GetString("RoundingDirectionsApplication_Down", resourceCulture);
            }
        }
        public static string RoundingDirectionsApplication_Nearest {
            get {
                return ResourceManager.GetString("RoundingDirectionsApplication_Nearest", resourceCulture);
            }
        }
        public static string RoundingDirectionsApplication_None {
            get {
                return ResourceManager.GetString("RoundingDirectionsApplication_None", resourceCulture);
            }
        }
        public static string RoundingDirectionsApplication_Up {
            get {
                return ResourceManager.GetString("RoundingDirectionsApplication_Up", resourceCulture);
            }
        }
        public static string RoutingCode {
            get {
                return ResourceManager.GetString("RoutingCode", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_HeightBoth {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_HeightBoth", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_HeightWidthBoth {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_HeightWidthBoth", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_InterpolateWidthAndHeight {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_InterpolateWidthAndHeight", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_NotSet {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_NotSet", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_WidthBoth {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_WidthBoth", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_WidthHeightBoth {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_WidthHeightBoth", resourceCulture);
            }
        }
        public static string RuleDimLookupRoundingOrders_WidthTotal {
            get {
                return ResourceManager.GetString("RuleDimLookupRoundingOrders_WidthTotal", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_AnswerDisplayPropertyOverrides {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_AnswerDisplayPropertyOverrides", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_BillOfMaterials {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_BillOfMaterials", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_DrawingParameterValues {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_DrawingParameterValues", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_Limitations {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_Limitations", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_NotSet {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_NotSet", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_Pricing {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_Pricing", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_QuestionAnswerSetting {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_QuestionAnswerSetting", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_QuestionDefaultAnswerSetting {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_QuestionDefaultAnswerSetting", resourceCulture);
            }
        }
        public static string RuleLookupUseTypes_QuestionFiltering {
            get {
                return ResourceManager.GetString("RuleLookupUseTypes_QuestionFiltering", resourceCulture);
            }
        }
        public static string RunCustomAction {
            get {
                return ResourceManager.GetString("RunCustomAction", resourceCulture);
            }
        }
        public static string ScriptGenerationFinished {
            get {
                return ResourceManager.GetString("ScriptGenerationFinished", resourceCulture);
            }
        }
        public static string SetItemNumberTo {
            get {
                return ResourceManager.GetString("SetItemNumberTo", resourceCulture);
            }
        }
        public static string SetQuantityTo {
            get {
                return ResourceManager.GetString("SetQuantityTo", resourceCulture);
            }
        }
        public static string SetValueTo {
            get {
                return ResourceManager.GetString("SetValueTo", resourceCulture);
            }
        }
        public static string ShapeGroups_NotSpecified {
            get {
                return ResourceManager.GetString("ShapeGroups_NotSpecified", resourceCulture);
            }
        }
        public static string ShapeGroups_Polygon {
            get {
                return ResourceManager.GetString("ShapeGroups_Polygon", resourceCulture);
            }
        }
        public static string ShapeGroups_PolygonNotRectangle {
            get {
                return ResourceManager.GetString("ShapeGroups_PolygonNotRectangle", resourceCulture);
            }
        }
        public static string ShapeGroups_Radius {
            get {
                return ResourceManager.GetString("ShapeGroups_Radius", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_ConfigurationLimitation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_ConfigurationLimitation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_DetailDrawing {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_DetailDrawing", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_EntryDoorGlassImageLocation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_EntryDoorGlassImageLocation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleAppAndPatternFilter {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleAppAndPatternFilter", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleAppDefault {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleAppDefault", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleApplicationAnswersDisplayPropertyOverride {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleApplicationAnswersDisplayPropertyOverride", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleAppPatternDisplayPropertyOverride {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleAppPatternDisplayPropertyOverride", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleAppQADefault {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleAppQADefault", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleAppQAFilter {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleAppQAFilter", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrilleAppQASetting {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrilleAppQASetting", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_GrillePatternDefault {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_GrillePatternDefault", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullAssemblyExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullAssemblyExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullAssmInstrExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullAssmInstrExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullAssmInstrValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullAssmInstrValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullPartCode {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullPartCode", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullPartExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullPartExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullPartInstrExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullPartInstrExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullPartInstrValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullPartInstrValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullPartValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullPartValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullPartWarehouseLocation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullPartWarehouseLocation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_MullRoutingCodeExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_MullRoutingCodeExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_NFRC {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_NFRC", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_NotSet {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_NotSet", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_Pricing {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_Pricing", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_SetDrawingParameterValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_SetDrawingParameterValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_Steps {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_Steps", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_SwitchDrawingParametric {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_SwitchDrawingParametric", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_SwitchEntryDoorGroup {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_SwitchEntryDoorGroup", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_SwitchPriceBook {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_SwitchPriceBook", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowAnswersDisplayPropertyOverride {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowAnswersDisplayPropertyOverride", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowAssemblyExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowAssemblyExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowAssmInstrExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowAssmInstrExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowAssmInstrValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowAssmInstrValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowLimitation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowLimitation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowPartCode {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowPartCode", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowPartExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowPartExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowPartInstrExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowPartInstrExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowPartInstrValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowPartInstrValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowPartValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowPartValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowPartWarehouseLocation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowPartWarehouseLocation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowQADefault {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowQADefault", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowQAFilter {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowQAFilter", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowQASetting {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowQASetting", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowRoutingCodeExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowRoutingCodeExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowSetLimitation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowSetLimitation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WindowTransform {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WindowTransform", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingAnswersDisplayPropertyOverride {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingAnswersDisplayPropertyOverride", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingAssemblyExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingAssemblyExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingAssmInstrExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingAssmInstrExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingAssmInstrValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingAssmInstrValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingLimitation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingLimitation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingPartCode {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingPartCode", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingPartExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingPartExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingPartInstrExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingPartInstrExclusion", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingPartInstrValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingPartInstrValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingPartValue {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingPartValue", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingPartWarehouseLocation {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingPartWarehouseLocation", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingQADefault {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingQADefault", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingQAFilter {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingQAFilter", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingQASetting {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingQASetting", resourceCulture);
            }
        }
        public static string SimpleRuleTypes_WrappingRoutingCodeExclusion {
            get {
                return ResourceManager.GetString("SimpleRuleTypes_WrappingRoutingCodeExclusion", resourceCulture);
            }
        }
        public static string StandardCalculations_CallHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_CallHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_CallWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_CallWidth", resourceCulture);
            }
        }
        public static string StandardCalculations_FrameHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_FrameHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_FrameWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_FrameWidth", resourceCulture);
            }
        }
        public static string StandardCalculations_GlassHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_GlassHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_GlassWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_GlassWidth", resourceCulture);
            }
        }
        public static string StandardCalculations_GothicLites {
            get {
                return ResourceManager.GetString("StandardCalculations_GothicLites", resourceCulture);
            }
        }
        public static string StandardCalculations_MullThickness {
            get {
                return ResourceManager.GetString("StandardCalculations_MullThickness", resourceCulture);
            }
        }
        public static string StandardCalculations_NotSet {
            get {
                return ResourceManager.GetString("StandardCalculations_NotSet", resourceCulture);
            }
        }
        public static string StandardCalculations_RadiusLites {
            get {
                return ResourceManager.GetString("StandardCalculations_RadiusLites", resourceCulture);
            }
        }
        public static string StandardCalculations_RectangleLites {
            get {
                return ResourceManager.GetString("StandardCalculations_RectangleLites", resourceCulture);
            }
        }
        public static string StandardCalculations_ROHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_ROHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_ROWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_ROWidth", resourceCulture);
            }
        }
        public static string StandardCalculations_SpiderLites {
            get {
                return ResourceManager.GetString("StandardCalculations_SpiderLites", resourceCulture);
            }
        }
        public static string StandardCalculations_SpokeLites {
            get {
                return ResourceManager.GetString("StandardCalculations_SpokeLites", resourceCulture);
            }
        }
        public static string StandardCalculations_SubUnitFace {
            get {
                return ResourceManager.GetString("StandardCalculations_SubUnitFace", resourceCulture);
            }
        }
        public static string StandardCalculations_SubUnitHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_SubUnitHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_SubUnitWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_SubUnitWidth", resourceCulture);
            }
        }
        public static string StandardCalculations_SumCatalogListPriceMods {
            get {
                return ResourceManager.GetString("StandardCalculations_SumCatalogListPriceMods", resourceCulture);
            }
        }
        public static string StandardCalculations_TotalLites {
            get {
                return ResourceManager.GetString("StandardCalculations_TotalLites", resourceCulture);
            }
        }
        public static string StandardCalculations_WindowGroupHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_WindowGroupHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_WindowGroupWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_WindowGroupWidth", resourceCulture);
            }
        }
        public static string StandardCalculations_WindowsetHeight {
            get {
                return ResourceManager.GetString("StandardCalculations_WindowsetHeight", resourceCulture);
            }
        }
        public static string StandardCalculations_WindowsetWidth {
            get {
                return ResourceManager.GetString("StandardCalculations_WindowsetWidth", resourceCulture);
            }
        }
        public static string StandardProductConfiguration {
            get {
                return ResourceManager.GetString("StandardProductConfiguration", resourceCulture);
            }
        }
        public static string StandardWindowLocations_Center {
            get {
                return ResourceManager.GetString("StandardWindowLocations_Center", resourceCulture);
            }
        }
        public static string StandardWindowLocations_LeftCenter {
            get {
                return ResourceManager.GetString("StandardWindowLocations_LeftCenter", resourceCulture);
            }
        }
        public static string StandardWindowLocations_LeftFlank {
            get {
                return ResourceManager.GetString("StandardWindowLocations_LeftFlank", resourceCulture);
            }
        }
        public static string StandardWindowLocations_NotSpecified {
            get {
                return ResourceManager.GetString("StandardWindowLocations_NotSpecified", resourceCulture);
            }
        }
        public static string StandardWindowLocations_RightCenter {
            get {
                return ResourceManager.GetString("StandardWindowLocations_RightCenter", resourceCulture);
            }
        }
        public static string StandardWindowLocations_RightFlank {
            get {
                return ResourceManager.GetString("StandardWindowLocations_RightFlank", resourceCulture);
            }
        }
        public static string StandardWindowLocations_Standard {
            get {
                return ResourceManager.GetString("StandardWindowLocations_Standard", resourceCulture);
            }
        }
        public static string StandardWindowLocations_Top {
            get {
                return ResourceManager.GetString("StandardWindowLocations_Top", resourceCulture);
            }
        }
        public static string StartingScriptGeneration {
            get {
                return ResourceManager.GetString("StartingScriptGeneration", resourceCulture);
            }
        }
        public static string StopTypeEnum_DontAllowCertify {
            get {
                return ResourceManager.GetString("StopTypeEnum_DontAllowCertify", resourceCulture);
            }
        }
        public static string StopTypeEnum_DontAllowOrder {
            get {
                return ResourceManager.GetString("StopTypeEnum_DontAllowOrder", resourceCulture);
            }
        }
        public static string StopTypeEnum_HardStop {
            get {
                return ResourceManager.GetString("StopTypeEnum_HardStop", resourceCulture);
            }
        }
        public static string StopTypeEnum_None {
            get {
                return ResourceManager.GetString("StopTypeEnum_None", resourceCulture);
            }
        }
        public static string StopTypeEnum_SoftStop {
            get {
                return ResourceManager.GetString("StopTypeEnum_SoftStop", resourceCulture);
            }
        }
        public static string SuffixTheValueWith {
            get {
                return ResourceManager.GetString("SuffixTheValueWith", resourceCulture);
            }
        }
        public static string TemplateTypes_BaseProductType {
            get {
                return ResourceManager.GetString("TemplateTypes_BaseProductType", resourceCulture);
            }
        }
        public static string TemplateTypes_NotSpecified {
            get {
                return ResourceManager.GetString("TemplateTypes_NotSpecified", resourceCulture);
            }
        }
        public static string TemplateTypes_ProductConfiguration {
            get {
                return ResourceManager.GetString("TemplateTypes_ProductConfiguration", resourceCulture);
            }
        }
        public static string TemplateTypes_ProductType {
            get {
                return ResourceManager.GetString("TemplateTypes_ProductType", resourceCulture);
            }
        }
        public static string TemplateTypes_Series {
            get {
                return ResourceManager.GetString("TemplateTypes_Series", resourceCulture);
            }
        }
        public static string TemplateTypes_SeriesFamily {
            get {
                return ResourceManager.GetString("TemplateTypes_SeriesFamily", resourceCulture);
            }
        }
        public static string TemplateTypes_Shape {
            get {
                return ResourceManager.GetString("TemplateTypes_Shape", resourceCulture);
            }
        }
        public static string TemplateTypes_SubUnitType {
            get {
                return ResourceManager.GetString("TemplateTypes_SubUnitType", resourceCulture);
            }
        }
        public static string TheThingValuesMustBeLessThanOrEqualToThingCharactersLong {
            get {
                return ResourceManager.GetString("TheThingValuesMustBeLessThanOrEqualToThingCharactersLong", resourceCulture);
            }
        }
        public static string WindowDimensions {
            get {
                return ResourceManager.GetString("WindowDimensions", resourceCulture);
            }
        }
        public static string WindowGroupDimensionMissingFromTheSystem {
            get {
                return ResourceManager.GetString("WindowGroupDimensionMissingFromTheSystem", resourceCulture);
            }
        }
        public static string WindowGroupDimensions {
            get {
                return ResourceManager.GetString("WindowGroupDimensions", resourceCulture);
            }
        }
        public static string WindowGroups {
            get {
                return ResourceManager.GetString("WindowGroups", resourceCulture);
            }
        }
        public static string WindowQuestionGroupMissingFromTheSystem {
            get {
                return ResourceManager.GetString("WindowQuestionGroupMissingFromTheSystem", resourceCulture);
            }
        }
        public static string WindowQuestionMissingFromSystem {
            get {
                return ResourceManager.GetString("WindowQuestionMissingFromSystem", resourceCulture);
            }
        }
        public static string WindowQuestions {
            get {
                return ResourceManager.GetString("WindowQuestions", resourceCulture);
            }
        }
        public static string Windows {
            get {
                return ResourceManager.GetString("Windows", resourceCulture);
            }
        }
        public static string WindowSetDimensionMissingFromTheSystem {
            get {
                return ResourceManager.GetString("WindowSetDimensionMissingFromTheSystem", resourceCulture);
            }
        }
        public static string WindowSetDimensions {
            get {
                return ResourceManager.GetString("WindowSetDimensions", resourceCulture);
            }
        }
        public static string WindowSetLayoutQuestions {
            get {
                return ResourceManager.GetString("WindowSetLayoutQuestions", resourceCulture);
            }
        }
        public static string WindowSets {
            get {
                return ResourceManager.GetString("WindowSets", resourceCulture);
            }
        }
        public static string WrappingQuestionGroupMissingFromTheSystem {
            get {
                return ResourceManager.GetString("WrappingQuestionGroupMissingFromTheSystem", resourceCulture);
            }
        }
        public static string WrappingQuestionMissingFromSystem {
            get {
                return ResourceManager.GetString("WrappingQuestionMissingFromSystem", resourceCulture);
            }
        }
        public static string WrappingQuestions {
            get {
                return ResourceManager.GetString("WrappingQuestions", resourceCulture);
            }
        }
        public static string Wrappings {
            get {
                return ResourceManager.GetString("Wrappings", resourceCulture);
            }
        }
        public static string YouMustEnterAThingValueForAllRows {
            get {
                return ResourceManager.GetString("YouMustEnterAThingValueForAllRows", resourceCulture);
            }
        }
    }
}
