/*
 * Defines the enumerations shared across the program; a few are bit flags, two carry Description
 * captions, and many give one value several names. An unnumbered member takes the previous
 * member's value plus one, even when that previous member is an alias. Values therefore depend on
 * declaration order: inserting or moving a member renumbers every unnumbered member after it,
 * while explicitly numbered members and aliases keep their values.
 */
using System.ComponentModel;

namespace TormeVex
{
    /// <summary>
    /// Manual and Automatic are unnumbered, so they take 2 and 3 after
    /// LineItemManagedAccessoryInformation = 1.
    /// </summary>
    public enum AccessoryManagementType
    {
        AccessoryManagement = 0,
        LineItemManagedAccessoryInformation = 1,
        Manual,
        Automatic,
    }

    /// <summary>
    /// Default, Responsive and FIXED continue after ActiveReportsNine = 1 as 2, 3 and 4;
    /// IActiveReport exposes this type as its LayoutType.
    /// </summary>
    public enum ActiveReportLayoutType
    {
        ActiveReportsTwo = 0,

        ActiveReportsNine = 1,
        Default,
        Responsive,
        FIXED,
    }

    /// <summary>
    /// Every member is numbered, 0 through 5, so reordering the lines leaves the values unchanged.
    /// </summary>
    public enum AdditionalDisplayRows
    {
        None = 0,
        TieredPricingMessages = 1,
        PromoCustomerListPrice = 2,
        PromoCustomerListPriceExtended = 3,
        PromoCustomerPrice = 4,
        PromoCustomerPriceExtended = 5
    }
    
    /// <summary>
    /// No member is numbered, so Never is 0 and is also the value of any field that was never
    /// assigned.
    /// </summary>
    public enum AllowVendorIndependentPricingChanges
    {
        Never,
        OrderedVendorQuotesOnly,
        Always,
        AllowPricingChangesAndDeepQuoteCloning
    }
    
    /// <summary>
    /// Unanswered and UserInterface name members declared further down, which C# permits. They take
    /// those members' values, 3 and 0, and because User = 0 is numbered explicitly they shift
    /// nothing after them.
    /// </summary>
    public enum AnsweredBy
    {
        // The aliases first: Mono prints an aliased value by its place among the members (UnAnswered and UserInterface, as before GP1's).
        Unanswered = UnAnswered,
        UserInterface = User,
        User = 0,
        Code = 1,
        Initialization = 2,
        UnAnswered = 3,
        Preferences = 4,
        GlobalChanges = 5,
        Standard = 6,
        /// <summary>
        /// Default is unnumbered, so it takes 7 after Standard = 6, and each later member counts up
        /// by one: TQCustomerWithSalesMan ends at 91, ProjectOverride at 92 and NoOne at 93.
        /// Inserting a member anywhere in this run shifts every value below it.
        /// </summary>
        Default,
        ConfigPreferences,
        Initial,
        None,
        Developer,
        Database,
        Rule,
        Application,
        AppropriateFinish,
        AutoFill,
        Automated,
        BackEnd,
        CalculationPass,
        Customer,
        Dealer,
        DEFAULT_CONFIG,
        Default_ForPlan,
        DefaultAssignment,
        DefaultValue,
        Dynamic,
        eCustomer,
        eSystemDefault,
        Factory,
        Filter,
        Filtering,
        HumanAnswer,
        Imported,
        InferredDefault,
        Milenix,
        NA,
        NOBODY,
        NotAnswered,
        NULL,
        Parametric,
        PK,
        Preferred,
        ProgramAutomaticAutoPriceBook,
        ProgramLogic,
        PSW_Logic,
        QATranslation,
        QuoteEngine,
        Rule_Default,
        RuleEngine,
        Rules_Engine,
        SetByBackend,
        SoftwareAutoAnswered,
        System,
        Template,
        Translation,
        User_Without_Rule,
        UserAnswered,
        UserInput,
        VSASystem,
        Engine,
        Generated_Value,
        Pattern,
        PatternCode,
        Program,
        SystemDefault,
        Alignment,
        ApplicationLogic,
        Auto,
        ByPattern,
        Default_Value,
        EnumValue,
        FormulaCalculated,
        Frontend,
        Internal,
        PatternLibrary,
        PatternSolver,
        PreviousCADValue,
        ProgramCalculated,
        Standards,
        UserAnswer,
        ValidateSpecifyPattern,
        wpDefaultValue,
        FLOW,
        ABY_BOTH_STACK_W_FIRST,
        GUI,
        API,
        ASSESSMENT_DUMMY,
        Conversion,
        PPConfigurator_APIInvokation,
        SystemCommonLogic,
        TQCustomerWithSalesMan,
        // GP1 of WeltaRia.GrillePattern.CS
        ProjectOverride,
        NoOne,
    }

