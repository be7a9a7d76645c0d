// Measure stand-in (h580): only the members of 229's AddEditItemMaster that SetupItemMaster calls,
// so SetupItemMaster can be measured before h579 brings the real editor in. The coordinator drops
// this folder at the merge.
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    public delegate void SaveItemMasterHandler(AddEditItemMaster sender, InventoryItem original, InventoryItem modified);

    public partial class AddEditItemMaster : UserControl
    {
        private InventoryItem m_oItemMaster, m_oOrigItemMaster;

        public event SaveItemMasterHandler SaveControl;
        public event EventHandler CloseControl;
        public event EventHandler DirtyInput;
        public event ShowJournalHandler ShowJournal;
        public event ShowChartHandler ShowChart;
        public event SelectedDefaultLocationHandler SelectedDefaultLocation;

        public AddEditItemMaster(clsApplicationObject clsAppObject, SchedulerConfiguration SchConfig) { }

        public void Initialize(bool editItemMaster, InventoryItem itemMaster, List<InventoryItemGroup> groups, BaseDataAccess DataAccess)
        {
            Initialize(editItemMaster, itemMaster, groups, DataAccess, false);
        }

        public void Initialize(bool editItemMaster, InventoryItem itemMaster, List<InventoryItemGroup> groups, BaseDataAccess DataAccess, bool IsCopyLocation)
        {
            IsNewItem = !editItemMaster;
            m_oItemMaster = itemMaster;
            m_oOrigItemMaster = itemMaster;
        }

        public bool isHaveLocation => m_oItemMaster != null && m_oItemMaster.ItemLocations != null && m_oItemMaster.ItemLocations.Count > 0;
        public bool IsDirty { get; set; }
        public bool IsNewItem { get; set; }
        public bool UserCanSave { get; set; }
        public InventoryItem OriginalItem => m_oOrigItemMaster;
        public InventoryItem ModifiedItem => m_oItemMaster;

        public bool Save() { return Save(false); }

        public bool Save(bool sendEvent)
        {
            if (sendEvent && SaveControl != null)
                SaveControl(this, m_oOrigItemMaster, m_oItemMaster);
            return true;
        }
    }
}
