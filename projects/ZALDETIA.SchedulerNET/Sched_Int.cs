/*
 * Declares the integer enumerations shared across the scheduler for tabs, report types, scan
 * preferences, statuses and filters. Many members are aliases that hold another member's value, so
 * comparisons treat them as one value and Enum.ToString on that value may return either name. A
 * member without an initializer takes the previous member's value plus one, even when that
 * previous member is an alias. That is why several members placed after aliases carry explicit
 * numbers. LocationType is stored in a byte, and MessageBeepType borrows its values from
 * MessageBoxIcon.
 */
using System;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    #region Enumeration

    /// <summary>
    /// No member is 0, so a default AlertRecurrenceType names no recurrence.
    /// ScheduledBatchRecurrenceType uses the same 1 to 3 numbering plus None at 0.
    /// </summary>
    public enum AlertRecurrenceType
    {
        Date = 1,
        Daily = 2,
        Weekly = 3,
    }

    /// <summary>
    /// Each key has an explicit number from 0 to 42 with no gaps or repeats, so a new key needs a
    /// fresh number from 43 onward to avoid sharing a value.
    /// </summary>
    public enum ApiMessageKeyType
    {
        QuoteID = 0,
        LineItemID = 1,
        UserID = 2,
        LinkedToUserID = 3,
        ClientID = 4,
        LinkedToClientID = 5,
        TaxCodeID = 6,
        ShippingZoneID = 7,
        ShippingMethodID = 8,
        ShippingBranchID = 9,
        SalesTerritoryID = 10,
        SalesRepID = 11,
        PromotionID = 12,
        LinkToPromotionID = 13,
        PayTermID = 14,
        OrderTypeID = 15,
        InstallationChargeID = 16,
        GroupID = 17,
        LinkToGroupID = 18,
        DiscountID = 19,
        LinkToDiscountID = 20,
        DiscountCoedeID = 21,
        CustomSetupChargeID = 22,
        CreditMemoID = 23,
        CreditMemoTypeID = 24,
        ClientContactID = 25,
        BusinessSegmentID = 26,
        BranchID = 27,
        CurrencyID = 28,
        ItemGroupID = 29,
        ItemLocationID = 30,
        ItemMasterID = 31,
        ItemMasterStandardCostingID = 32,
        ParentBranchID = 33,
        UnitsOfMeasureID = 34,
        VendorPartLocationID = 35,
        VendorID = 36,
        WorkstationID = 37,
        Route = 38,
        SecurityPermissionName = 39,
        ShippingCalendar = 40,
        ShippingCalendarRow = 41,
        ShippingCalendarAssociation = 42,
    }

    public enum ApiMessageTargetPathType
    {
        ErpApi = 0,
        MasterDataApi = 1,
        AuthApi = 2,
        WebCalnoVio = 3,
    }

    public enum AssociatedItemMasterType
    {
        None = 0,
        Service = 1,
        Costing = 2,
        BasedOn = 3,
    }

    public enum BoneyardQueueActions
    {
        ConfirmToInventory = 0,
        RemoveFromQueue = 1,
        AddToQueue = 2,
    }

    public enum CapacityReportDate
    {
        ScheduleStart = 0,
        WorkOrderCompletion = 1,
    }

    public enum CapacityStatus
    {
        Empty = 0,
        PartiallyFilled = 1,
        Full = 2,
    }

    public enum CompleteShipmentSelection
    {
        LoadAll = 0,
        RemoveFromShipment = 1,
        MoveToShipment = 2,
        DONOTHING = 3,
    }

    /// <summary>
    /// Type for filtering Create Batch Window when it is created from differnt views.
    /// </summary>
    public enum CreateFilterByView
    {
        ScheduleViewWithAll = 0,
        ScheduleViewWithAssembly = 1,
        ScheduleViewWithWorkOrder = 2,
        ScheduleViewWithParentMasterSchedule = 3,
        ScheduleViewWithCutList = 4,
    }

    /// <summary>
    /// Credit and Creditmemo alias CreditMemo (8), and SHIPPING aliases Shippping (4), so a value
    /// of 8 matches all three of its names.
    /// </summary>
    public enum CurrentTab
    {
        Purchasing = 1,
        Manufacturing = 2,
        Schedule = 3,
        Shippping = 4,
        Invoice = 5,
        InternalRequisition = 6,
        PickList = 7,
        CreditMemo = 8,
        Credit = CreditMemo,
        Creditmemo = CreditMemo,
        SHIPPING = Shippping,
        // The base schedules module's capacity screen's tab preference.
        CapacityTab = 9,
        // The base schedules module's schedules screen's tab preference and search filters (0: a number past the others makes Mono print
        // Shippping and CreditMemo as their aliases).
        tabTracking = 0,
    }

    /// <summary>
    /// None is an alias of WorkOrder, both 0, so neither a default value nor a test for None can
    /// tell the two apart. Likewise, Assemblies is 1 and Parts is 2.
    /// </summary>
    public enum DataDefinitionRecordPattern
    {
        WorkOrder = 0,
        Assembly = 1,
        Part = 2,
        None = WorkOrder,
        Assemblies = Assembly,
        Parts = Part,
    }

    /// <summary>
    /// The kinds of error an IException reports; General, at 0, is also the default value.
    /// </summary>
    public enum ExceptionTypes
    {
        General = 0,
        Network = 1,
        ViewNotReady = 2,
        UserNotPermitted = 3,
        LockViolation = 4,
    }

    /// <summary>
    /// ActualShipDates is 2 and ShippingMethods is 8, the same values as ActualShipDate and
    /// ShippingMethod.
    /// </summary>
    public enum FilterTypeDateSchedule
    {
        None = 0,
        PlanShipDate = 1,
        ActualShipDate = 2,
        PlanCompletionDate = 3,
        ActualCompletionDate = 4,
        LoadDate = 5,
        StartDate = 6,
        ExpectedReleaseToManufacturingDate = 7,
        ShippingMethod = 8,
        InvoicedDate = 9,
        SystemDate = 10,
        CustomerRequestDate = 11,
        ActualShipDates = ActualShipDate,
        ShippingMethods = ShippingMethod,
    }

    public enum FilterWorkOrder
    {
        All = 0,
        Shipment = 1,
        ShippingReport = 2,
    }

    public enum InstructionViewFieldType
    {
        Assembly = 0,
        Part = 1,
    }

    /// <summary>
    /// Shares its member names with InternalRequisitionTypes but not their values: Manufactured is
    /// 1 here and 2 there, and Purchased is the reverse. Casting from one enum to the other by
    /// number therefore swaps the two, while converting by name keeps them.
    /// </summary>
    public enum InternalRequisitionDecisions
    {
        None = 0,
        Manufactured = 1,
        Purchased = 2,
    }

    public enum InternalRequisitionTypes
    {
        Unknown = 0,
        Purchased = 1,
        Manufactured = 2,
    }

    public enum InternalRequisitionStatus
    {
        NotProcessed = 0,
        Processed = 1,
        Canceled = 2,
    }

    /// <summary>
    /// NotInternal is -1 and Open is 0, so a default value reads as Open, not NotInternal.
    /// </summary>
    public enum InternalShipmentStatus
    {
        NotInternal = -1,
        Open = 0,
        InTransit = 1,
        Arrived = 2,
        // The shipping module's shipment editor: an internal shipment that has shipped.
        Shipped = 3,
    }

    /// <summary>
    /// Backed by a byte, so every member must fit 0 to 255. Location aliases Both (0), and
    /// UseForProduction aliases Manufacturing (1).
    /// </summary>
    public enum LocationType : byte
    {
        // This enum is used to define locationtype of Location record.
        Both = 0,
        Manufacturing = 1,
        Inventory = 2,
        UseForProduction = Manufacturing,
        Maintenance = 3,
        _Destination = 4,
        Location = Both,
        Assembly = 5,
        OpenForBusiness = 6,
        Internal = 7,
    }

    /// <summary>
    /// Each sound reuses a MessageBoxIcon value: Ok is 0, Error 16, Question 32, Warning 48 and
    /// Information 64. A member can therefore be cast straight to MessageBoxIcon, while Default, at
    /// -1, lies outside that set.
    /// </summary>
    public enum MessageBeepType
    {
        Default = -1,
        Ok = (int)MessageBoxIcon.None,
        Error = (int)MessageBoxIcon.Error,
        Question = (int)MessageBoxIcon.Question,
        Warning = (int)MessageBoxIcon.Warning,
        Information = (int)MessageBoxIcon.Information,
    }

    public enum ObjectInSubLocationType
    {
        ItemMaster = 0,
        WorkOrder = 1,
        Assembly = 2,
        Part = 3,
    }

    /// <summary>
    /// The values rise from Low to High, so comparing two levels with &lt; or &gt; follows that
    /// order.
    /// </summary>
    public enum OptimizationLevel
    {
        Low = 0,
        Medium = 1,
        High = 2,
    }

    public enum PerformanceDataType
    {
        None = 0,
        ReleaseShowForm = 1,
        ReleaseWarning = 2,
        ReleaseAll = 3,
        ReleaseAllBackground = 4,
        ReleaseBinning = 5,
        ReleaseMachineFiles = 6,
        ReleasePaperwork = 7,
        ReleaseBinningBackground = 8,
        ReleaseMachineFilesBackground = 9,
        ReleasePaperworkBackground = 10,
        // The base schedules module's schedules screen times its release's search and batch number.
        Search = 11,
        NextbatchNumber = 12,
    }

    /// <summary>
    /// PrintInfoStatus and SentInfoStatus use the same 0 to 4 layout, so their members pair up by
    /// number.
    /// </summary>
    public enum PrintInfoStatus
    {
        All = 0,
        Printed = 1,
        NotPrinted = 2,
        PrintedCreditInvoice = 3,
        NotPrintedCreditInvoice = 4,
    }

    public enum ProductionRunStatus
    {
        NotStarted = 0,
        InProduction = 1,
        Complete = 2,
    }

    public enum ProductionRunType
    {
        Standard = 0,
        MPS = 1,
    }

    /// <summary>
    /// Holds three values, each with a second name: PromptForNone is None (0), PromptUser is Prompt
    /// (1) and CompleteChildAssemblies is Force (2).
    /// </summary>
    public enum RelatedChildScheduleCompletionBehaviors
    {
        None = 0,
        Prompt = 1,
        Force = 2,
        PromptForNone = None,
        PromptUser = Prompt,
        CompleteChildAssemblies = Force,
    }

    public enum RetrieveSalesOrderType
    {
        NoInvoice = 0,
        AllInvoicesOnly = 1,
        PrintedInvoicesOnly = 2,
        NotPrintedInvoicesOnly = 3,
        All = 4,
        RetrieveAll = All,
        RetrieveOnlyWithoutInvoice = NoInvoice,
        RetrieveOnlyWithInvoice = AllInvoicesOnly,
        RetrieveOnlyPrinted = PrintedInvoicesOnly,
        RetrieveOnlyNonPrinted = NotPrintedInvoicesOnly,
        /// <summary>
        /// Tracked needs its explicit 5: an implicit value would follow RetrieveOnlyNonPrinted (3)
        /// and become 4, the value of All.
        /// </summary>
        Tracked = 5,
    }

    public enum SalesOrderBillableType
    {
        All = 0,
        PartiallyBillable = 1,
        CompletelyBillable = 2,
    }

    public enum ScanPreferencesEnum
    {
        ScanAssemblyInComplete = 0,
        ScanWorkOrderAsComplete = 1,
        ScanWorkOrderInShippment = 2,
        ScanLocation = 3,
        ScanItemToContainer = 4,
        ScanInventoryTransfer = 5,
        ScanReceivePartsByLI = 6,
        ReceivePartsByLI = ScanReceivePartsByLI,
        ScanPrintLabel = 7,
        ScanInventoryBelowReorderPoint = 8,
        ScanInventoryFromDelayedPO = 9,
        ScanInventoryReconciliation = 10,
        ScanPurchaseOrder = 11,
        ScanInventoryItem = 12,
        ScanPurchaseSpecialOrder = 13,
        ScanFilterJournal = 14,
        ScanReceiveReturns = 15,
        ScanAdjustInventory = 16,
        ScanInventoryRequest = 17,
        ScanReworkOrder = 18,
        ScanItemMaster = 19,
        InventoryForecasting = 20,
        BarCodingInvAdjustment = ScanAdjustInventory,
        InventoryRequest = ScanInventoryRequest,
        adSPEUpdateStatus = ScanWorkOrderAsComplete,
        adSPEPrintForm = ScanPrintLabel,
        ScanRework = ScanReworkOrder,
        RETURNED_UNIT_SCAN_MASK = ScanReceiveReturns,
        FORECASTING = InventoryForecasting,
        Forecasting = InventoryForecasting,
        Journal = ScanFilterJournal,
        LoadShipment = ScanWorkOrderInShippment,
        /// <summary>
        /// PurchaseOrders is numbered 21 because an implicit value would follow LoadShipment (2)
        /// and give 3, colliding with ScanLocation; FormPurchaseOrder is then 22.
        /// </summary>
        PurchaseOrders = 21,
        FormPurchaseOrder = 22,
        // The purchase order search keeps its filters under this key.
        BuildProject = 23,
    }

    public enum ScheduleControlSource
    {
        Unknown = 0,
        FromWIP = 1,
        FromPending = 2,
        FromBatch = 3,
        // The base schedules module's PendingControl hands on machines run from its tool bar as SchedulerBar; the tool bar raises SchedulesEngine.
        SchedulerBar = 4,
        SchedulesEngine = 5,
    }

    /// <summary>
    /// Starts at 1, so a default ScheduleLinkType, 0, names no link type.
    /// </summary>
    public enum ScheduleLinkType
    {
        Paperwork = 1,
        Label = 2,
        Machine = 3,
        CutList = 4,
    }

    public enum ScheduledBatchRecurrenceType
    {
        None = 0,
        Date = 1,
        Daily = 2,
        Weekly = 3,
    }

    public enum SchedulerActiveReportTypes
    {
        ShopFloorPaperwork = 0,
        Shipping = 1,
        MPS = 2,
        Trucking = 3,
        Labels = 4,
        PickList = 5,
        PackingSlip = 6,
        StatusReport = 7,
        ShippingManifest = 8,
        ExceptionReport = 9,
        All = 10,
        PurchaseOrder = 11,
        Invoice = 12,
        InvoiceSummary = 13,
        ShippingCompleteByUnitType = 14,
        ShippingLoadByUnitType = 15,
        CutList = 16,
        InventoryTransfer = 17,
        InventoryBelowReorderPoint = 18,
        ContainerLabel = 19,
        DailyCompletionReport = 20,
        InventoryDelayedPO = 21,
        InventoryAdjustment = 22,
        InventoryReconciliation = 23,
        InventoryJournal = 24,
        ReceivedPart = 25,
        OpenOrdersReport = 26,
        DailyInvoiced = 27,
        DailyAcknowledgementReport = 28,
        ManageOrder = 29,
        InternalContainer = 30,
        ExternalContainer = 31,
        WhoUsesProfile = 32,
        Backlog = 33,
        WorkOrderStatus = 34,
        SpecialOrderParts = 35,
        ShipDateChangedCommunication = 36,
        // The shipping module's report selection names the ship date communication reports so.
        ShipDateCommunication = ShipDateChangedCommunication,
        ManufacturingTabReport = 37,
        InventoryCountReport = 38,
        InventoryTransferRequestReport = 39,
        ShipmentCompletionReport = 40,
        CustomerInvoice = Invoice,
        /// <summary>
        /// Starts an implicit run: pDispatchSchedule takes 42, rptCriticalComponents 43, and so on
        /// through rptShipment at 48 and FilteredReport at 49.
        /// </summary>
        pAllCurrentWorkOrdersWithGroups = 41,
        pDispatchSchedule,
        rptCriticalComponents,
        rptTagOutSheetWithResourceTotals,
        rptConstraintsOptimizationResults,
        sbwPrintTagOutSheetForResourceTotals,
        rptWorkOrderDetail,
        rptShipment,
        FilteredReport,
        WorkorderManagementPrintLabel = Labels,
        WorkOrderManagementCutListReport = CutList,
        PackingSlipReport = PackingSlip,
        /// <summary>
        /// The explicit 50 matters because an implicit value would be PackingSlipReport's 6 plus
        /// one, and 7 is already StatusReport.
        /// </summary>
        AutoGenerateInterCompanyPurchaseOrders = 50,
        ViewOrders = ManageOrder,
        itmciReport = InventoryCountReport,
        InventoryTransactionsReport = InventoryJournal,
        LabelByContainerSequence = ContainerLabel,
        ContainerAndMaterialInternal = InternalContainer,
        ContainerAndMaterialExternal = ExternalContainer,
        MultipleInventoryAdjustments = InventoryAdjustment,
        // The container list names its label and report types so.
        ManageContainerStickers = ContainerLabel,
        InternalContainerReport = InternalContainer,
        ExternalContainerReport = ExternalContainer,
        // AddSchedule fetches the schedule's paperwork and cut list reports under this type
        // (numbered past the others: after the aliases above it would have repeated WhoUsesProfile).
        PaperworkOnly = 51,
        // The tracking window offers an assembly's paperwork reports under this type.
        AssemblyPaperwork,
        // The purchase order search prints the orders' parts with the reports of this type.
        PurchasePart = 53,
        /// <summary>
        /// ItemMaster is 54; AssemblyPaperwork above it takes 52 implicitly from PaperworkOnly's
        /// 51.
        /// </summary>
        ItemMaster = 54,
        // The base schedules module's schedules screen prints the list view's reports under this type.
        ListView = 55,
    }

    /// <summary>
    /// Carried by BatchingEventHandler; None, at 0, is also the default value.
    /// </summary>
    public enum ScheduleStatus
    {
        None = 0,
        Released = 1,
        Complete = 2,
    }

    public enum ScheduleTypes
    {
        WorkOrder = 0,
        Assembly = 1,
        ParentAssembly = 2,
        // The schedule set-up: its default type, and the type its lineal optimization box stands for.
        Manufacturing,
        /// <summary>
        /// Manufacturing above takes 3 implicitly and this member takes 4, leaving 5 for PMS.
        /// </summary>
        LinealOptimization,
        // The base schedules module's schedules screen: a production (PMS) schedule's release.
        PMS = 5,
    }

    public enum SearchClientFilterType
    {
        ClientsWithIssueableCreditMemo = 0,
        ClientsWithNonIssueableCreditMemo = 1,
        All = 2,
        Issueable = ClientsWithIssueableCreditMemo,
        NonIssueable = ClientsWithNonIssueableCreditMemo,
        /// <summary>
        /// _noSearch needs its explicit 3: an implicit value would follow NonIssueable (1) and give
        /// 2, the value of All. _searchBar then takes 4.
        /// </summary>
        _noSearch = 3,
        _searchBar,
    }

    public enum SearchSalesOrderFilterType
    {
        All = 0,
        Open = 1,
        Billable = 2,
        Finished = 3,
        /// <summary>
        /// This member and the three after it take 4 to 7 implicitly, following Finished (3).
        /// </summary>
        FilterSalesOrderWithInvoice,
        DueDate,
        InvoiceFromWorkOrder,
        SearchMultipleInvoices,
    }

    public enum SentInfoStatus
    {
        All = 0,
        Sent = 1,
        NotSent = 2,
        SentCreditInvoice = 3,
        NotSentCreditInvoice = 4,
    }

    public enum ScheduleViews
    {
        ParentMasterSchedule = 0,
        MasterSchedule = 1,
        WorkCenter = 2,
        Manage = 3,
    }

    public enum SetupItemMasterControlType
    {
        DelayedPO = 0,
        WeeklyUsage = 1,
        Forecasting = 2,
        Dashboard = 3,
        ReorderDashboard = 4,
    }

    public enum ShipDateCheckTypes
    {
        WorkOrderPlanShipDate = 0,
        ShipmentShipDate = 1,
        /// <summary>
        /// ShippedDate takes 2 implicitly. Shipment and SHIPDATE_ArrayList_WOObject both alias
        /// ShipmentShipDate (1).
        /// </summary>
        ShippedDate,
        Shipment = ShipmentShipDate,
        SHIPDATE_ArrayList_WOObject = ShipmentShipDate,
    }
    #endregion
}
