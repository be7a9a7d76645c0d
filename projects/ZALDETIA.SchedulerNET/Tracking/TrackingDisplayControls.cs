using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;
using ZALDETIA.SchedulerNET.Tracking;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Asks the tracking screen to show a level of the order by two IDs (a work order and its assembly).</summary>
    public delegate void DrillUpDownEvent2(DisplayOptions Option, string ID1, string ID2);
}

namespace ZALDETIA.TrackingShared
{
    /// <summary>
    /// What the tracking views share: a header, the shown object's details (field and value) and
    /// the list of its children, whose double-click opens the child's level; every other row of
    /// the children takes the alternate row colour.
    /// </summary>
    public class TrackingDisplayViewBase : UserControl
    {
        protected readonly Label lblHeader = new Label { Dock = DockStyle.Top, Height = 24, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        protected readonly ListView lvDetails = new ListView { Dock = DockStyle.Top, Height = 140, View = View.Details, FullRowSelect = true };
        protected readonly ListView lvChildren = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = true };
        protected TrackingDataAccess m_oDataAccess;
        protected Color m_oAlternateRowColor = Color.White;

        public TrackingDisplayViewBase()
        {
            lvDetails.Columns.Add("Field", 180);
            lvDetails.Columns.Add("Value", 320);
            Controls.Add(lvChildren);
            Controls.Add(lvDetails);
            Controls.Add(lblHeader);
            lvChildren.DoubleClick += (sender, e) =>
            {
                if (lvChildren.SelectedItems.Count > 0)
                    OnChildOpened(lvChildren.SelectedItems[0].Tag);
            };
        }

        /// <summary>Shows the header and the details, each pair a field and its value.</summary>
        protected void ShowDetails(string Header, params object[] FieldsAndValues)
        {
            lblHeader.Text = Header;
            lvDetails.Items.Clear();
            for (int i = 0; i + 1 < FieldsAndValues.Length; i += 2)
                lvDetails.Items.Add(new ListViewItem(new[] { Convert.ToString(FieldsAndValues[i]), Convert.ToString(FieldsAndValues[i + 1]) }));
        }

        /// <summary>Shows the children, one row each from its texts, with the child as the row's tag.</summary>
        protected void ShowChildren(string[] Columns, IEnumerable<KeyValuePair<object, string[]>> Rows)
        {
            lvChildren.Columns.Clear();
            foreach (string column in Columns)
                lvChildren.Columns.Add(column, 140);
            lvChildren.Items.Clear();
            foreach (KeyValuePair<object, string[]> row in Rows)
            {
                ListViewItem item = new ListViewItem(row.Value) { Tag = row.Key };
                if (lvChildren.Items.Count % 2 == 1)
                    item.BackColor = m_oAlternateRowColor;
                lvChildren.Items.Add(item);
            }
        }

        /// <summary>The children whose rows are selected.</summary>
        protected List<T> SelectedChildren<T>()
        {
            List<T> selected = new List<T>();
            foreach (ListViewItem item in lvChildren.SelectedItems)
                if (item.Tag is T)
                    selected.Add((T)item.Tag);
            return selected;
        }

        /// <summary>Adds an action to the children's context menu.</summary>
        protected void AddAction(string Text, Action Action)
        {
            if (lvChildren.ContextMenuStrip == null)
                lvChildren.ContextMenuStrip = new ContextMenuStrip();
            lvChildren.ContextMenuStrip.Items.Add(Text, null, (sender, e) => Action());
        }

        protected virtual void OnChildOpened(object Child)
        {
        }
    }

    /// <summary>A sales order with its line items; a line item opens its level.</summary>
    public class TrackingDisplaySalesOrderControl : TrackingDisplayViewBase
    {
        private SalesOrder m_oSalesOrder;
        private bool m_bUnLockLIAllowed;

        public event DrillUpDownEvent DrillDown;
        public event Action<List<LineItem>> UnlockLI;
        public event Action<List<LineItem>> LaunchAttributes;
        public event Action<int, bool> MarkWorkOrderRushOrRemoveRush;
        public event Action OnRefresh;

