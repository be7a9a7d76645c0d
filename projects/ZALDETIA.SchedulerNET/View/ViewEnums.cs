/*
 * Defines the enumerations the view layer uses to describe views, their fields and data sources,
 * schedule columns, row flags and filters. Most members have explicit values. Where a later member
 * has no value, it takes the previous value plus one, so inserting a member into such a run
 * renumbers every implicit member after it. Only ViewProcessingContexts is a bit-flag set; the
 * other types hold one member at a time. An unassigned field of any of these types reads as its
 * zero member, which for ViewTypes, ViewFieldType and ViewFieldDBTable is not their None member.
 */
using System;

namespace ZALDETIA.View
{
    /// <summary>
    /// NotStarted, Schedule and Complete are 0, 1 and 2, and the trailing comma after Complete adds
    /// no member.
    /// </summary>
    public enum ListViewPagingStatus
    {
        NotStarted = 0,
        Schedule = 1,
        Complete = 2,
    }

    public enum PurchasedPartViewFieldType
    {
        Status = 0,
        ActualReceivedDate = 1,
        PurchaseOrderNumber = 2,
        ExpectedReceiveDate = 3,
        Quantity = 4,
        ReceivedQuantity = 5,
        PartNumber = 6,
        PartDescription = 7,
        /// <summary>
        /// YesNo and the members after it carry no explicit value and continue from PartDescription
        /// = 7, so YesNo is 8, ExpediteDate 9, Dollar 10 and ProductionDays 11.
        /// </summary>
        YesNo,
        ExpediteDate,
        Dollar,
        ProductionDays
    }

    /// <summary>
    /// Members 8 to 18 mirror earlier members with an Unrelated prefix, but no single offset links
    /// every pair. StartDate through BatchNumber add 9 (StartDate 2 to UnrelatedStartDate 11),
    /// while Status, Bin and Cart add 8 (Bin 9 to UnrelatedBin 17).
    /// </summary>
    public enum SchedulerFieldType
    {
        Status = 0,
        Sequence = 1,
        StartDate = 2,
        PaperWorkDate = 3,
        MachineDate = 4,
        LabelDate = 5,
        BatchOrder = 6,
        BatchNumber = 7,
        UnrelatedScheduleStatus = 8,
        Bin = 9,
        Cart = 10,
        UnrelatedStartDate = 11,
        UnrelatedPaperWorkDate = 12,
        UnrelatedMachineDate = 13,
        UnrelatedLabelDate = 14,
        UnrelatedBatchOrder = 15,
        /// <summary>
        /// The lower-case n differs from BatchNumber. Enum.Parse is case-sensitive by default, so
        /// the text UnrelatedBatchNumber does not parse to this member without ignoreCase.
        /// </summary>
        UnrelatedBatchnumber = 16,
        UnrelatedBin = 17,
        UnrelatedCart = 18,
        /// <summary>
        /// From ShopDate on the values are implicit: ShopDate is 19, LastScheduleDate 20, and so on
        /// up to BalanceHours at 34.
        /// </summary>
        ShopDate,
        LastScheduleDate,
        LastScheduleShopDate,
        LastScheduleStartDate,
        LastScheduleStartDateAndTime,
        LastScheduleCompletionDateAndTime,
        ConstraintDateColumn,
        Priority,
        SchedulingPriority,
        SchedulingAssignedDateColumn,
        QuantityOrdered,
        QuantityComplete,
        QuantityPacked,
        QuantityInventoried,
        EstimatedHours,
        BalanceHours
    }