    /// <summary>
    /// No member is numbered, so Other is 0 and EMU is 7.
    /// </summary>
    public enum ApplicationTypes
    {
        Other,
        Braberen,
        Calnovio,
        Trackpoint,
        ServerProcessing,
        PKTools,
        CreateNewPK,
		EMU
    }

    /// <summary>
    /// The e-prefixed members are unnumbered and continue from Trackpoint = 6, so eFENMEROArchive
    /// is 7 and eSubProductStructures is 13.
    /// </summary>
    public enum ArchiveLogViewSource
    {
        Braberen = 0,
        Archive = 1,  //this is a database query that does NOT use the Paradigm
        ArchiveBraberen = 2,
        ArchiveCalnovio = 3,
        ArchiveTrackpoint = 4,
        Calnovio = 5,
        Trackpoint = 6,
        eFENMEROArchive,
        eArchiveQuote,
        eArchiveScans,
        eArchiveProductStructure,
        eActiveQuote,
        eActiveScans,
        eSubProductStructures,
    }
    public enum ArchiveRecordCountSource
    {
        Archive = 0,
        Restore = 1
    }

    public enum AssessmentFormFinishStatus
    {
        NoChanges = 0,
        HasChanges = 1,
        SaveRequested = 2
    }
    /// <summary>
    /// NoSpecialColumns is a second name for 0; an unnumbered member added after it would take 1,
    /// the same value as Dimensions.
    /// </summary>
    public enum AssessmentTQSpecialColumnType
    {
        None = 0,
        Dimensions = 1,
        NoSpecialColumns = None,
    }

    /// <summary>
    /// Unset is 13, not 0, so a field that was never assigned reads as WindowsetID.
    /// </summary>
    public enum AttributeDataType
    {
        WindowsetID = 0,
        WindowsetName = 1,
        WindowGroupDimension = 2,
        WindowsetDimension = 3,
        WindowsetLayoutQuestion = 4,
        WindowDimension = 5,
        WindowQuestion = 6,
        WindowGrilleApp = 7,
        WindowGrillePattern = 8,
        GlassQuestion = 9,
        SubunitDimension = 10,
        SubunitQuestion = 11,
        WrapQuestion = 12,
        Unset = 13
    }

    /// <summary>
    /// MetricAndImperial is -1, so the default value 0 means MetricOnly.
    /// </summary>
    public enum AvailableMeasurementTypes
    {
        MetricAndImperial = -1,
        MetricOnly = 0,
        ImperialOnly = 1
    }

    public enum BOMExceptionType
    {
        None = 0,
        AssemblyStructure = 1,
        PartStructure = 2,
        PartCode = 3,
        PartValue = 4,
        AssemblyInstruction = 5,
        PartInstruction = 6,
        Other = 7,
        MissingBOM = 8,
    }
    
