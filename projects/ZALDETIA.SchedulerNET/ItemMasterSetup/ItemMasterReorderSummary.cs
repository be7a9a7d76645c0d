// Written from its callers (SetupItemMaster, its "Inventory Management" tab).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// The items at or below their reorder point, read in the background; opening the selected rows
    /// hands them to the host, which opens an editor for each.
    /// </summary>
    public class ItemMasterReorderSummary : UserControl
    {
        public delegate void OpenItemMaster(List<InventoryItem> oInventoryItemList);

        public event OpenItemMaster OnOpenItemMaster;
        /// <summary>Declared for the host (SetupItemMaster hands it on); no written line of the summary raises it.</summary>
        public event DisplayPurchaseOrderHandler DisplayPurchaseOrderEvent;

        private readonly BaseDataAccess m_oDA;
        private readonly ListView lvItems = new ListView();
        private readonly Label lblStatus = new Label();
        private BackgroundWorker m_oLoader;

        public ItemMasterReorderSummary(clsApplicationObject clsAppObject, SchedulerConfiguration schedulerConfig, BaseDataAccess dataAccess)
        {
            m_oDA = dataAccess;
            lvItems.Dock = DockStyle.Fill;
            lvItems.View = System.Windows.Forms.View.Details;
            lvItems.FullRowSelect = true;
            lvItems.Columns.Add("Part", 120);
            lvItems.Columns.Add("Description", 220);
            lvItems.Columns.Add("Below reorder point", 120);
            lvItems.DoubleClick += (s, e) => OpenSelected();
            lblStatus.Dock = DockStyle.Bottom;
            lblStatus.Height = 18;
            Controls.Add(lvItems);
            Controls.Add(lblStatus);
        }

        /// <summary>Starts reading the list; a read already running is cancelled first.</summary>
        public void Initialize()
        {
            CancelBackgroundTasks();
            lvItems.Items.Clear();
            lblStatus.Text = "Loading...";
            m_oLoader = new BackgroundWorker { WorkerSupportsCancellation = true };
            m_oLoader.DoWork += (s, e) => e.Result = m_oDA.GetInventoryItemsBelowReorderPoint();
            m_oLoader.RunWorkerCompleted += OnLoaded;
            m_oLoader.RunWorkerAsync();
        }

        public void CancelBackgroundTasks()
        {
            if (m_oLoader != null)
            {
                m_oLoader.RunWorkerCompleted -= OnLoaded;
                m_oLoader.CancelAsync();
                m_oLoader = null;
            }
        }

        private void OnLoaded(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                lblStatus.Text = "The items below their reorder point could not be read: " + e.Error.Message;
                return;
            }
            foreach (InventoryItem item in (List<InventoryItem>)e.Result)
                lvItems.Items.Add(new ListViewItem(new[] { item.Code, item.Description, item.QtyBelowReorderPoint.ToString() }) { Tag = item });
            lblStatus.Text = lvItems.Items.Count + " item(s)";
        }

        private void OpenSelected()
        {
            List<InventoryItem> items = new List<InventoryItem>();
            foreach (ListViewItem row in lvItems.SelectedItems)
                items.Add((InventoryItem)row.Tag);
            if (items.Count > 0 && OnOpenItemMaster != null)
                OnOpenItemMaster(items);
        }
    }
}