    /// <summary>
    /// Each name is a SystemViewTable member, an underscore and a column, grouped by that table.
    /// Values are explicit and run from 0 to 109 with no gaps. Changing an existing number changes
    /// which member any saved integer casts back to.
    /// </summary>
    public enum SystemViewColumn
    {
        Assemblies_AssemblyID = 0,
        Assemblies_ParentAssemblyID = 1,
        Assemblies_DrawingReferenceID = 2,
        Assemblies_LineItemID = 3,
        Assemblies_Type = 4,
        Assemblies_WindowID = 5,
        AssembliesToMasterSchedules_AssemblyInstanceID = 6,
        AssembliesToMasterSchedules_BatchID = 7,
        AssembliesToMasterSchedules_LabelDate = 8,
        AssembliesToMasterSchedules_LastUpdated = 9,
        AssembliesToMasterSchedules_MachineDate = 10,
        AssembliesToMasterSchedules_MasterScheduleID = 11,
        AssembliesToMasterSchedules_PaperworkDate = 12,
        AssembliesToMasterSchedules_StartDate = 13,
        AssembliesToMasterSchedules_StartDateAutoOverRide = 14,
        AssembliesToMasterSchedules_StartShift = 15,
        AssembliesToMasterSchedules_Status = 16,
        AssemblyInstances_AssemblyID = 17,
        AssemblyInstances_AssemblyInstanceID = 18,
        AssemblyInstances_InstanceNumber = 19,
        AssemblyInstances_OriginalAssemblyInstanceID = 20,
        AssemblyInstances_Reject = 21,
        AssemblyInstances_Rework = 22,
        AssemblyInstances_ReworkComment = 23,
        AssemblyInstances_ReworkReasonCode = 24,
        AssemblyInstances_Rush = 25,
        AssemblyInstances_WarehouseLocation = 26,
        AssemblyInstances_WorkOrderID = 27,
        BackOrders_BackOrderID = 28,
        Batches_Name = 29,
        Clients_BillName = 30,
        Clients_ClientName = 31,
        Clients_IntegrationID = 32,
        ItemMasters_ID = 33,
        LineItemMaster_ClientSKUID = 34,
        LineItemMaster_LineItemMasterID = 35,
        LineItemMaster_LineNumber = 36,
        LineItemMaster_QuoteID = 37,
        LineItemMaster_Reorder = 38,
        LineItemMaster_ReturnLIM = 39,
        LineItemMaster_SourceLineItemMaster = 40,
        LineItemsNotes_Notes = 41,
        LineItems_BomXmlComp = 42,
        LineItems_ClientSKUID = 43,
        LineItems_ConfiguratorType = 44,
        LineItems_DealerTaxable = 45,
        LineItems_Field2 = 46,
        LineItems_Field9 = 47,
        LineItems_Installable = 48,
        LineItems_InvoicedQuantity = 49,
        LineItems_LineItemID = 50,
        LineItems_LineItemMasterID = 51,
        LineItems_LineNumber = 52,
        LineItems_ManufacturingBranchID = 53,
        LineItems_ManufacturingStatus = 54,
        LineItems_ProductCode = 55,
        LineItems_Quantity = 56,
        LineItems_ShipDateSmall = 57,
        LineItems_ShippingMethodID = 58,
        LineItems_ShippingZoneID = 59,
        LineItems_SplitFlag = 60,
        LineItems_Taxable = 61,
        LineItems_TrackingNumber = 62,
        LineItems_TruckingMethodID = 63,
        LineItems_Weight = 64,
        LineItems_WorkOrderGroupID = 65,
        MasterSchedules_IncludeUnscheduledItems = 66,
        Parts_Code = 67,
        Parts_PartID = 68,
        PartSequences_AssemblyInstanceID = 69,
        PartSequences_PartID = 70,
        PartSequences_PartSequenceID = 71,
        PartSequences_SequenceNumber = 72,
        PartSequences_Status = 73,
        PartSequences_Location = 74,
        PartSequences_SubLocation = 75,
        PartSequences_WarehouseLocation = 76,
        QuoteContact_ContactComp = 77,
        QuoteNotes_Notes = 78,
        Quotes_ClientID = 79,
        Quotes_CompletionDateSmall = 80,
        Quotes_QuoteHeaderComp = 81,
        Quotes_QuoteID = 82,
        Quotes_QuoteNumber = 83,
        Quotes_ShippingBranchID = 84,
        Quotes_UserID = 85,
        WorkOrderGroups_WorkOrderGroupID = 86,
        WorkOrders_ActualDateCompleted = 87,
        WorkOrders_CommentHold = 88,
        WorkOrders_DateCompleted = 89,
        WorkOrders_Hold = 90,
        WorkOrders_Invoiced = 91,
        WorkOrders_IsConfirmed = 92,
        WorkOrders_LineItemID = 93,
        WorkOrders_LoadDate = 94,
        WorkOrders_Location = 95,
        WorkOrders_ManufacturingStatus = 96,
        WorkOrders_PackagingID = 97,
        WorkOrders_PlanShipDate = 98,
        WorkOrders_RushOrder = 99,
        WorkOrders_ShipDate = 100,
        WorkOrders_ShippingMethodID = 101,
        WorkOrders_ShippingZoneID = 102,
        WorkOrders_SubLocation = 103,
        WorkOrders_TrackingNumber = 104,
        WorkOrders_WOIndex = 105,
        WorkOrders_WOQuantity = 106,
        WorkOrders_WorkOrderID = 107,
        WorkOrders_WorkOrderNumber = 108,
        WorkOrdersToWorkOrderGroups_WorkOrderGroupID = 109,
    }