    /// <summary>
    /// Cutstock and ManufacturingBill are unnumbered, so they take 51 and 52 after PurchasedParts =
    /// 50.
    /// </summary>
    public enum BomAssemblyTypes
    {
        None = 0,
        Frame = 1,
        Glass = 2,
        Screen = 3,
        GlazingBead = 4,
        Sash = 5,
        Components = 6,
        Window = 7,
        WrappedUnit = 8,
        Frame1 = 9,
        Frame2 = 10,
        Frame3 = 11,
        Frame4 = 12,
        Glass1 = 13,
        Glass2 = 14,
        Glass3 = 15,
        Glass4 = 16,
        Screen1 = 17,
        Screen2 = 18,
        Screen3 = 19,
        Screen4 = 20,
        Sash1 = 21,
        Sash2 = 22,
        Sash3 = 23,
        Sash4 = 24,
        GlazingBead1 = 25,
        GlazingBead2 = 26,
        GlazingBead3 = 27,
        GlazingBead4 = 28,
        SashStop = 29,
        SashStop1 = 30,
        SashStop2 = 31,
        SashStop3 = 32,
        SashStop4 = 33,
        ExteriorGrilles = 34,
        InteriorGrilles = 35,
        InternalGrilles = 36,
        WindowGroup = 37,
        Integration = 38,
        GlassPane = 39,
        Panel = 40,
        Panel1 = 41,
        Panel2 = 42,
        Panel3 = 43,
        Panel4 = 44,
        Sidelite = 45,
        Sidelite1 = 46,
        Sidelite2 = 47,
        Sidelite3 = 48,
        Sidelite4 = 49,
        PurchasedParts = 50,
        Cutstock,
        ManufacturingBill
    }
    
    public enum CLSNameValueSQLToAccessTables
    {
        BuildingTypeCodes = 0,
        DeliveryTypeCodes = 1,
        FundingTypeCodes = 2,
        NewFloorAreaCodes = 3,
        ProjectTypeCodes = 4,
        StructureHeightCodes = 5
    }

    public enum CatalogVersionActionType
    {
        None = 0,
        Create = 1,
        Edit = 2,
        Delete = 3
    }

    public enum CatalogVersionFilterRulesSearchType { Clients = 0, ClientGrouping = 1 };

    /// <summary>
    /// Each member's Description holds its readable column caption. Code that reads
    /// DescriptionAttribute through reflection gets that text, while ToString still returns the
    /// member name, such as QuoteName.
    /// </summary>
    public enum BraberenProjectGridFields
    {
        [Description("Quote Name")]
        QuoteName = 0,
        [Description("Project Name")]
        ProjectName = 1,
        [Description("Contact Name")]
        ContactName = 2,
        [Description("Quote Number")]
        QuoteNumber = 3,
        [Description("Creation Date")]
        CreationDate = 4,
        [Description("PO Number")]
        PONumber = 5,
        [Description("Quote Status")]
        QuoteStatus = 6,
        [Description("Last Modified")]
        LastModified = 7,
        [Description("Client Name")]
        ClientName = 8,
        [Description("Client Number")]
        ClientNumber = 9
    }

    /// <summary>
    /// The TypeConverter attribute routes TypeDescriptor-based conversions of this type through
    /// EnumToStringUsingDescription instead of the default enum converter.
    /// </summary>
    [TypeConverter(typeof(EnumToStringUsingDescription))]
    public enum BraberenViewTypes
    {
        [Description("Project Grid")]
        ProjectGrid = 0
    }

    public enum ChangeActionBy
    {
        Edit = 0,
        Import = 1,
        SystemUpdate = 2
    }

    public enum ChargePriceType
    {
        flat = 0,
        pct = 1,
    }

    /// <summary>
    /// ActiveInactive, ActiveOnly and InactiveOnly take 4, 5 and 6, distinct from Active = 1 and
    /// Inactive = 2, while eNone is a second name for All = 0.
    /// </summary>
    public enum ClientFilter
    {
        All = 0,
        Active = 1,
        Inactive = 2,
        NonDeleted = 3,
        ActiveInactive,
        ActiveOnly,
        InactiveOnly,
        eNone = All,
    }

