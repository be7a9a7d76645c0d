namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    /// <summary>
    /// The field a condition row checks, as the condition control tells which of the rule's
    /// condition types takes the row's relationship.
    /// </summary>
    public enum ConditionIdentifier
    {
        NotSet,
        ActionCode,
        BaseProductTypeTemplate,
        CheckManufacturerUser,
        Client,
        ClientGroupingType,
        ConfiguratorContext,
        CustomCalculation,
        CustomFunction,
        CustomSizing,
        DetailDrawing,
        Discount,
        LookRow,
        MullLength,
        MullOption,
        MullOrientation,
        MullThickness,
        MullType,
        PKClientGrouping,
        ParentCulture,
        ProductConfigurationTemplate,
        ProductGroup,
        ProductTypeTemplate,
        Promotion,
        QuoteEffectiveDate,
        SeriesTemplate,
        ShapeTemplate,
        ShapeType,
        SimpleRuleQuestion,
        SubUnitName,
        SubUnitTypeTemplate,
        TargetAssembly,
        TargetBaseUnit,
        TargetPart,
        WindowGroupHeight,
        WindowGroupWidth,
        WindowLocation,
        WrappingHeight,
        WrappingWidth
    }
}