    /// <summary>
    /// Values are explicit and run from 0 to 34. Every table prefix used in SystemViewColumn names
    /// a member here, but some tables, such as Trucks and Vendors, have no column members.
    /// </summary>
    public enum SystemViewTable
    {
        Assemblies = 0,
        AssembliesToMasterSchedules = 1,
        AssemblyInstances = 2,
        BackOrderReasons = 3,
        BackOrders = 4,
        Batches = 5,
        Clients = 6,
        InternalShipments = 7,
        InternalWorkOrderGroups = 8,
        ItemMasters = 9,
        LineItemMaster = 10,
        LineItemMasterUnitDrawingHashes = 11,
        LineItems = 12,
        LineItemsNotes = 13,
        LineItemsSpecialOrderUnit = 14,
        LineItemUnitDrawingHashes = 15,
        MasterSchedules = 16,
        MultiSiteWorkOrders = 17,
        Parts = 18,
        PartSequences = 19,
        PurchasedParts = 20,
        PurchasedPartsGroups = 21,
        QuoteContact = 22,
        QuoteNotes = 23,
        Quotes = 24,
        QuoteShippingAddress = 25,
        ReworkData = 26,
        Shipments = 27,
        Trucks = 28,
        Users = 29,
        VendorPartLocations = 30,
        Vendors = 31,
        WorkOrderGroups = 32,
        WorkOrders = 33,
        WorkOrdersToWorkOrderGroups = 34,
    }

    /// <summary>
    /// ScheduleView, Orders, User and Edit are implicit, so they are 3 to 6. Both is its own value,
    /// not a combination: this is not a flags type, and View | Data computes 0 | 1 = 1, which is
    /// Data.
    /// </summary>
    public enum ViewDataType
    {
        View = 0,
        Data = 1,
        Both = 2,
        ScheduleView,
        Orders,
        User,
        Edit,
    }

