namespace WeltaRiaEditor
{
    // The descriptors give the operator the script generator writes (VB, C#) for a comparison.
    public enum ConditionTypes
    {
        ActionCodeCondition,
        After,
        AfterOrOn,
        Applies,
        BaseProductTypeCondition,
        Before,
        BeforeOrOn,
        CheckManufacturerUserCondition,
        ClientCondition,
        ClientGroupingTypeCondition,
        ConfiguratorContextCondition,
        CustomCalculationCondition,
        CustomConditionCondition,
        CustomSizingCondition,
        DeepCopy,
        DetailDrawingCondition,
        DiscountCondition,
        DoesNotApply,
        DoesNotContain,
        DoesNotConvert,
        DontSearch,
        Empty,
        [ConditionTypeDescriptor("=", "==")]
        Equal,
        [ConditionTypeDescriptor("=", "=")]
        Equals,
        Greater,
        GreaterEqual,
        [ConditionTypeDescriptor(">", ">")]
        GreaterThan,
        [ConditionTypeDescriptor(">=", ">=")]
        GreaterThanOrEqual,
        ID,
        Is,
        IsDefault,
        IsNot,
        Less,
        LessEqual,
        [ConditionTypeDescriptor("<", "<")]
        LessThan,
        [ConditionTypeDescriptor("<=", "<=")]
        LessThanOrEqual,
        Like,
        LookRowCondition,
        [ConditionTypeDescriptor("Mod", "%")]
        Modulus,
        MullLengthCondition,
        MullOptionCondition,
        MullOrientationCondition,
        MullThicknessCondition,
        MullTypeCondition,
        NoValue,
        None,
        Not,
        NotEmpty,
        [ConditionTypeDescriptor("<>", "!=")]
        NotEqual,
        NotLikeCondition,
        [ConditionTypeDescriptor("Mod", "%")]
        NotModulus,
        // The script generator's names for a divisibility test: it writes "x Mod n = 0" and "x Mod n <> 0".
        [ConditionTypeDescriptor("Mod", "%")]
        ExcludeZero = Modulus,
        [ConditionTypeDescriptor("Mod", "%")]
        ExcludeNotZero = NotModulus,
        NotSpecified,
        PKClientGroupingCondition,
        ParentCultureCondition,
        ProductConfigurationCondition,
        ProductGroupCondition,
        ProductTypeCondition,
        PromotionCondition,
        QuoteEffectiveDateCondition,
        SameCondition,
        Search,
        SeriesCondition,
        ShapeCondition,
        ShapeGroupCondition,
        SourceQuestionCondition,
        SubUnitNameCondition,
        SubUnitTypeCondition,
        TargetAssemblyCondition,
        TargetBaseUnitCondition,
        TargetPartCondition,
        WindowGroupHeightCondition,
        WindowGroupWidthCondition,
        WindowLocationCondition,
        WrappingHeightCondition,
        WrappingWidthCondition,
        and,
        or,
        // One relation under the names its readers use: the rule builder gives Like/NotLike
        // and reads them back as LikeCondition/NotLikeCondition; the script generator's question
        // conditions write CustomFunction (like) and CustomScript (not like) as a pattern
        // search with the rule's search string. In this order Mono prints Like and NotLike.
        NotLike = NotLikeCondition,
        LikeCondition = Like,
        CustomScript = NotLikeCondition,
        CustomFunction = Like
    }
}