    /// <summary>
    /// Each primary member owns one bit, so actions combine with |; for example, RenamedGroup |
    /// AddedStore is 16 | 4 = 20, and the trailing members reuse those bits. None is bit 11 (2048),
    /// not 0, so a value with no bits set has no name, and HasFlag(None) tests that bit rather than
    /// emptiness.
    /// </summary>
    [System.Flags]
    public enum ClientGroupingChangeActionType
    {
        DeletedGroup = 1 << 0, // 1
        AddedBackGroup = 1 << 1, // 2
        AddedStore = 1 << 2, // 4
        DeletedStore = 1 << 3, // 8
        RenamedGroup = 1 << 4, // 16
        CreatedNewGroup = 1 << 5, // 32
        ChangedGroupVersion = 1 << 6, // 64
        ChangedGroupType = 1 << 7, // 128
        ChangedExcludeFromVendor = 1 << 8, // 256
        AddedHierarchyNode = 1 << 9, // 512
        DeletedHierarchyNode = 1 << 10, // 1024
        None = 1 << 11, // 2048
        ClientGroupImportLog = 1 << 12, // 4096
        GroupNameUpdated = RenamedGroup,
        GroupTypeUpdated = ChangedGroupType,
        ExcludeFromVendorExportChanged = ChangedExcludeFromVendor,
        GroupRestoredForm = AddedBackGroup,
        GroupDeleted = DeletedGroup,
        ChildGroupCreated = AddedHierarchyNode,
        ChildGroupRemoved = DeletedHierarchyNode,
        StoreAdded = AddedStore,
        StoreRemoved = DeletedStore,
        VersionChanged = ChangedGroupVersion,
    }

    public enum ClientNoteDefaultingAction
    {
        Overwrite = 0,
        Prepend = 1,
        Append = 2
    }
    /// <summary>
    /// Loss and Win are unnumbered and take 2 and 3.
    /// </summary>
    public enum ClientNoteTypes
    {
        Normal = 0,
        Warning = 1,
        Loss,
        Win,
    }

    public enum ClientTaxCodeGroups
    {
        Tax1 = 0,
        Tax2 = 1
    }
    public enum ClientTaxCodeLocations
    {
        Braberen = 0,
        Braberen2 = 1
    }

    /// <summary>
    /// SharpZipLib and EnabledButNotUsed take 4 and 5 after None = 3, so a zero value means
    /// Compress, not None.
    /// </summary>
    public enum CompressionTypes//Currently, Compress shouldn't be used, since it creates a 128 char dump for small files
    {
        Compress = 0,
        Zip = 1,
        StreamingGzip = 2,
        None = 3,
        SharpZipLib,
        EnabledButNotUsed,
    }



    /// <summary>
    /// The unnumbered members run from Configured = 5 to Draft = 11. The lowercase none is a second
    /// name for None = 0, so either spelling, parsed case-insensitively, yields 0.
    /// </summary>
    public enum ConfigurationStatus
    {
        None = 0,
        NeedCAD = 1,
        NeedMaterial = 2,
        Complete = 3,
        Incomplete = 4,
        Configured,
        NotSet,
        NotStarted,
        NotConfigured,
        Unconfigured,
        InProgress,
        Draft,
        none = None,
    }

    /// <summary>
    /// Only Primary and Secondary are numbered; the rest count on from 2, putting WindowAndDoor at
    /// 9 and SunRoom at 11, which are the values the trailing aliases take.
    /// </summary>
    public enum ConfiguratorClasses
    {
        Primary = 0,
        Secondary = 1,
        Auto,
        GlobalConfigurator,
        PrototypePK,
        Standard,
        Undefined,
        UnitConfigurator,
        Unspecified,
        WindowAndDoor,
        WindowOrDoor,
        SunRoom,
        SingleWindow,
        Stairs,
        // Other versions' names of the window and door and the sun room classes (the PK test harness stamps its lines ccWindow and checks WindowAndDoor).
        Sunroom = SunRoom,
        ccWindow = WindowAndDoor,
        ccSunRoom = SunRoom,
    }
    
    public enum ConfiguratorPreferenceType
    {
        None = 0,
        User = 1,
        Customer = 2,
        Client = 3
    }