    public enum ViewFieldDBTable
    {
        Quotes = 0,
        LineItemMaster = 1,
        LineItems = 2,
        WorkOrders = 3,
        Assembly = 4,
        AssemblySequence = 5,
        AssemblyInstruction = 6,
        Current = 7,
        Shipments = 8,
        WorkOrderGroup = 9,
        AssemblyToMasterSchedule = 10,
        LineItemsImage = 11,
        QuoteHeaderXML = 12,
        PartSequence = 13,
        Part = 14,
        PartInstruction = 15,
        PartSpecialOrderStatus = 16,
        /// <summary>
        /// None sits at 17 in the middle of the explicit run, and the zero member is Quotes.
        /// </summary>
        None = 17,
        Clients = 18,
        ShippingMethods = 19,
        ShippingZone = 20,
        LineItemMasterImage = 21,
        ExtraDataXML = 22,
        Batch = 23,
        CompanyShift = 24,
        WorkOrderToMasterSchedule = 25,
        ItemMaster = 26,
        Container = 27,
        InternalRequisition = 28,
        VendorParts = 29,
        ContactXML = 30,
        PurchasedPartsGroups = 31,
        BackOrders = 32,
        BackOrderReasons = 33,
        PurchasedParts = 34,
        LineItemsSpecialOrderUnit = 35,
        Trucks = 36,
        LineItemAdditionalDrawings = 37,
        LineItemMasterAdditionalDrawings = 38,
        QuoteNotes = 39,
        LineItemNotes = 40,
        InternalShipments = 41,
        Custom = 42,
        LineItemImageElseLineItemMasterImage = 43,
        /// <summary>
        /// The explicit run ends at LineItemImageElseLineItemMasterImage = 43, so the implicit
        /// members run from ViewFieldExtraData at 44 to AssemblyReportingGroupsCurrent at 53.
        /// QuoteHeader (45) is a separate value from QuoteHeaderXML (12).
        /// </summary>
        ViewFieldExtraData,
        QuoteHeader,
        PurchasedPartViewFields,
        TableWorkOrders,
        NN_WO_LI_Vendor,
        TableAccounts,
        TableJobs,
        TableItemImages,
        AssemblyFinishingUsers,
        AssemblyReportingGroupsCurrent
    }

    /// <summary>
    /// The name prefix groups members by the kind of value they summarise: Numeric members are 4 to
    /// 8, Date members 9 to 11 and YesNo members 12 and 13. None, First, Last and Count carry no
    /// prefix.
    /// </summary>
    public enum ViewFieldSummaryType
    {
        None = 0,
        First = 1,
        Last = 2,
        Count = 3,
        NumericSum = 4,
        NumericAverage = 5,
        NumericMax = 6,
        NumericMin = 7,
        NumericRange = 8,
        DateMax = 9,
        DateMin = 10,
        DateRange = 11,
        YesNoAll = 12,
        YesNoAny = 13,
    }

    public enum ViewFieldType
    {
        WorkOrder = 0,
        /// <summary>
        /// Obsolete with false makes any use of BOM or UnitConfig a compiler warning rather than an
        /// error. Values 1 and 2 stay taken, so those integers still cast back to these names.
        /// </summary>
        [Obsolete("The BOM view field type is no longer valid.", false)]
        BOM = 1,
        [Obsolete("The UnitConfig view field type is no longer valid.", false)]
        UnitConfig = 2,
        Instruction = 3,
        Assembly = 4,
        Schedule = 5,
        Image = 6,
        PartSequence = 7,
        Part = 8,
        Rush = 9,
        Rework = 10,
        ReportOnly = 11,
        LineItem = 12,
        ItemMaster = 13,
        /// <summary>
        /// TextField below shares the value 14, so Container and TextField compare equal, and
        /// turning 14 into a name may yield either one.
        /// </summary>
        Container = 14,
        InternalRequisition = 15,
        Reject = 16,
        None = 17,
        Quote = 18,
        IDs = 19,
        BackOrders = 20,
        PurchasedParts = 21,
        QuoteHeader = 22,
        Trucks = 23,
        /// <summary>
        /// Text and the members after it are implicit: Text is 24, Checkbox 25, Hidden 26, XmlData
        /// 27, ExtraData 28 and PurchasedPart 29.
        /// </summary>
        Text,
        Checkbox,
        Hidden,
        XmlData,
        ExtraData,
        PurchasedPart,
        // The container list reads its container fields (set as Container) under this name.
        TextField = Container,
    }