        public void Initialize(TrackingDataAccess DataAccess, bool UnLockLIAllowed, Color AlternateRowColor, bool DisplayBackorderQuantityInTracking,
            bool EnableForceSoTagPoolPrebilledFiltering, bool ShowAggregateQuoteStatuses, bool EditWorkOrderAllowed, bool ShowLineItems)
        {
            m_oDataAccess = DataAccess;
            m_bUnLockLIAllowed = UnLockLIAllowed;
            m_oAlternateRowColor = AlternateRowColor;
            AddAction("Attributes", () => { if (LaunchAttributes != null) LaunchAttributes(SelectedChildren<LineItem>()); });
            if (UnLockLIAllowed)
                AddAction("Unlock", () => { if (UnlockLI != null) UnlockLI(SelectedChildren<LineItem>()); });
            AddAction("Refresh", () => { if (OnRefresh != null) OnRefresh(); });
        }

        public void DisplaySalesOrder(SalesOrder SalesOrder)
        {
            m_oSalesOrder = SalesOrder;
            ShowDetails("Sales order " + SalesOrder.SalesOrderNumber, "Sales order", SalesOrder.SalesOrderNumber, "Client", SalesOrder.ClientName,
                "Purchase order", SalesOrder.PurchaseOrderNumber, "Bill to", SalesOrder.BillName, "Shipments", SalesOrder.ShipmentNumbers);
            List<KeyValuePair<object, string[]>> rows = new List<KeyValuePair<object, string[]>>();
            foreach (LineItem item in m_oDataAccess.GetLineItemsForSalesOrder(SalesOrder.QuoteID))
                rows.Add(new KeyValuePair<object, string[]>(item, new[] { item.LineItemMasterNumber + "-" + item.LineNumber, item.Description }));
            ShowChildren(new[] { "Line", "Description" }, rows);
        }

        public Guid GetQuoteID()
        {
            return m_oSalesOrder == null ? Guid.Empty : m_oSalesOrder.QuoteID;
        }

        /// <summary>Selects the line item's row.</summary>
        public void SelectHighlightedItemonListView(Guid LineItemID)
        {
            foreach (ListViewItem item in lvChildren.Items)
                item.Selected = ((LineItem)item.Tag).LineItemID == LineItemID;
        }

        protected override void OnChildOpened(object Child)
        {
            if (DrillDown != null)
                DrillDown(DisplayOptions.LineItem, ((LineItem)Child).LineItemID.ToString());
        }
    }

    /// <summary>A line item with its work orders; a work order opens its level, the sales order is one level up.</summary>
    public class TrackingDisplayLineItemControl : TrackingDisplayViewBase
    {
        private LineItem m_oLineItem;

        public event DrillUpDownEvent ClimbUp;
        public event DrillUpDownEvent DrillDown;
        public event Action<int, bool> MarkWorkOrderRushOrRemoveRush;
        public event Action<List<WorkOrder>> ChangeWOStatus;
        public event Action<string, int, int> ReworkWO;
        public event Action<int> MarkBackOrder;

        public void Initialize(TrackingDataAccess DataAccess, bool ShowWorkOrders, Color AlternateRowColor, int ResolutionHeight, int ResolutionWidth,
            bool CanChangeStatus, bool CanConfirmOrders, bool ConfirmationProcess, string CapacityCompareType, bool CanMarkBackOrderOutSideOfShippingAllowed,
            bool EditWorkOrderAllowed, int ShipDateBufferDays)
        {
            m_oDataAccess = DataAccess;
            m_oAlternateRowColor = AlternateRowColor;
            AddAction("Sales order", () => { if (ClimbUp != null && m_oLineItem != null) ClimbUp(DisplayOptions.SalesOrder, m_oLineItem.QuoteID.ToString()); });
            if (CanChangeStatus)
                AddAction("Change status", () => { if (ChangeWOStatus != null) ChangeWOStatus(SelectedChildren<WorkOrder>()); });
            AddAction("Rush", () => { foreach (WorkOrder wo in SelectedChildren<WorkOrder>()) if (MarkWorkOrderRushOrRemoveRush != null) MarkWorkOrderRushOrRemoveRush(Convert.ToInt32(wo.WorkOrderID), true); });
            AddAction("Remove rush", () => { foreach (WorkOrder wo in SelectedChildren<WorkOrder>()) if (MarkWorkOrderRushOrRemoveRush != null) MarkWorkOrderRushOrRemoveRush(Convert.ToInt32(wo.WorkOrderID), false); });
            AddAction("Rework", () => { foreach (WorkOrder wo in SelectedChildren<WorkOrder>()) if (ReworkWO != null) ReworkWO(wo.WorkOrderNumber, 0, 0); });
            if (CanMarkBackOrderOutSideOfShippingAllowed)
                AddAction("Back order", () => { foreach (WorkOrder wo in SelectedChildren<WorkOrder>()) if (MarkBackOrder != null) MarkBackOrder(Convert.ToInt32(wo.WorkOrderID)); });
        }