    /// <summary>
    /// The numbered members skip 2, 5 and 17, so those values have no name; from UnIdentifiedUnit
    /// on, the unnumbered members count up from 21 after ChargeLine = 20.
    /// </summary>
    public enum ConfiguratorTypes
    {
        ErrorCode = -1,
        WindowAndDoor = 0,
        NonConfigPart = 1,
        CustomLineItem = 3,
        NoConfigurator = 4,
        Die = 6,
        NonConfigPartCustom = 7,
        Catalog = 8,
        NCPCatalog = 9,
        CancellationFee = 10,
        ManualLineType = 11,
        ValueAdd = 12,
        Part = 13,
        ServiceOrder = 14,
        CustomImport = 15,
        ManualLineForContractor = 16,
        ReadOnly = 18,
        ProductConfigurator360 = 19,
        ChargeLine = 20,
        UnIdentifiedUnit,
        PK,
        MainPriceKit,
        UnitConfigurator,
        Unit,
        WebToPrint,
        Unitary,
        AlternatesXrefProduct,
        ApolloStair,
        Braberen,
        BraberenWindow,
        Brivatia,
        ClientsPartKatalog,
        Custom,
        DecorationLegacy,
        DoorOrWindow,
        Exception,
        GlobalChanges,
        OldParadigmMultipleValueAddConfigurator,
        OldParadigmPKConfigurator,
        OldParadigmPreFinishConfigurator,
        QFab,
        Resource,
        SIGN,
        Slidelite,
        Unknown,
        WindowSet,
        ZalranoAres,
        ZalranoEntryDoor,
        ZalranoKitchenDoor,
        ZalranoPatioDoor,
        ZalranoShowroom,
        ZalranoWindowAndDoor,
        ZalranoWindowDealerQuote,
        StockUnitMaster,
        LineItemMaster,
        Install,
        Discount,
        Note,
        Comment,
        LinearFootageUnit,
        None,
        Configurable_WIP,
        ModelDefined,
        CatalogConfigurator,
        Electrical,
        DesignPak,
        ManufacturedPart,
        TableTopChassis,
        NotSet,
        Standard,
        NewLoad,
        ConfigureExisting,
        SeldaVex,
        Wood,
        // The revised shipping's shipment editor loads sash orders one by one, as windows; Default is its starting value.
        Sash,
        Default,
        DEC,
        TouchQuoteForWindowsConfigurator,
        Izon_IC,
        // The scheduler's components search selects it.
        ShippedXP,
        WinDoor = WindowAndDoor,
        Window = WindowAndDoor,
        // In this order, with CSharp below, Mono still prints WindowAndDoor and ServiceOrder for their values (GarvaFen compares the names).
        Services = ServiceOrder,
        Genesis2ConfigPaneWindowAndDoor = WindowAndDoor,
        // The administrative UI's client form reads the quoting preferences from the main (window and door) configurator.
        Quoting = WindowAndDoor,
        // The inventory manager's internal requisition quote makes its lines of this type.
        CSharp = 82,
    }

    public enum ContactShippingRequiredField
    {
        FirstNameAndLastName,
        Address1,
        City,
        State,
        Zip,
        Phone,
    }

    public enum ControlStateEnum
    {
        VisibleAndEnabled,
        NotVisible,
        VisibleAndDisabled,
        // The contacts control's name of the same state.
        VisibleDisabled = VisibleAndDisabled
    }

    public enum CreditCardTypes
    {
        None = 0,
        AmericanExpress = 1,
        Discover = 2,
        Mastercard = 3,
        Visa = 4,
        Other = 5,
    }

    public enum CreditMemoStatus
    {
        None = 0,
        Issued = 1,
    }

    /// <summary>
    /// USDollar and CanadianDollar are separate values, 2 and 3, not aliases of USD and CDN, so
    /// USDollar == USD is false.
    /// </summary>
    public enum CurrencyCodeTypes
    {
        USD = 0,
        CDN = 1,
        USDollar,
        CanadianDollar,
    }

    /// <summary>
    /// Members are single bits combined with |; for example, ConfiguratorWorkingPath | UserBrands
    /// is 4 | 8 = 12. All is -1 and therefore also includes bits that no member names.
    /// </summary>
    [System.Flags]
    public enum CurrentConfiguratorVersionData
    {
        None = 0,
        LatestConfiguratorVersion = 1,
        LatestPKVersion = 2,
        ConfiguratorWorkingPath = 4,
        UserBrands = 8,
        LatestPKVersionForBrandList = 16,
        All = ~0, //~0 is complement of 0 (all bits set)
        // The remote SQL data access's names of the flags above (unnumbered they were 0 to 3, so its configurator version was never asked for).
        ConfiguratorVersion = LatestConfiguratorVersion,
        PKVersion = LatestPKVersion,
        BrandFilteredPKVersion = LatestPKVersionForBrandList,
        WorkingPath = ConfiguratorWorkingPath,
    }