    /// <summary>
    /// This is not a flags type, so RushAndRework is its own value, 6. Combining Rush | Rework
    /// computes 4 | 5 = 5, which is Rework, not RushAndRework.
    /// </summary>
    public enum ViewFlag
    {
        CreditIssue = 0,
        SchedulingConflict = 1,
        NeedAttention = 2,
        BehindSchedule = 3,
        Rush = 4,
        Rework = 5,
        RushAndRework = 6,
    }

    /// <summary>
    /// These sources are numbered differently from the same-named members of ViewFieldDBTable, so
    /// values cannot be cast from one type to the other. For example, LineItemsSpecialOrderUnit is
    /// 2 here and 35 there.
    /// </summary>
    public enum ViewImagePullFrom
    {
        LineItem = 0,
        LineItemMaster = 1,
        LineItemsSpecialOrderUnit = 2,
        LineItemAdditionalDrawings = 3,
        LineItemMasterAdditionalDrawings = 4,
        LineItemElseLineItemMaster = 5,
        PrimeContainer = 6,
    }

    public enum ViewImageType
    {
        All = 0,
        Window = 1,
    }

    /// <summary>
    /// LargeResultSet is the zero member, so it is what an OptimizationMethod holds until it is
    /// set.
    /// </summary>
    public enum ViewOptimizationMethod
    {
        LargeResultSet = 0,
        SmallResultSet = 1,
    }

    [Flags]
    public enum ViewProcessingContexts
    {
        /// <summary>
        /// All is -1, with every bit set, so it contains each defined context and any bit added
        /// later. A test such as (context &amp; BaseShippingView) != 0 is true for All.
        /// </summary>
        All = -1,
        /// <summary>
        /// Because None is 0, HasFlag(None) returns true for any value, so an empty set must be
        /// tested with == None instead.
        /// </summary>
        None = 0,
        BaseAssemblyView = 1,
        BasePurchasingView = 2,
        BaseShippingView = 4,
        /// <summary>
        /// The values are powers of two so they combine; for example, BaseAssemblyView |
        /// BaseWorkOrderView is 9. A new context needs the next power, 16.
        /// </summary>
        BaseWorkOrderView = 8,
    }

    public enum ViewPullFrom
    {
        CurrentAssembly = 0,
        CurrentWindow = 1,
        CurrentWrap = 2,
        GrandParentAssembly = 3,
        ParentAssembly = 4,
    }

    public enum ViewTypes
    {
        WorkOrder = 0,
        Assembly = 1,
        LineItem = 2,
        SpecialOrderPart = 3,
        Part = 4,
        Container = 5,
        InternalRequisition = 6,
        Shipping = 7,
        Capacity = 8,
        Others = 9,
        /// <summary>
        /// None is -1 though it is listed after Others = 9, and Default resumes at 10. Declaration
        /// order and numeric order therefore differ, and sorting by value puts None first.
        /// </summary>
        None = -1,
        Default = 10,
        SchedulerView = 11,
        ALL = 12,
        Report = 13,
        // The base schedules module's capacity screen: its sales order view.
        SalesOrder = 14,
        // The base schedules module's schedules screen: the cut list view of the assemblies.
        AssembliesWithCutList = 15,
        // The base schedules module's schedules list controls: the pending and overall schedule lists' designer view types.
        PENDING = 16,
        /// <summary>
        /// Like PENDING, this name is upper case with an underscore, so any lookup by name must
        /// match that spelling exactly.
        /// </summary>
        OVERALL_SCHEDULE = 17,
    }

    public enum WorkOrderViewFilterType
    {
        None = 0,
        Branch = 1,
        Department = 2,
        Workstation = 3,
        /// <summary>
        /// OuterJoin has no explicit value and follows Workstation = 3, so it is 4.
        /// </summary>
        OuterJoin
    }
}