        public void DisplayLineItem(LineItem Li)
        {
            m_oLineItem = Li;
            ShowDetails("Line item " + Li.LineItemMasterNumber + "-" + Li.LineNumber, "Sales order", Li.SalesOrderNumber, "Line", Li.LineItemMasterNumber + "-" + Li.LineNumber,
                "Name", Li.LineItemMasterName, "Description", Li.Description, "Configurator", Li.ConfiguratorType);
            List<KeyValuePair<object, string[]>> rows = new List<KeyValuePair<object, string[]>>();
            foreach (WorkOrder wo in m_oDataAccess.GetWorkOrdersForLineItem(Li.LineItemID))
                rows.Add(new KeyValuePair<object, string[]>(wo, new[] { wo.WorkOrderNumber, wo.Quantity.ToString(), wo.Status.ToString() }));
            ShowChildren(new[] { "Work order", "Quantity", "Status" }, rows);
        }

        public Guid GetQuoteID()
        {
            return m_oLineItem == null ? Guid.Empty : m_oLineItem.QuoteID;
        }

        public Guid GetLineItemID()
        {
            return m_oLineItem == null ? Guid.Empty : m_oLineItem.LineItemID;
        }

        protected override void OnChildOpened(object Child)
        {
            if (DrillDown != null)
                DrillDown(DisplayOptions.WorkOrder, ((WorkOrder)Child).WorkOrderID.ToString());
        }
    }

    /// <summary>A work order with its assembly sequences; a sequence opens its level, the line item is one level up.</summary>
    public class TrackingDisplayWorkOrderControl : TrackingDisplayViewBase
    {
        private WorkOrder m_oWorkOrder;

        public event DrillUpDownEvent ClimbUp;
        public event DrillUpDownEvent2 DrillDownAssembly;
        public event DrillUpDownEvent DrillDownAssemblySequence;
        public event Action<List<int>, int> PrintPaperworkForAssm;
        public event Action<WorkOrder> WOComment;
        public event Action<int> WOContainer;
        public event Action<List<WorkOrder>> ChangeWOStatus;
        public event Action<string, int, int> ReworkAssm;
        public event Action<int, bool> MarkWorkOrderRushOrRemoveRush;
        public event Action<int> MarkBackOrder;

        public void Initialize(clsApplicationObject AppObject, TrackingDataAccess DataAccess, bool ShowAssemblies, Color AlternateRowColor, int ResolutionHeight,
            int ResolutionWidth, string FENMEROConnectionString, bool ManufacturingDetailsDisplayCosting, bool CanChangeStatus, bool ReturnTab,
            bool CanConfirmOrders, bool ConfirmationProcess, string CapacityCompareType, bool UseWorkCalendar, bool AllowBOMEditing,
            bool ReceiveReturns, bool AffirmReturns, bool UnAffirmReturns, bool AdjustReturnsPricing, bool DealerSystem,
            string TerminalServerDatabaseDirectory, bool SharedAppFolderForTerminalServices, bool ShowAssemblyDescription,
            bool CanMarkBackOrderOutSideOfShippingAllowed, bool EditWorkOrderAllowed, int ShipDateBufferDays)
        {
            m_oDataAccess = DataAccess;
            m_oAlternateRowColor = AlternateRowColor;
            AddAction("Line item", () => { if (ClimbUp != null && m_oWorkOrder != null) ClimbUp(DisplayOptions.LineItem, m_oWorkOrder.LineItemID.ToString()); });
            AddAction("Assembly", () =>
            {
                foreach (AssemblySequence sequence in SelectedChildren<AssemblySequence>())
                    if (DrillDownAssembly != null)
                        DrillDownAssembly(DisplayOptions.Assembly, m_oWorkOrder.WorkOrderID.ToString(), sequence.Assembly.AssemblyID.ToString());
            });
            AddAction("Paperwork", () =>
            {
                if (PrintPaperworkForAssm != null)
                    PrintPaperworkForAssm(SelectedChildren<AssemblySequence>().ConvertAll(s => s.AssemblySequenceID), 0);
            });
            AddAction("Comment", () => { if (WOComment != null && m_oWorkOrder != null) WOComment(m_oWorkOrder); });
            if (CanChangeStatus)
                AddAction("Change status", () => { if (ChangeWOStatus != null && m_oWorkOrder != null) ChangeWOStatus(new List<WorkOrder> { m_oWorkOrder }); });
            AddAction("Rework", () =>
            {
                foreach (AssemblySequence sequence in SelectedChildren<AssemblySequence>())
                    if (ReworkAssm != null)
                        ReworkAssm(m_oWorkOrder.WorkOrderNumber, sequence.SequenceNumber, 0);
            });
            AddAction("Rush", () => { if (MarkWorkOrderRushOrRemoveRush != null && m_oWorkOrder != null) MarkWorkOrderRushOrRemoveRush(Convert.ToInt32(m_oWorkOrder.WorkOrderID), true); });
            if (CanMarkBackOrderOutSideOfShippingAllowed)
                AddAction("Back order", () => { if (MarkBackOrder != null && m_oWorkOrder != null) MarkBackOrder(Convert.ToInt32(m_oWorkOrder.WorkOrderID)); });
        }