    /// <summary>
    /// Standard is 0, and HasFlag(Standard) is true for every value, so only IgnoreProfiles can be
    /// tested as a bit.
    /// </summary>
    [System.Flags]
    public enum CustomerPricingOptions
    {
        Standard = 0x0000,
        /// <summary>
        /// When this bit is turned on, customer profiles will not be applied when item prices are configured.
        /// </summary>
        IgnoreProfiles = 0x0001
    }

    public enum DashboardReportTypes
    {
        None = 0,
        SSRS = 1
    }

    /// <summary>
    /// The six providers take 0 to 5 in order, and every later member is a second name for one of
    /// them, so names that differ only in case, such as SQLite and Sqlite, share a value.
    /// </summary>
    public enum DataProviderType
    {
        OleDb,
        SQLite,
        SQLCE,
        SqlServer,
        ODBC,
        MySQL,
        Microsoft = OleDb,
        Sqlite = SQLite,
        // WeltaRia.Data's data access names of the same providers.
        MSAccess = OleDb,
        MDB = OleDb,
        OLEDB = OleDb,
        SqLite = SQLite,
        SQLiteServer = SQLite,
        SqlCe = SQLCE,
        SqlServerCe = SQLCE,
        SqlServerCE = SQLCE,
        MSSQL = SqlServer,
        MsSqlServer = SqlServer,
        MySql = MySQL,
        MSSQLServer = SqlServer,
    }

    public enum DealerClientType
    {
        NotSpecified = 0,
        Builder = 1,
        PropertyOwner = 2,
    }

    /// <summary>
    /// A value holding both Builder and PropertyOwner is 3, which does not equal All, since All is
    /// -1.
    /// </summary>
    [System.Flags]
    public enum DealerClientTypeFlags
    {
        None = 0,
        Builder = 1,
        PropertyOwner = 2,
        All = ~0
    }
    
    /// <summary>
    /// The numbering starts at 1, so 0 has no name; ExtendedPricing continues from MD5Hash = 4 as
    /// 5, and AppliedPromotions ends at 14.
    /// </summary>
    public enum DeferredConversion
    {
        LineItemsIdentity = 1,
        LineItemPriceMods = 2,
        LineItemCustomerPriceMods = 3,
        MD5Hash = 4,
        ExtendedPricing,
        CustomerIntegration,
        LineItemIDInt,
        LineItems,
        ConvertLineItemIntToGuid,
        ConvertPriceModsToGuids,
        ConvertCustomerPriceModsToGuids,
        DiscountAmount,
        MarginAmount,
        AppliedPromotions,
    }

    public enum DelayedReleaseStatus
    {
        ImmediateRelease = 0, //All pricing and fees immediately calculated after configurator finishes
        PendingRelease = 1, //Placeholder pricing calculated, full pricing withheld until some other stimulus forces it to complete (like opening quote)
        ReadyForRelease = 2  //Acts just like ImmediateRelease, but marks release status so it can be included in processes like PriceAdvanceLines
    }
    
    /// <summary>
    /// The numbering starts at 1, so an unassigned field holds 0, which is neither Percent nor
    /// Amount.
    /// </summary>
    public enum DiscountAmountTypes { Percent = 1, Amount = 2 };
    
    public enum DiscountCodesContext
    {
        DiscountCodes,
        CustomerListPriceCodes,
        CompanyDiscounts,
        Quoting,
        Retail,
        Standard,
        CustomerList,
        DiscountCode,
        DiscountCodesAndPriceMatrixCodes,
        // The user management's names of the discount and customer list price codes.
        Normal = DiscountCodes,
        MAS = CustomerListPriceCodes,
    }
    
    /// <summary>
    /// None is 1, not 0, so an unassigned field does not read as None.
    /// </summary>
    public enum DiscountTypes { None = 1, Days = 2, Date = 3, EOM = 4 };


    /// <summary>
    /// Numbered like DiscountTypes, with None at 1 and EOM at 4, so the two types match value for
    /// value.
    /// </summary>
    public enum DueTypes { None = 1, NetDays = 2, DueDate = 3, EOM = 4 };


