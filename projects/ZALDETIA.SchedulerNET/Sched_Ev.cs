/*
 * Declares the callback signatures the scheduler passes between its parts; most take work orders,
 * a production run, purchase items or nothing. The handlers that return bool let the raiser learn
 * an outcome. OnSplitWorkOrdersHandler also hands back a flag through its ref parameter.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
    public delegate void RunMachinesEventHandler(ScheduleControlSource source);

    public delegate void MakeDirtyEventHandler();
    public delegate void ModelEventHandler();
    public delegate void OnModelHandler(TormeVex.Scheduling.WorkOrderList oWOL);
    public delegate void OnModelProductionRunHandler(ProductionRun oPR);
    public delegate void OnModelWIPHandler(TormeVex.Scheduling.WorkOrderList oWOL, bool ModelWIP);
    public delegate void OnShowDescriptionHandler(TormeVex.Scheduling.WorkOrder oWO);
    public delegate void OnSortHandler();
    public delegate void OnRemoveOverridenSortHandler();
    /// <summary>
    /// When several handlers are attached to one bool-returning delegate, only the last handler's
    /// return value reaches the caller.
    /// </summary>
    public delegate bool OnChangeStatusHandler(TormeVex.Scheduling.WorkOrderList WorkOrders);
    public delegate bool OnChangeShipDateHandler(TormeVex.Scheduling.WorkOrderList WorkOrders, bool ActualShipdate);
    public delegate bool OnChangeLoadDateEventHandler(TormeVex.Scheduling.WorkOrderList WorkOrders);
    public delegate void OnChangeRunStatusHandler(ProductionRun Run);
    public delegate bool OnCreatePurchaseOrderHandler(TormeVex.Scheduling.PurchaseItemList alItems);
    public delegate void OnSelectVendorHandler(TormeVex.Scheduling.PurchaseItemList alItems);
    public delegate void OnAddWorkOrderReportSearch(ZALDETIA.SchedulerNET.WorkOrderReportSearch oSearch);
    public delegate void OnDeleteWorkOrderReportSearch();
    public delegate void OnSelectReportHandler(string sXML);
    public delegate void OnEditWorkOrderReportSearch();
    public delegate void OnExportWorkOrderSerializationHandler(TormeVex.Scheduling.WorkOrder oWO); 
    public delegate void OnRefreshWorkOrdersHandler();
    public delegate void OnPurchasingShowHandler(int WorkOrderID, int PartSequenceID);
    public delegate void OnSplitAssembliesToShipment(TormeVex.Scheduling.WorkOrderList alWorkOrders);
    /// <summary>
    /// The handler writes bRefresh through ref, so the caller sees the value after the call. With
    /// several handlers attached, each one sees the value the previous handler left.
    /// </summary>
    public delegate void OnSplitWorkOrdersHandler(TormeVex.Scheduling.WorkOrderList WorkOrders, ref bool bRefresh);
    public delegate void OnChangeStartDateHandler(TormeVex.Scheduling.WorkOrderList WorkOrders);
    public delegate void OnRecreateBOMHandler(TormeVex.Scheduling.WorkOrder oWO);

    /// <summary>
    /// Carries a target and a progress count as two ints; nothing here checks that progress stays
    /// within the target.
    /// </summary>
    public delegate void ProgressBarUpdate(int Target, int Progress);
    public delegate void OnChangeViewHandler();
    public delegate void OnRefreshStatusTabTabHandler();
    /// <summary>
    /// Takes a Windows Forms control, so this signature ties its users to System.Windows.Forms.
    /// </summary>
    public delegate void SetHotBoxEventHandler(System.Windows.Forms.Control oControl);

    public delegate bool CreateProductionRunHandler(ProductionRun SavedRun);
    public delegate void SelectReportHandler(ProductionRun SavedRun);

    public delegate void OnSearchHandler();
    public delegate void DisplayReportsEventHandler();
    public delegate void ExportReportXmlEventHandler();
    public delegate void OnChangeCurrentViewHandler(string currentView);

    public delegate void BatchingEventHandler(ScheduleStatus Status);
    public delegate bool OnChangeCompletionEventHandler(TormeVex.Scheduling.WorkOrderList WorkOrders);
    public delegate bool OnChangeHandlerWithReturn(TormeVex.Scheduling.WorkOrderList WorkOrders);
}