        public void DisplayWorkOrder(WorkOrder Wo)
        {
            m_oWorkOrder = Wo;
            ShowDetails("Work order " + Wo.WorkOrderNumber, "Work order", Wo.WorkOrderNumber, "Quantity", Wo.Quantity, "Status", Wo.Status,
                "Description", Wo.Description);
            List<KeyValuePair<object, string[]>> rows = new List<KeyValuePair<object, string[]>>();
            foreach (AssemblySequence sequence in m_oDataAccess.GetAssemblySequencesForWorkOrder(Wo.WorkOrderID))
                rows.Add(new KeyValuePair<object, string[]>(sequence, new[] { sequence.SequenceNumber.ToString(), sequence.Assembly.AssemblyName, sequence.Location }));
            ShowChildren(new[] { "Sequence", "Assembly", "Location" }, rows);
        }

        public Guid GetQuoteID()
        {
            return m_oWorkOrder == null ? Guid.Empty : m_oWorkOrder.QuoteID;
        }

        public Guid GetLineItemID()
        {
            return m_oWorkOrder == null ? Guid.Empty : m_oWorkOrder.LineItemID;
        }

        public int GetWorkOrderID()
        {
            return m_oWorkOrder == null ? 0 : Convert.ToInt32(m_oWorkOrder.WorkOrderID);
        }

        protected override void OnChildOpened(object Child)
        {
            if (DrillDownAssemblySequence != null)
                DrillDownAssemblySequence(DisplayOptions.AssemblySequence, ((AssemblySequence)Child).AssemblySequenceID.ToString());
        }
    }

    /// <summary>A shipment with its work orders; a work order opens its level.</summary>
    public class TrackingDisplayShipmentControl : TrackingDisplayViewBase
    {
        private Shipment m_oShipment;
        private Guid m_gQuoteID;

        public event DrillUpDownEvent DrillDown;

        public void Initialize(TrackingDataAccess DataAccess, Color AlternateRowColor)
        {
            m_oDataAccess = DataAccess;
            m_oAlternateRowColor = AlternateRowColor;
        }

        public void DisplayShipment(Shipment Shp)
        {
            m_oShipment = Shp;
            ShowDetails("Shipment " + Shp.ShipmentNumber, "Shipment", Shp.ShipmentNumber, "Status", Shp.Status, "Ship date", Shp.ShipDate);
            List<KeyValuePair<object, string[]>> rows = new List<KeyValuePair<object, string[]>>();
            m_gQuoteID = Guid.Empty;
            foreach (WorkOrder wo in m_oDataAccess.GetWorkOrdersForShipment(Shp.ShipmentNumber))
            {
                m_gQuoteID = wo.QuoteID;
                rows.Add(new KeyValuePair<object, string[]>(wo, new[] { wo.WorkOrderNumber, wo.Quantity.ToString(), wo.Status.ToString() }));
            }
            ShowChildren(new[] { "Work order", "Quantity", "Status" }, rows);
        }

        public Guid GetQuoteID()
        {
            return m_gQuoteID;
        }