    /// <summary>
    /// Numbered 0 to 6 in sequence, unlike EmailAddressOptionsFlags, where each option is a bit:
    /// ContactBilling is 4 here but 8 there, so a value cannot be cast from one type to the other.
    /// </summary>
    public enum EmailAddressOptions
    {
        NotSet = 0,
        ClientBilling = 1,
        ClientShipping = 2,
        User = 3,
        ContactBilling = 4,
        ContactShipping = 5,
        ShippingAddress,
    }

    [System.Flags]
    public enum EmailAddressOptionsFlags
    {
        NotSet = 0,
        ClientBilling = 1 << 0, //1
        ClientShipping = 1 << 1, //2
        User = 1 << 2, //4
        ContactBilling = 1 << 3, //8
        ContactShipping = 1 << 4, //16
        All = ~0
    }
    
    public enum EmailMessageType
    {
        OnOrder,
        OnCertify,
        OnCertifyAndOrder
    }
    
    /// <summary>
    /// No member is numbered, so High is 0, Low 1 and Normal 2; numeric order is not priority
    /// order, and NORMAL and Medium are also 2.
    /// </summary>
    public enum EmailPriority
    {
        High,
        Low,
        Normal,
        // The remote SQL data access's report e-mails queue NORMAL where its older form queues Normal: one priority.
        NORMAL = Normal,
        Medium = Normal,
    }

    /// <summary>
    /// Backed by byte, so every value must fit in 0 to 255; PKConformanceRulesAuto is a second name
    /// for PKDatabase, 3.
    /// </summary>
    public enum EmailQueueNonQuoteReportTypes : byte
    {
        NotSpecified,
        UnitTest,
        PKTestBed,
        PKDatabase,
        PKConformanceRulesAuto = PKDatabase
    }
    
    public enum EmailSourceType
    {
        FromMessagingServiceOrderByEmail,
        FromMessagingServiceUserEmail
    }
    
    /// <summary>
    /// These are five distinct values, 0 to 4; EncryptionEnabled and EncryptionDisabled are not
    /// aliases of Enabled and Disabled.
    /// </summary>
    public enum EncryptionStatuses { Enabled, Disabled, EncryptionEnabled, Auto, EncryptionDisabled };

    public enum ErrorTypes
    {
        Error, Warning, Information, Other
    }

    /// <summary>
    /// The two unnumbered members take 3 and 4 after FalseToTrue = 2.
    /// </summary>
    public enum ExcludeFromVendorExportChangedType
    {
        NoChange = 0,
        TrueToFalse = 1,
        FalseToTrue = 2,
        IsFlaggedForExcludeFromVendorExport,
        IsRemovedFromExcludeFromVendorExport,
    }

    public enum ExternalAppLaunchParameter
    {
        None,
        QuoteNumber,
        QuoteIntegrationID,
        UserID,
        ClientIntegrationID,
        ClientShipToIntegrationID,
        LineItemID,
        LineItemSequenceNumber
    }

    /// <summary>
    /// No member is numbered, so each value is one less than the number in its name:
    /// ExtraDataField1 is 0 and ExtraDataField25 is 24.
    /// </summary>
    public enum ExtraDataField
    {
        ExtraDataField1,
        ExtraDataField2,
        ExtraDataField3,
        ExtraDataField4,
        ExtraDataField5,
        ExtraDataField6,
        ExtraDataField7,
        ExtraDataField8,
        ExtraDataField9,
        ExtraDataField10,
        ExtraDataField11,
        ExtraDataField12,
        ExtraDataField13,
        ExtraDataField14,
        ExtraDataField15,
        ExtraDataField16,
        ExtraDataField17,
        ExtraDataField18,
        ExtraDataField19,
        ExtraDataField20,
        ExtraDataField21,
        ExtraDataField22,
        ExtraDataField23,
        ExtraDataField24,
        ExtraDataField25
    }

    /// <summary>
    /// NONE is 0, so an unassigned field reads as NONE.
    /// </summary>
    public enum FOB { NONE = 0, FACT = 1, DEST = 2 };

