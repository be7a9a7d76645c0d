using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scan forms' status panel: what to scan, the last scan's result and the scan box.</summary>
    public class ScanStatusControl : UserControl
    {
    }
}

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A work order's number, status and sales order.</summary>
    public class WorkOrderInfo
    {
    }

    public class WorkOrderInfoList : List<WorkOrderInfo> { }
}

namespace ZALDETIA.SchedulerNET.BarCoding
{

    public class AssemblySequenceList : List<TormeVex.Scheduling.AssemblySequence> { }

    /// <summary>A returned unit being received: its order, line and reason.</summary>
    public class ReturnedUnit
    {
    }

    /// <summary>What an inventory adjustment scan changed, to undo it.</summary>
    public class InventoryAdjustmentUndoData
    {
    }

    /// <summary>What an inventory request scan made, to undo it.</summary>
    public class InventoryRequestStackInfo
    {
    }

    /// <summary>The details of the scanned assembly.</summary>
    public class AssemblyDetails : UserControl { }

    /// <summary>The details of the scanned work order's sales order.</summary>
    public class SalesOrderDetails : UserControl { }

    /// <summary>The details of the scanned work order.</summary>
    public class WorkOrderDetails : UserControl { }

    /// <summary>The details of the scanned item master.</summary>
    public class ItemMasterDetails : UserControl { }

    /// <summary>The details of the returned unit being received.</summary>
    public class ReturnDetails : UserControl { }

    /// <summary>The details of the shipment work orders are loaded on.</summary>
    public class ShipmentDetails : UserControl { }

    /// <summary>A work order's assembly sequences to pick for rework.</summary>
    public class WorkOrderAssemblySeqControl : UserControl { }
}
