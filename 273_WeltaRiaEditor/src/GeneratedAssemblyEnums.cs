namespace WeltaRiaEditor
{
    public enum PTreeRowType {
        Orphans,
        TreeNode,
        WindowSet,
        QuickCode,
    }
    
    public enum ParametricItemType {
        None,
        StringString,
        StringFloat,
    }
    
    /// <summary>
    /// NotSpecified is 0, so a default parameter value type is neither string nor numeric.
    /// </summary>
    public enum ParametricParameterValueTypes {
        NotSpecified,
        StringValue,
        NumericValue,
        String,
        Number,
        // 278, 271, 239: members of another version
        Float = NumericValue,
        Numeric = Number,
    }
    
    /// <summary>
    /// AlwaysHide is 0 and is the default visibility.
    /// </summary>
    public enum PerformanceDataVisibility {
        AlwaysHide,
        AlwaysShow,
        HideIfEmpty,
    }
    
    /// <summary>
    /// CatalogListPrice is 0 and is the default value. An unset category reads as a list price
    /// rather than as "not set".
    /// </summary>
    public enum PriceModCategory {
        CatalogListPrice,
        Discount,
        Promotion,
        CalculationList,
        None,
        // 278, 271, 239: members of another version
        Option,
        LineItem,
    }
    
    public enum PriceModProperties {
        Value,
        Quantity,
        ItemNumber,
        // 278, 271, 239: members of another version
        SnapshotPrice,
    }
    
    /// <summary>
    /// NotSet is 0, so a default-initialized modifier has no per-item basis. The remaining members
    /// are numbered by their position, with PerWrapping at 1 and PerSash at 14.
    /// </summary>
    public enum PriceModTypes {
        NotSet,
        PerWrapping,
        PerUnit,
        PerContinuousMull,
        PerUnitToUnitMull,
        PerGlass,
        PerSlab,
        PerMull,
        PerIntermediateStile,
        PerIntermediateRail,
        PerStile,
        PerRail,
        PerWoodPanel,
        PerWindowset,
        PerSash,
        None,
        // 278, 271, 239: members of another version
        Common,
        StandardMull,
        SumOfItems,
        SumOfItemsOrMsrp,
        MiscItem,
        Glass = PerGlass,
        IntermediateRail = PerIntermediateRail,
        IntermediateStile = PerIntermediateStile,
        Mull = PerMull,
        Rail = PerRail,
        Sash = PerSash,
        Slab = PerSlab,
        Stile = PerStile,
        Unit = PerUnit,
        UnitToUnitMull = PerUnitToUnitMull,
        Windowset = PerWindowset,
        WoodPanel = PerWoodPanel,
    }
    
    public enum PricingLookupQuestionTypes {
        NotSet,
        SimpleRuleQuestion,
        Template,
        MullValue,
        GrilleApp,
        GrillePattern,
        PricingLookup,
    }
    
    /// <summary>
    /// Dimension is 0 and is the default pricing type.
    /// </summary>
    public enum PricingType {
        Dimension,
        NonDimension,
        Attribute,
        AttributeNoPrice,
        DimensionAttribute,
        PricingAttribute,
        PricingDimension,
        PricingNonDimension,
        DimAttr,
        DimAttrPricing,
        DimAttribute,
        Dimensional,
        NonDim,
    }
    
    public enum PricingVariableDimensions {
        NotSet,
        Frame,
        Glass,
        RoughOpening,
        Wrapping,
        WindowGroup,
        SubUnit,
        Sash,
        Windowset,
    }
    
    /// <summary>
    /// Standard is 0 and is therefore the default value of this type. An unset configuration is
    /// indistinguishable from an explicitly standard one.
    /// </summary>
    public enum ProductConfigurations {
        Standard,
        Bay,
        Bow,
        Transom,
        SingleSidelite,
        DoubleSidelite,
        GardenWindow,
        Stack,
        SkyWall,
        CommonFrame,
        CornerUnit,
        // 278, 271, 239: members of another version
        UNDEFINED = Standard,
    }
    
    public enum ProductFilterMessage {
        NoGroupID,
        NoRecord,
        InvalidRecords,
        ConvertSomeRecords,
        CovertAllRecords,
    }
    
    /// <summary>
    /// Values are implicit and run from 0 in the order written, which makes NotSpecified 0. Adding
    /// a product type anywhere but the end renumbers every member after it. For example, inserting
    /// one before Casement moves Casement from 3 to 4.
    /// </summary>
    public enum ProductTypes {
        NotSpecified,
        DirectSet,
        SashSet,
        Casement,
        FixedCasement,
        Awning,
        FixedAwning,
        Hopper,
        FixedHopper,
        SingleHung,
        FixedSingleHung,
        DoubleHung,
        FixedDoubleHung,
        TripleHung,
        FixedTripleHung,
        SingleSlider,
        FixedSingleSlider,
        DoubleSlider,
        FixedDoubleSlider,
        TripleSlider,
        FixedTripleSlider,
        QuadSlider,
        FixedQuadSlider,
        FrenchCasement,
        DoubleSlidingDoor,
        TripleSlidingDoor,
        QuadSlidingDoor,
        SlidingDoorSidelite,
        GardenDoor,
        GardenDoorSidelite,
        SwingingDoor,
        DoubleSwingingDoor,
        TripleSwingingDoor,
        QuadSwingingDoor,
        SwingingDoorSidelite,
        EntryDoor,
        DoubleEntryDoor,
        TripleEntryDoor,
        QuadEntryDoor,
        EntryDoorSidelite,
        StormDoor,
        DoubleStormDoor,
        TripleStormDoor,
        QuadStormDoor,
        SixInchBlockDirectSet,
        SixInchBlockCasement,
        EightInchBlockDirectSet,
        EightInchBlockCasement,
        PocketDoor,
        PocketDoorSidelite,
        StileAndRailDoor,
        DoubleStileAndRailDoor,
        TripleStileAndRailDoor,
        QuadStileAndRailDoor,
        StileAndRailDoorSidelite,
        SingleAstragalTransom,
        DoubleAstragalTransom,
        TripleAstragalTransom,
        QuadAstragalTransom,
        SingleDutchDoor,
        DoubleDutchDoor,
        TripleDutchDoor,
        QuadDutchDoor,
        DutchDoorSidelite,
        SingleSlidingDoor,
        DoublePocketDoor,
        MultiSlidingDoor,
        MultiPocketDoor,
        MultiBiFoldDoor,
        TiltTurnWindow,
        TiltTurnSingleDoor,
        TiltTurnDoubleDoor,
        TiltTurnTripleDoor,
        TiltTurnQuadDoor,
        TiltTurnSidelite,
        GarageDoor,
        Post,
        Louver,
        DoubleHungSashKit,
        SingleHungSashKit,
        RoofPanel,
        FillerPanel,
        EmptyPanel,
        Accessory,
        InswingDoor,
        DoubleInswingDoor,
        TripleInswingDoor,
        QuadInswingDoor,
        InswingDoorSidelite,
        OutswingDoor,
        DoubleOutswingDoor,
        TripleOutswingDoor,
        QuadOutswingDoor,
        OutswingDoorSidelite,
        InswingEntryDoor,
        DoubleInswingEntryDoor,
        TripleInswingEntryDoor,
        QuadInswingEntryDoor,
        InswingEntryDoorSidelite,
        OutswingEntryDoor,
        DoubleOutswingEntryDoor,
        TripleOutswingEntryDoor,
        QuadOutswingEntryDoor,
        OutswingEntryDoorSidelite,
        MiteredCorner,
        InswingCasement,
        InswingFrenchCasement,
        PushOutCasement,
        PushOutFrenchCasement,
        Skylight,
        Custom,
        AluminumBlind,
        WoodBlind,
        FauxWoodBlind,
        VinylBlind,
        VerticalBlind,
        RollerShade,
        NaturalAndWovenRomanShade,
        FabricRomanShade,
        CellularBlind,
        ExteriorRollUpShade,
        VinylShutter,
        WoodShutter,
        FauxShutter,
        FabricOnly,
        VanesOnly,
        ValanceOnly,
        HeadrailOnly,
        SlabOnly,
        PleatedShade,
        SlidingPanel,
        BypassDoor,
        DoubleBypassDoor,
        TripleBypassDoor,
        QuadBypassDoor,
        MultiBypassDoor,
        Roofing,
        Gutters,
        Insulation,
        Siding,
        Bath,
        Shower,
        PushOutAwning,
        TiltSingleSlider,
        // 278, 271, 239: members of another version
        None = NotSpecified,
        Undefined = NotSpecified,
        UNDEFINED = NotSpecified,
    }
    
    /// <summary>
    /// StackAsPercentages is 0 and is the default way of combining multiple discounts.
    /// </summary>
    public enum PromotionMultipleDiscountOptions {
        StackAsPercentages,
        SumValues,
        // 278, 271, 239: members of another version
        TakeFirstActivated,
        Sum = SumValues,
    }
    
    public enum QuestionConditionTypes {
        NotSpecified,
        MultiChoiceAnswer,
        FreeText,
        FreeNumeric,
        AnswerQuestion,
        FreeTextAnswerQuestion,
        FreeTextValueQuestion,
        ValueQuestion,
        Float,
        String,
        AnswerID,
        And,
        IsOptionCollection,
        ValueNotInOptionCollection,
        // 278, 271, 239: members of another version
        NonRestConfigurationOption,
        Answer = MultiChoiceAnswer,
        AnswerName = MultiChoiceAnswer,
        Combo = MultiChoiceAnswer,
        Decimal = FreeNumeric,
        FloatValue = FreeNumeric,
        FreeNumericAnswer = FreeNumeric,
        FreeTextAnswer = FreeText,
        FromList = MultiChoiceAnswer,
        MultipleChoice = MultiChoiceAnswer,
        NumericalComparison = FreeNumeric,
        Quantity = FreeNumeric,
        StringValue = FreeText,
        Text = FreeText,
        Value = FreeNumeric,
        SingleSelect = MultiChoiceAnswer,
        Sliding = FreeNumeric,
        FreeForm = FreeText,
    }
    
    public enum QuestionExtraFieldType {
        None,
        Window,
        Wrapping,
        WindowDimension,
        WindowsetDimension,
        GrilleApp,
        GrilleAppQuestion,
        GrillePattern,
        GrillePatternQuestion,
        MullType,
        MullOption,
        MullValue,
        MullCustomValue,
        MullExtensibleQuestion,
        MullMirror,
        WindowGroupDimension,
        WindowsetLayout,
        // 278, 271, 239: members of another version
        MULT_SPEC_TYPE_GENERAL = MullType,
        MULT_SPEC_OPTIONS_GENERAL = MullOption,
        MULT_SPEC_VALUE_GENERAL = MullValue,
        MULT_SPEC_CUSTOM_VALUE_GENERAL = MullCustomValue,
        MULT_SPEC_MIRROR = MullMirror,
        // 239's grille general: the grille type question's fields (its pattern's are GrillePattern)
        GrilleType = GrilleApp,
    }
    
    /// <summary>
    /// MultiChoiceNumeric is 0 and is the default. An unset question type is read as
    /// multiple-choice numeric, not as "unspecified".
    /// </summary>
    public enum QuestionTypes {
        MultiChoiceNumeric,
        FreeNumeric,
        FreeText,
        MultiChoiceText,
        FreePricedChoice,
        MultiChoice,
        Numeric,
        NumericWithConversion,
        NotUsed,
        Float,
        Integer,
        Number,
        SingleEntry,
        TrueFalse,
        // 278, 271, 239: members of another version
        Cell,
        Code,
        NonRestConfigurationOption,
        Text = FreeText,
        List = MultiChoiceText,
    }
    
    public enum QuickCodeTypes {
        Normal,
        WindowsetXML,
        WindowSetNoXML,
        FullyConfigured,
        // 239's QuickCode: the single window set (standard) code of another version
        SingleWindowset = Normal,
    }
    
    /// <summary>
    /// The first member, NegativeWithPositiveTieBreaker, is 0 and is the default comparison when
    /// none is set.
    /// </summary>
    public enum RatingComparisonType {
        NegativeWithPositiveTieBreaker,
        PositiveWithNegativeTieBreaker,
        OverallWithPositiveThenNegativeTieBreaker,
        OverallWithNegativeThenPositiveTieBreaker,
    }
    
    /// <summary>
    /// Frame is 0 and is the default dimension type when none is assigned.
    /// </summary>
    public enum RatingDimensionType {
        Frame,
        Glass,
        Panel,
        Overall,
        RoughOpeningOverall,
    }
    
    public enum RatingLookupType {
        None,
        PositiveNegative,
        PositiveOnly,
        NegativeOnly,
        OverallRating,
    }
    
    /// <summary>
    /// Columns is 0 and is the default layout direction.
    /// </summary>
    public enum RatioConfiguration {
        Columns,
        Rows,
        Custom,
        SingleUnitRatio,
    }
    
    /// <summary>
    /// EqualSplit is 0 and is the default split method.
    /// </summary>
    public enum RatioTypes {
        EqualSplit,
        SpecifyFlankers,
        SpecifyCenter,
        SpecifyLeftOrBottom,
        SpecifyRightOrTop,
        SpecifyRatios,
    }
    
    /// <summary>
    /// None is 0, so a default value applies no rounding.
    /// </summary>
    public enum RoundingDirectionsApplication {
        None,
        Nearest,
        Up,
        Down,
    }
    
    public enum RuleConditionSearchType {
        None,
        Series,
        ProductType,
        Shape,
        ShapeType,
        ProductConfiguration,
        BaseProductType,
        SubUnitType,
        SubUnitName,
        WindowQA,
        GrilleAppQA,
        GrilleApp,
        GrillePattern,
        WrappingQA,
        GrillePatternQA,
        LayoutQA,
        LookRow,
        FileName,
        ProductConfiguraion,
        WorkElement,
        SubUnitTypeName,
        QuestionLabel,
        GridGroup,
        Product,
        // 278, 271, 239: members of another version
        ShapeGroup,
    }
    
    /// <summary>
    /// NotSet is 0. The other members each name one of the rounding orders by position, from
    /// WidthTotal at 1 to InterpolateWidthAndHeight at 6.
    /// </summary>
    public enum RuleDimLookupRoundingOrders {
        NotSet,
        WidthTotal,
        HeightWidthBoth,
        WidthHeightBoth,
        WidthBoth,
        HeightBoth,
        InterpolateWidthAndHeight,
        // 278, 271, 239: members of another version
        HeightThenInterpolate,
        InterpolateAll,
        InterpolateFirst,
        InterpolateThenHeight,
        InterpolateThenWidth,
        WidthThenInterpolate,
    }
    
    public enum RuleLookupColumnTypes {
        NotSet,
        SimpleRuleQuestion,
        Template,
        GrilleApp,
        GrillePattern,
        RuleLookup,
        DrawingParameter,
        MullValue,
        Dimension,
        SecondaryTarget,
        MullLength,
        MullThickness,
        MullOption,
        MullOrientation,
        MullType,
        WrappingWidth,
        WrappingHeight,
        WindowGroupWidth,
        WindowGroupHeight,
        WindowSetTemplate,
        CustomCalculation,
        VariableTypes,
        Attribute,
        ChildLookup,
        Parametric,
        Comparison,
        NotSelected,
        Mull,
        MullPosition,
        MullTreatment,
        Unknown,
        ParametricParameterValue,
        SubRule,
        TemplateRule,
        // 278, 271, 239: members of another version
        BaseUnit,
        BaseUnitWindowSet,
        GAIDX,
        GPIDX,
        GeneralApplicationID,
        GeneralProductID,
        GlassAssm,
        GlassPart,
        MullATK,
        NonDimensionalLookup,
        PropertyIndex,
        RangeLookup,
        Subunit,
        ParametricParameter = ParametricParameterValue,
        Question = SimpleRuleQuestion,
        DrawingParam = DrawingParameter,
    }
    
    public enum RuleLookupQuestionSource {
        NotSet,
        Window,
        Grille,
        Wrapping,
    }
    
    public enum RuleLookupTypes {
        NotSet,
        Dimension,
        Attribute,
        Range,
        AttributeRule,
        NotSelected,
        NonDimensional,
        Dimensional,
        DimensionRule,
        ConditionalRule,
        Basic,
        Custom,
        CustomCalculationErrorDatabase,
        DatabaseLookup,
        LookupTable,
        Template,
        VariantRangeLookup,
        // 278, 271, 239: members of another version
        Direct,
        None = NotSet,
        NoDimRules = NonDimensional,
    }
    
    public enum RuleLookupUseTypes {
        NotSet,
        QuestionFiltering,
        QuestionDefaultAnswerSetting,
        QuestionAnswerSetting,
        Limitations,
        AnswerDisplayPropertyOverrides,
        DrawingParameterValues,
        Pricing,
        BillOfMaterials,
        PriceMod,
        Grille,
        LandscapeWidth,
        LandscapeHeight,
        SubUnit,
        DrawingParameter,
        ModelingRule,
        NotSelected,
        Price,
        BOM,
        Accessory,
        BOMDrivers,
        BOMLookups,
        BOMPart,
        Calculations,
        CloseOutPrice,
        CompoundStandardPart,
        CustomWindowSizeCategory,
        DisplayPropertyOverride,
        Drawing,
        DrawingParameterLookupTable,
        DrawingParameterLookups,
        DrawingParametrics,
        LineItemAttributes,
        NoUse,
        Node,
        NodeAttributes,
        PartPricing,
        PricingAdjustmentLookupTable,
        PricingGridRule,
        PricingLookups,
        Profiles,
        SimpleStandardPart,
        WindowOrDoor,
        // 278, 271, 239: members of another version
        LimitationDimensionLookup,
        Simple,
        BOMValue,
        Quantity,
    }
    
    /// <summary>
    /// None is 0 and is the default action. Action meaning depends only on the member; the numeric
    /// values follow declaration order, with Set at 8 and ConditionTargetFilter at 26.
    /// </summary>
    public enum SRActions {
        None,
        Hide,
        Show,
        Disable,
        Enable,
        ShowAndDisable,
        ShowAndEnable,
        Set,
        PlusEquals,
        TimesEquals,
        GoTo,
        And,
        Custom,
        ConcatenateA2B,
        ConcatenateB2A,
        Or,
        MinusEquals,
        DivideEquals,
        SetQuantity,
        PlusQuantity,
        MinusQuantity,
        TimesQuantity,
        DivideQuantity,
        SetItemNumber,
        RunCustAction,
        SetDefaultAnswer,
        ConditionTargetFilter,
        QAMakeDefault,
        QABOMHide,
        QABOMEnable,
        QABOMNewValue,
        QABOMAdd,
        QABOMSubtract,
        QABOMMultiply,
        QABOMDivide,
        QABOMAppend,
        QABOMPreface,
        QAMakeDefaultQuestion,
        PricingSet,
        PricingSumIncrease,
        PricingSumDecrease,
        PricingMultiply,
        PricingDivide,
        PricingQuantitySet,
        PricingQuantityIncrease,
        PricingQuantityDecrease,
        PricingQuantityMultiply,
        PricingQuantityDivide,
        PricingItemNumberSet,
        PricingExecuteCustomCode,
        QACompute,
        QAConvert,
        QABOMSet,
        QAMakeDefaultAndShowLock,
        QAShow,
        QAHide,
        QAUnlock,
        QALock,
        QAShowAndUnlock,
        QAShowAndLock,
        QAExecuteCutomCode,
        DrawingParameterSet,
        DrawingParameterIncrease,
        DrawingParameterMultiply,
        DrawingParameterDecrease,
        DrawingParameterDivide,
        QANFRCAppendLookup,
        CustomLimitation,
        SpecialLimitation,
        // 278, 271, 239: members of another version
        Allow,
        AllowByDefault,
        AppendToEnumString,
        Disallow,
        GetQuestion,
        NFRCConcatenateAttribute,
        NFRCRemoveAttribute,
        NFRCSetAttribute,
        OverrideAnswer,
        RemoveEnumString,
        SetEnumString,
        SetInitialValue,
        SetPropertyForAnswer,
        GoToElseIf = Or,
        AddToValue = PlusEquals,
        DivideValue = DivideEquals,
        Lock = QALock,
        MultiplyValue = TimesEquals,
        PrefixValue = QABOMPreface,
        ReplaceValue = QABOMNewValue,
        SetAsDefault = SetDefaultAnswer,
        ShowAndLock = QAShowAndLock,
        ShowAndUnlock = QAShowAndUnlock,
        SubtractFromValue = MinusEquals,
        SuffixValue = QABOMAppend,
        Unlock = QAUnlock,
        SetValue = Set,
        ConcatenateToEnd = ConcatenateA2B,
        ConcatenateToBeginning = ConcatenateB2A,
        SetAnswer = Set,
        AppendAnswer = QANFRCAppendLookup,
        NotApplicable = QALock,
        AnswerValues = QABOMSet,
        CustomAction = QAExecuteCutomCode,
        ShowAnswerChoice = QAShow,
        HideAnswerChoice = QAHide,
        EnableAnswerChoice = QAUnlock,
        DisableAnswerChoice = QALock,
        ShowEnableAnswerChoice = QAShowAndUnlock,
        ShowDisableAnswerChoice = QAShowAndLock,
        CallCustomFunction = QAExecuteCutomCode,
        QCSetQuestionAnswer = QAMakeDefaultQuestion,
        SetCatalogListPriceMod = Set,
        SumCatalogListPriceMods = PlusEquals,
        MinusCatalogListPriceMods = MinusEquals,
        MultiplyCatalogListPriceMods = TimesEquals,
        DivideCatalogListPriceMods = DivideEquals,
        SumQuantity = PlusQuantity,
        MultiplyQuantity = TimesQuantity,
        RunCustomActionFunction = RunCustAction,
    }
    
    /// <summary>
    /// Line is 0, so a default segment is a line.
    /// </summary>
    public enum SegmentTypes {
        Line,
        Radius,
    }
    
    public enum ShapeGroups {
        NotSpecified,
        Radius,
        Polygon,
        PolygonNotRectangle,
        None = NotSpecified,
        Polygonal = PolygonNotRectangle,
        // 278, 271, 239: members of another version
        NonRectangular,
    }
    
    public enum SimpleRuleQuestionTypes {
        NotSet,
        WindowQuestion,
        WrappingQuestion,
        GrilleAppQuestion,
        GrilleApp,
        GrillePattern,
        WindowDimension,
        TargetAssembly,
        TargetPart,
        TargetBaseUnit,
        MullValue,
        ExtensibleMullQuestion,
        WindowSetDimension,
        WindowGroupDimension,
        GrillePatternQuestion,
        NFRCField,
        LayoutQuestion,
        Looks,
        CommonQuestion,
        DataItemQuestion,
        InvalidSimpleRuleQuestion,
        SystemValueQuestion,
        Window,
        Wrapping,
        Layout,
        GrilleAppValue,
        GrillePatternValue,
        NotSelected,
        GrilleQuestion,
        GrilleQuestionDefaultGrillePattern,
        Mull,
        MullQuestion,
        None,
        NFRC,
        Width,
        Height,
        Extension,
        CustomWindowSizeCategory,
        Dimension,
        Dimensions,
        ExtensibleCustomWindowSizeCategory,
        ExtensibleMullion,
        ExtensibleMullionType,
        GrilleAppFormula,
        GrilleAsDisplay,
        GrillePatternFormula,
        GroupDimensions,
        KnowledgeTreeQuestions,
        MULLGrilleValue,
        SpecialQuestions,
        StandardOptionGroup,
        StandardOptionWrappingGroup,
        WindowDecorations,
        WindowDimensions,
        Wrap,
        // 278, 271, 239: members of another version
        TemplateQuestionValue,
        Answer,
        Application,
        Boolean,
        Complete_Window_Glass_Name,
        EMList,
        ExtensionColor,
        ExtensionPolymer,
        General,
        GeneralApplication,
        GeneralProduct,
        Grille,
        GrilleAppCode,
        GrilleAppPos,
        GrilleProductBOM,
        GrilleProductBOMCode,
        MedicalHistory,
        MullExtValue,
        MullExtended,
        Other,
        ProductConfiguratorQuestion,
        ProductTypeQuestion,
        RequirementsPriceList,
        Standard,
        SubunitQuestion,
        SubunitTypeQuestion,
        UnitGrille,
        WindowGroup,
        WindowSet,
        WindowSetQuestion,
        WrappingDimension,
        RiskScore,
        Composite,
        RelatedComposite,
        RelatedRiskScore,
        RelatedRiskLevel,
        ApplianceAttribute,
        VentilationAttribute,
        WindowQuestionValue = WindowQuestion,
        WindowWrappingQuestionValue = WrappingQuestion,
        GrilleAppQuestionValue = GrilleAppQuestion,
        GrillePatternQuestionValue = GrillePatternQuestion,
        LayoutQuestionValue = LayoutQuestion,
        MullQuestionValue = MullQuestion,
        NFRCFieldValue = NFRCField,
        WindowDimensionValue = WindowDimension,
        WindowGroupDimensionValue = WindowGroupDimension,
        WindowSetDimensionValue = WindowSetDimension,
        UnitDimension = WindowDimension,
        UnitQuestion = WindowQuestion,
        WrapQuestion = WrappingQuestion,
        GALineItemQuestion = GrilleAppQuestion,
        DimensionAttribute = WindowDimension,
    }
    
    /// <summary>
    /// NotSet is 0. The remaining rule types are numbered by position, so new types must be
    /// appended after Steps to keep existing values.
    /// </summary>
    public enum SimpleRuleTypes {
        NotSet,
        WindowQAFilter,
        WrappingQAFilter,
        WindowQADefault,
        WindowTransform,
        WrappingQADefault,
        GrilleAppQAFilter,
        GrilleAppQADefault,
        GrilleAppAndPatternFilter,
        Pricing,
        SwitchPriceBook,
        WindowAssemblyExclusion,
        WrappingAssemblyExclusion,
        WindowAssmInstrExclusion,
        WrappingAssmInstrExclusion,
        WindowPartExclusion,
        WrappingPartExclusion,
        WindowPartInstrExclusion,
        WrappingPartInstrExclusion,
        WindowRoutingCodeExclusion,
        WrappingRoutingCodeExclusion,
        WindowAssmInstrValue,
        WrappingAssmInstrValue,
        WindowPartValue,
        WrappingPartValue,
        WindowPartCode,
        WrappingPartCode,
        WindowPartInstrValue,
        WrappingPartInstrValue,
        GrilleAppDefault,
        GrillePatternDefault,
        SwitchDrawingParametric,
        SetDrawingParameterValue,
        MullAssemblyExclusion,
        MullAssmInstrExclusion,
        MullPartExclusion,
        MullPartInstrExclusion,
        MullRoutingCodeExclusion,
        MullAssmInstrValue,
        MullPartValue,
        MullPartCode,
        MullPartInstrValue,
        DetailDrawing,
        WindowPartWarehouseLocation,
        WrappingPartWarehouseLocation,
        MullPartWarehouseLocation,
        WindowLimitation,
        WindowSetLimitation,
        WrappingLimitation,
        ConfigurationLimitation,
        WindowQASetting,
        WrappingQASetting,
        GrilleAppQASetting,
        EntryDoorGlassImageLocation,
        SwitchEntryDoorGroup,
        NFRC,
        WindowAnswersDisplayPropertyOverride,
        WrappingAnswersDisplayPropertyOverride,
        GrilleAppPatternDisplayPropertyOverride,
        GrilleApplicationAnswersDisplayPropertyOverride,
        Steps,
        DoorApplicationLimitation,
        GlassApplicationLimitation,
        GrilleApplicationLimitation,
        WindowApplicationLimitation,
        WindowQuestionVisibility,
        WrappingQuestionVisibility,
        GrilleQuestionVisibility,
        WindowQuestionDefault,
        WrappingQuestionDefault,
        GrilleQuestionDefault,
        WindowQuestionDefaultGrilleApplication,
        GrilleQuestionDefaultGrilleApplication,
        GrilleVisibility,
        DrawingParameter,
        DetailDrawingAssignment,
        DynamicPricingLookupValue,
        ProductFamily,
        DrawingParametric,
        EntryDoorPricing,
        EntryDoorGlassLocation,
        WindowQuestionValue,
        WrappingQuestionValue,
        GrilleQuestionValue,
        QuestionSetStep,
        ReentryValidation,
        QuestionAnswerDropDown,
        QuestionAnswerDropDownImages,
        QuestionAnswerDropDownDescriptions,
        QuestionAnswerDropDownFullDescriptions,
        LimitationRule,
        LimitationRuleInt,
        LimitationRuleDouble,
        PurchaseOrderComment,
        AttributesRightGrid,
        AttributesWeightGrid,
        AttributesLeftGrid,
        AttributesTopGrid,
        AttributesBottomGrid,
        AttributesCenterGrid,
        PricingCustomRules,
        PricingFrameAddonMatrix,
        PricingGlassLiteAddonMatrix,
        PricingOptionAddon,
        PricingPrebuiltAddon,
        PricingPrebuiltSashAddon,
        PricingSashAddonMatrix,
        DrawingCallouts,
        DrawingQuestionLists,
        DrawingQuestions,
        DrawingTextSubstitutions,
        DrawingWindowNotes,
        ProductQuestionAssignments,
        ProductDropdownAssignments,
        ProductDrawingSettingsAssignments,
        ProductPricingSettingsAssignments,
        UnitQuestionFilters,
        GrilleQuestionFilters,
        SashQuestionFilters,
        FrameQuestionFilters,
        GlassQuestionFilters,
        ScreenQuestionFilters,
        HardwareQuestionFilters,
        MullQuestionFilters,
        WrapQuestionFilters,
        AccessoryQuestionFilters,
        UnitQuestionDefaults,
        GrilleQuestionDefaults,
        SashQuestionDefaults,
        FrameQuestionDefaults,
        GlassQuestionDefaults,
        ScreenQuestionDefaults,
        HardwareQuestionDefaults,
        MullQuestionDefaults,
        WrapQuestionDefaults,
        AccessoryQuestionDefaults,
        BOMSpecificMatCommonRule,
        BOMCutMaterialRule,
        BOMLabourRule,
        BOMLocationRule,
        BOMPartQuantityRule,
        BOMPartTextRule,
        BOMTimeEstimatePartRule,
        BOMTimeEstimateRoutingRule,
        BOMLaborBulkRule,
        BOMTimeEstimateAllocationRule,
        DrawingPresetGrilles,
        BOM,
        BOMFutureUse,
        BOMWorksheets,
        DG_3_D_PARAMETRIC,
        DG_3_D_SET_PARAMETER_VALUE,
        DG_3_D_SET_PARAMETRIC,
        DetailInUse,
        DrawingAttributes,
        DrawingType,
        EntryDoorGroup,
        ImportOptions,
        LineItemAttributes,
        StepSets,
        SummaryDrawingAttributes,
        ValidateQuote,
        // 278, 271, 239: members of another version
        AccessoryPricing,
        AccuratePricing,
        BarPricing,
        ExtensibleMullPricing,
        GlassPricing,
        GrillePricing,
        LinealPricing,
        ScreenPricing,
        SubUnitPricing,
        UnitPrice,
        WindowCalc,
        QuickWindowDetails,
        QuickWindowProperties,
        PMIRulesCabinet,
        PMIRulesCabinetDoor,
        PMIRulesCabinetPanel,
        PMIRulesDrawerAssembly,
        PMIRulesDrawerBox,
        PMIRulesDrawerFronts,
        PMIRulesFaceFrame,
        PMIRulesFinishEnd,
        PMIRulesGlassDoor,
        PMIRulesMFG,
        PMIRulesOpenings,
        PMIRulesShelf,
        PMIRulesToeKick,
        EntryDoorAutoCalcs,
        EntryDoorBuildOut,
        EntryDoorCTLImpact,
        EntryDoorCylinderViewing,
        EntryDoorDeadbolt,
        EntryDoorExtrudedSteel,
        EntryDoorHardware,
        EntryDoorHinge,
        EntryDoorInnerMetal,
        EntryDoorInsultation,
        EntryDoorKick,
        EntryDoorLite,
        EntryDoorMullion,
        EntryDoorPanel,
        EntryDoorSetColor,
        EntryDoorTempGuard,
        EntryDoorThreshold,
        DefaultAnswer,
        DisableAnswerList,
        Drawing,
        DrawingColorFinish,
        GlassBead,
        MainWindowFiltering,
        SubunitFiltering,
        ViewDictionary,
        ViewQuestionAnswer,
        WindowGroupCycle,
        WindowIndividual,
        WindowSetCycle,
        WrappingActivation,
        BOMSetValue,
        BOMSetValueIfBlank,
        BOMSetValueIfBlankOrZero,
        PriceModifier,
        QCTargetCondition,
        ModelRule,
        WindowDrawing = DetailDrawing,
        WindowDrawingParametric = SwitchDrawingParametric,
        WindowDrawingParameters = SetDrawingParameterValue,
        GlassImageLocation = EntryDoorGlassImageLocation,
        WindowQuestionSetting = WindowQASetting,
        Wrap = WrappingQAFilter,
        DetailDrawingDrawingRuleAction = DetailDrawing,
        DetailDrawings = DetailDrawing,
    }
    
    /// <summary>
    /// Null is 0 and is therefore the default. A field that was never assigned reads as Null, not
    /// as Unanswered.
    /// </summary>
    public enum SpecialNFRCConfigurationValues {
        Null,
        Unanswered,
    }
    
    /// <summary>
    /// MullValue is set explicitly to 1, so this enum has no member with value 0. A default or
    /// zero-initialized field of this type holds an unnamed value, and Enum.IsDefined returns false
    /// for it.
    /// </summary>
    public enum SpecialSimpleRuleQuestionTypes {
        MullValue=1,
        IntermediatePage,
    }
    
    public enum StackingTypes {
        NotSet,
        OneWide,
        MatchLowerUnit,
        Custom,
    }
    
    public enum StandardCalculations {
        NotSet,
        FrameWidth,
        FrameHeight,
        GlassWidth,
        GlassHeight,
        ROHeight,
        ROWidth,
        CallWidth,
        CallHeight,
        TotalLites,
        RectangleLites,
        RadiusLites,
        SpokeLites,
        GothicLites,
        SpiderLites,
        MullThickness,
        WindowGroupHeight,
        WindowGroupWidth,
        SubUnitHeight,
        SubUnitWidth,
        SubUnitFace,
        WindowsetWidth,
        WindowsetHeight,
        SumCatalogListPriceMods,
        PriceMod,
        SumCatalogList,
        None,
        // 278, 271, 239: members of another version
        SubWindowsGlassArea,
        SubWindowsGlassFrontArea,
        SubWindowsGlassPerimeter,
        SubWindowsGlassRearArea,
        SubWindowsGlassSquareTotalPerimeter,
        SubWindowsPlenumArea,
        UnitHeight,
        UnitWidth,
        WindowHeight,
        WindowWidth,
        Wrapping_Height,
        Wrapping_Width,
        DesignCallWidth = CallWidth,
        NumberOfGothicLites = GothicLites,
        NumberOfLites = TotalLites,
        NumberOfRadiusLites = RadiusLites,
        NumberOfRectangleLites = RectangleLites,
        NumberOfSpiderLites = SpiderLites,
        NumberOfSpokeLites = SpokeLites,
        Undefined = NotSet,
    }
    
    /// <summary>
    /// Any reference to this type produces an obsolete warning at build time. The members keep
    /// their implicit values 0 to 4.
    /// </summary>
    [System.ObsoleteAttribute("The standard offset drawing rule type is not used.")]
    public enum StandardDrawingOffsetTypes {
        NotSpecified,
        LeftSide,
        RightSide,
        Head,
        Sill,
    }
    
    /// <summary>
    /// None is 0 and is the default.
    /// </summary>
    public enum StandardPKTypes {
        None,
        Full,
        PricingOnly,
        BOMOnly,
        BOMAndPricingOnly,
        Unknown,
    }
    
    /// <summary>
    /// Other is 0, so a default award reads as Other rather than BestFit or BestPrice.
    /// </summary>
    public enum StandardSizeRecommendationAwardTypes {
        Other,
        BestFit,
        BestPrice,
    }
    
    /// <summary>
    /// NotSpecified is 0. Each location's value is its position, with Top at 7.
    /// </summary>
    public enum StandardWindowLocations {
        NotSpecified,
        Standard,
        LeftFlank,
        RightFlank,
        LeftCenter,
        RightCenter,
        Center,
        Top,
        OnlyWindow,
        LeftFrame,
        RightFrame,
        Left,
        Right,
    }
    
    /// <summary>
    /// NotSpecified is 0. Sub-unit types are numbered by position, from Glass at 1 to Insert at 16.
    /// </summary>
    public enum SubUnitTypes {
        NotSpecified,
        Glass,
        Sash,
        Slab,
        WoodPanel,
        Rail,
        Stile,
        StileRailContainer,
        IntermediateRail,
        IntermediateStile,
        ContinuousIntermediateRail,
        StileAndRailDoorSystem,
        GarageDoorSection,
        GarageDoorPanel,
        TipToTipLayer,
        Panel,
        Insert,
    }
    
    public enum TQWinAssessmentTypes {
        None,
        Main,
        Mulled,
    }
    
    /// <summary>
    /// NotSpecified is 0 and is the default template type.
    /// </summary>
    public enum TemplateTypes {
        NotSpecified,
        Series,
        ProductType,
        Shape,
        ProductConfiguration,
        BaseProductType,
        SubUnitType,
        SeriesFamily,
        VariableTypes,
        WallType,
        Frame,
        SubUnit,
        Catalog,
        PRODUCT_CONFIGURATION_MULLED,
        Product,
        ProductComponent,
        ProductConfig,
        ProductTypes,
        SubUnitTemplate,
        Window,
        WindowSet,
        // 278, 271, 239: members of another version
        BasePrice,
        BasePriceType,
        ProductConfigurator,
        StyleType,
        PriceGrid,
        PriceUpgrade,
        ProductLayout,
        GrilleDefinition,
        GrilleIntercept,
        BaseUnit = BaseProductType,
        PriceConfiguration = ProductConfiguration,
        SeriesCode = Series,
        SubunitType = SubUnitType,
        NoTemplate = NotSpecified,
    }
    
    /// <summary>
    /// FrameSize is 0, so an unset tip-to-tip type reads as frame size.
    /// </summary>
    public enum TipToTipTypes {
        FrameSize,
        Masonry,
        RoughOpening,
        BrickMould,
        SashOpening,
        Glass,
        InsideJamb,
        Screen,
        Grille,
        UpperSashOnly,
        LowerSashOnly,
        Custom1,
        Custom2,
        CallSize,
    }
    
    /// <summary>
    /// The list of table translations that a helper call can retrieve a translation from.
    /// </summary>
    [System.ComponentModel.TypeConverterAttribute(typeof(TormeVex.EnumToStringUsingDescription))]
    public enum TranslationTables {
        /// <summary>
        /// Members have implicit values counting up from 0 in the order written. Inserting or
        /// reordering a member shifts the number of every later member. Any stored or exchanged
        /// integer would then map to a different table, so new tables belong at the end.
        /// </summary>
        Answers,
        Dimensions,
        DimensionAnswers,
        GrilleApp,
        GrilleAppAnswer,
        GrilleAppQuestion,
        GrillePattern,
        GrillePatternAnswer,
        GrillePatternQuestion,
        LayoutAnswers,
        LayoutQuestions,
        MullValues,
        QuestionGroups,
        Questions,
        Tree,
        WindowDimensionAnswers,
        WindowDimensions,
        Windows,
        WindowSets,
        WrappingAnswers,
        WrappingQuestionGroups,
        WrappingQuestions,
        MullQuestions,
        MullAnswers,
        Mulls,
        WindowGroupDimensions,
        WindowGroupDimensionAnswers,
        GrilleQuestionGroup,
        GrilleQuestions,
        RoomQuestions,
        RoomAnswers,
        Brands,
        WindowDimensionGroups,
        ConfiguratorSettings,
        WrappingQAGroups,
        Discounts,
        PriceMods,
        StandardPKMessages,
        DetailDrawings,
        RetailProductCategories,
        /// <summary>
        /// The Description text differs from the member name. Anything that reads the
        /// DescriptionAttribute gets "ProductDescriptions", while ToString and Enum.Parse still use
        /// the member name.
        /// </summary>
        [System.ComponentModel.Description("ProductDescriptions")]
        NomenclatureVersionsToWindowSets,
        /// <summary>
        /// As above, the description "LimitationRuleMessages" differs from the member name
        /// RuleActions_Limitations. The name and the description are not interchangeable when
        /// matching text.
        /// </summary>
        [System.ComponentModel.Description("LimitationRuleMessages")]
        RuleActions_Limitations,
        LimitationDimLookupMessage,
        LimitationNonDimLookupMessage,
        LimitationRangeLookupMessage,
        ProductTreeMarketingText,
        AnswersHoverData,
        GrilleAppAnswerHoverData,
        WrappingAnswersHoverData,
        LayoutAnswersHoverData,
        DimensionAnswersHoverData,
        WindowDimensionAnswersHoverData,
        GrilleAppTypeAnswerHoverData,
        GrillePatternAnswerHoverData,
        Templates,
        ProductLists,
        ProductListQuestions,
        ProductListAnswers,
        ProductListTiles,
        DoorModels,
        Steps,
        /// <summary>
        /// Standard size recommendation messages.
        /// </summary>
        StandardSizeRecAwards,
        CallSizeGridHeaders,
        ProductListKeywords,
    }
    
    /// <summary>
    /// UnableToLoadSecurityXML is first, so it has value 0. A default-initialized field of this
    /// type reads as that member, not as False. Code that checks for False will not treat an unset
    /// value as a denial.
    /// </summary>
    public enum UserSecurityAction {
        UnableToLoadSecurityXML,
        True,
        False,
        Validated = True,
        Denied = False,
    }
    
    /// <summary>
    /// Unknown is 0 and is the default context, so it is distinct from New, Edit and NewFromCopy.
    /// </summary>
    public enum WindowGroupContexts {
        Unknown,
        New,
        NewFromCopy,
        Edit,
    }
    
    /// <summary>
    /// Normal is 0 and is the default object type. The template kinds follow in declaration order.
    /// </summary>
    public enum WindowObjectTypes {
        Normal,
        SeriesTemplate,
        ProductTypeTemplate,
        ShapeTemplate,
        ProductConfigurationTemplate,
        BaseProductTypeTemplate,
        SubUnitTemplate,
        // 239's frmWindow: a member of another version
        NormalWindow = Normal,
    }
}