    /// <summary>
    /// The ten actions take 0 to 9, and the trailing members are second names, so UpdateFavorite
    /// equals OverwriteFavorite, which is 4.
    /// </summary>
    public enum FavoriteActions
    {
        MyFavorite,
        AddNewFavorite,
        EditFavorite,
        SaveAsFavorite,
        OverwriteFavorite,
        CopyFavorite,
        DeleteFavorite,
        Delete,
        Add,
        Update,
        // The favorites window's names of the same actions.
        MyFavorites = MyFavorite,
        AddFavorite = AddNewFavorite,
        SaveFavorite = SaveAsFavorite,
        UpdateFavorite = OverwriteFavorite,
    }

    /// <summary>
    /// Invoice and PurchaseOrders are second names for 1 and 2.
    /// </summary>
    public enum FaxDataParentIDTypes { Quotes = 0, MPInvoice = 1, MPPO = 2, Invoice = MPInvoice, PurchaseOrders = MPPO };

    public enum FaxDataSources { Braberen = 0, Calnovio = 1, AutoGenerated };

    /// <summary>
    /// Unknown follows Text = 2 and takes 3.
    /// </summary>
    public enum FaxDataTypes
    {
        PDF = 0, //Latest Version
        TIFF = 1, //Old Version
        Text = 2, //Latest Version, ASCII Print
        Unknown,
    };

    public enum FaxEmailMethods { Fax = 0, Email = 1, Print = 2, EDI = 3, HTML_Email = 4, IntegrationAssembly = 5 };

    public enum FaxNumberForFaxFormType
    {
        Client,
        Shipping,
        User,
        Configuration,
        ShippingContact,
        ShippingAddressContact,
        ShippingAddress,
    }

    /// <summary>
    /// Pending is 0, so an unassigned status reads as Pending.
    /// </summary>
    public enum FaxStatuses
    {
        Pending = 0,
        Sent = 1,
        Error = 2
    }

    public enum FrameMeasurementType
    {
        Width,
        Height,
        WindowWidth = Width,
    }

    public enum GeneralYesNoChanges
    {
        NoChange,
        Yes,
        No
    }
    
    /// <summary>
    /// Success is a second name for Successful, 16. The unnumbered members from ERROR continue
    /// after ProductChangeFailed = 22, so ERROR is 23 and NoConfigurationAttempted is 27.
    /// </summary>
    public enum GlobalChangeResult
    {
        None = 0,
        NoAvailableQuestions = 1,
        AnswerNotAvailable = 2,
        QuestionInvisible = 3,
        AnswerInvisible = 4,
        HardLimitationTriggered = 5,
        DisallowedByQuestionChangeLogic = 6,
        UnexpectedErrorWhenApplyingGlobalChange = 7,
        InvalidGrilleType = 8,
        InvalidGrillePattern = 9,
        GrilleTypeQuestionCannotBeAppliedWithNoGrille = 10,
        GrillePatternCannotBeAppliedWithNoGrille = 11,
        GrillePatternQuestionCannotBeAppliedWithNoGrillePattern = 12,
        UnexpectedErrorInGlobalChanges = 13,
        NewlyUnansweredQuestion = 14,
        GlobalChangesNotSupportedForQuestion = 15,
        Successful = 16,
        QuestionWasLocked = 17,
        ProductDoesNotSupportNomenclature = 18,
        SearchOptionNotAvailable = 19,
        NoSearchResults = 20,
        Canceled = 21,
        ProductChangeFailed = 22,
        ERROR,
        NoProductMatchesFoundMatchingChanges,
        QuestionAnswerNotReflectedOnAllProducts,
        TRIED_AND_PASSED_BUT_WAS_NOT_USED,
        NoConfigurationAttempted,
        Success = Successful,
    };
    
    /// <summary>
    /// Numbered 0 to 3, so None is the value of an unassigned field.
    /// </summary>
    public enum HeldItemDeliveryMethods
    {
        None = 0,
        Appointment = 1,
        Delivered = 2,
        InstalledOnDate = 3,
    }
    
    public enum HeldItemStatuses
    {
        None = 0,
        Scheduled = 1,
        Delivered = 2,
    }
    
}