        protected override void OnChildOpened(object Child)
        {
            if (DrillDown != null)
                DrillDown(DisplayOptions.WorkOrder, ((WorkOrder)Child).WorkOrderID.ToString());
        }
    }
}

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>An assembly sequence with its part sequences; its work order and assembly are one level up.</summary>
    public class TrackingDisplayAssemblySequenceControl : ZALDETIA.TrackingShared.TrackingDisplayViewBase
    {
        private ZALDETIA.TrackingShared.AssemblySequence m_oSequence;
        private WorkOrder m_oWorkOrder;

        public event DrillUpDownEvent ClimbUp;
        public event DrillUpDownEvent2 ClimbUp2;
        public event Action<string, int, int> Rework;
        public event Action<int, bool> MarkWorkOrderRushOrRemoveRush;
        public event Action<List<int>, int> Paperwork;

        public void Initialize(ZALDETIA.TrackingShared.TrackingDataAccess DataAccess, SchedulerConfiguration SchedulerConfig, clsApplicationObject AppObject, bool EditWorkOrderAllowed)
        {
            m_oDataAccess = DataAccess;
            m_oAlternateRowColor = SchedulerConfig.AlternateRowColor;
            AddAction("Work order", () => { if (ClimbUp != null && m_oSequence != null) ClimbUp(DisplayOptions.WorkOrder, m_oSequence.WorkOrderID.ToString()); });
            AddAction("Assembly", () =>
            {
                if (ClimbUp2 != null && m_oSequence != null)
                    ClimbUp2(DisplayOptions.Assembly, m_oSequence.WorkOrderID.ToString(), m_oSequence.Assembly.AssemblyID.ToString());
            });
            AddAction("Rework", () => { if (Rework != null && m_oSequence != null) Rework(m_oSequence.WorkOrderNumber, m_oSequence.SequenceNumber, SelectedPartSequence()); });
            AddAction("Paperwork", () => { if (Paperwork != null && m_oSequence != null) Paperwork(new List<int> { m_oSequence.AssemblySequenceID }, 0); });
        }

        private int SelectedPartSequence()
        {
            List<DataRow> rows = SelectedChildren<DataRow>();
            return rows.Count == 0 ? 0 : Convert.ToInt32(rows[0]["SequenceNumber"]);
        }

        public void DisplayAssemblySequence(ZALDETIA.TrackingShared.AssemblySequence Aseq)
        {
            m_oSequence = Aseq;
            m_oWorkOrder = m_oDataAccess.GetWorkOrderIDBased(Aseq.WorkOrderID);
            ShowDetails("Assembly sequence " + Aseq.SequenceNumber, "Work order", Aseq.WorkOrderNumber, "Sequence", Aseq.SequenceNumber,
                "Assembly", Aseq.Assembly.AssemblyName, "Location", Aseq.Location, "Sub-location", Aseq.SubLocation,
                "Rush", Aseq.Rush, "Rework", Aseq.Rework, "Reject", Aseq.Reject);
            List<KeyValuePair<object, string[]>> rows = new List<KeyValuePair<object, string[]>>();
            foreach (DataRow row in m_oDataAccess.GetPartSequencesForAssemblySequence(Aseq.AssemblySequenceID).Rows)
                rows.Add(new KeyValuePair<object, string[]>(row, new[] { Convert.ToString(row["SequenceNumber"]), Convert.ToString(row["PartCode"]) }));
            ShowChildren(new[] { "Part sequence", "Part" }, rows);
        }

        /// <summary>Selects the row of the part sequence.</summary>
        public void SelectHighlightedItemonListView(string PartCode, int PartSequenceNumber)
        {
            foreach (ListViewItem item in lvChildren.Items)
            {
                DataRow row = (DataRow)item.Tag;
                item.Selected = Convert.ToString(row["PartCode"]) == PartCode && Convert.ToInt32(row["SequenceNumber"]) == PartSequenceNumber;
            }
        }

        public Guid GetQuoteID()
        {
            return m_oWorkOrder == null ? Guid.Empty : m_oWorkOrder.QuoteID;
        }

        public Guid GetLineItemID()
        {
            return m_oSequence == null ? Guid.Empty : m_oSequence.LineItemID;
        }

        public int GetWorkOrderID()
        {
            return m_oSequence == null ? 0 : m_oSequence.WorkOrderID;
        }

        public int GetAssemblyID()
        {
            return m_oSequence == null ? 0 : m_oSequence.Assembly.AssemblyID;
        }

        public int GetAssemblySequenceID()
        {
            return m_oSequence == null ? 0 : m_oSequence.AssemblySequenceID;
        }
    }
}
