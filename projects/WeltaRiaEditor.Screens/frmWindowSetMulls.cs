/*
 * Lets the user choose which mull options belong to one window set, using two list views:
 * lstMullList shows the options not yet assigned and lstMulls shows the assigned ones. Initialize
 * loads every option and the window set's current options from DataAccess, takes the assigned ones
 * out of the available list, and DisplayLists rebuilds both views from the MullList and Mulls
 * lists. The add and remove buttons move ExtensibleMull objects between those two lists and set
 * bDirty. SaveMulls replaces the stored links with the contents of Mulls. Editing or creating a
 * mull through frmMulls first offers to save pending moves through CheckDirty, then reloads both
 * lists from DataAccess.
 */
using TormeVex;
using WeltaRiaEditor.PKToolsBusinessLogic;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmWindowSetMulls : Form
    {
        #region members

        /// <summary>
        /// Column index and direction of the last column-header click. Both list views share these,
        /// so clicking column 0 in one list and then column 0 in the other toggles the order
        /// instead of resetting it.
        /// </summary>
        private int m_iColumn;
        private System.Windows.Forms.SortOrder m_eSortOrder;
        /// <summary>
        /// Value types handed to ListViewItemComparer and indexed by the clicked column; the two
        /// entries match the two columns each list view has.
        /// </summary>
        private Type[] m_oTypes;
        private int iWindowSetID;
        private EditorAppObject m_AO;
        /// <summary>
        /// Options that can still be added, shown in lstMullList.
        /// </summary>
        private List<ExtensibleMull> MullList;
        /// <summary>
        /// Working set of assigned options shown in lstMulls; SaveMulls writes exactly this list.
        /// </summary>
        private List<ExtensibleMull> Mulls;
        private List<ExtensibleMull> MOrig;
        /// <summary>
        /// Set by any move between the lists; cleared by a save or by declining the save prompt in
        /// CheckDirty.
        /// </summary>
        private bool bDirty = false;
        #endregion

        #region Constructor
        /// <summary>
        /// m_AO must be assigned before Initialize, because Initialize reads m_AO.DataAccess;
        /// InitializeComponent must run first so the list views exist when they are filled.
        /// </summary>
        public frmWindowSetMulls(int WindowSetID, EditorAppObject AO)
        {
            InitializeComponent();
            iWindowSetID = WindowSetID;
            m_AO = AO;
            if (m_AO != null && m_AO.AppIcon != null)
            {
                this.Icon = m_AO.AppIcon;
            }
            Initialize();
            bDirty = false;
        }
        #endregion

        #region Helpers

        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        private void Initialize()
        {
            m_iColumn = 0;
            m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            m_oTypes = new Type[2];
            m_oTypes[0] = typeof(string);	// first column holds strings
            m_oTypes[1] = typeof(string);	// second column holds strings
            // Removing the handlers before adding them keeps exactly one subscription when
            // Initialize runs again after a frmMulls dialog. Two subscriptions would toggle the
            // sort order twice on each click, leaving it unchanged.
            lstMullList.ColumnClick -= new System.Windows.Forms.ColumnClickEventHandler(listView1_ColumnClick);
            lstMulls.ColumnClick -= new System.Windows.Forms.ColumnClickEventHandler(listView1_ColumnClick);
            lstMullList.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(listView1_ColumnClick);
            lstMulls.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(listView1_ColumnClick);
            lstMullList.Items.Clear();
            lstMulls.Items.Clear();
            // Example: if all options have IDs 1, 2 and 3 and the window set has ID 2, MullList
            // ends with 1 and 3. The match is by MullID because the two lists come from separate
            // loads and hold different objects.
            MullList = m_AO.DataAccess.GetAllMullOptions();
            MOrig = m_AO.DataAccess.GetMullOptionsForWindowSet(iWindowSetID);
            // Copying the list means later moves change Mulls but leave MOrig as it was loaded.
            Mulls = new List<ExtensibleMull>(MOrig);
            foreach (ExtensibleMull oM1 in Mulls)
            {
                MullList.RemoveAll(x => x.MullID == oM1.MullID);
            }
            DisplayLists();
        }

        private void DisplayLists()
        {
            #region Baselist
            lstMullList.Items.Clear();
            lstMullList.BeginUpdate();
            // Dropping any comparer left from a column click means items appear in the order of
            // the underlying list rather than being re-sorted.
            lstMullList.ListViewItemSorter = null;

            foreach (ExtensibleMull item in MullList)
            {

                ListViewItem oItem = new ListViewItem(item.DisplayName);
                // The second column shows the localized name of the orientation value.
                oItem.SubItems.Add(EnumUIStaticLibrary.GetLocalizedName(item.MullOrientation, PKToolsBusinessLogic.Strings.ResourceManager));
                // The add and remove handlers read this object back and move that same reference
                // between MullList and Mulls, so List.Remove and Contains find it.
                oItem.Tag = item;
                lstMullList.Items.Add(oItem);
            }
            lstMullList.EndUpdate();
            #endregion
            #region Mulls
            lstMulls.Items.Clear();
            lstMulls.BeginUpdate();
            lstMulls.ListViewItemSorter = null;

            foreach (ExtensibleMull item in Mulls)
            {

                ListViewItem oItem = new ListViewItem(item.DisplayName);
                oItem.SubItems.Add(EnumUIStaticLibrary.GetLocalizedName(item.MullOrientation, PKToolsBusinessLogic.Strings.ResourceManager));
                oItem.Tag = item;
                lstMulls.Items.Add(oItem);

            }
            lstMulls.EndUpdate();
            #endregion
        }
        #endregion

        /// <summary>
        /// Initialize runs even when nothing was selected, so the lists are always reloaded from
        /// DataAccess after this button is used.
        /// </summary>
        private void butEdit2_Click(object sender, EventArgs e)
        {
            CheckDirty();
            if (lstMulls.SelectedItems.Count > 0)
            {
                ExtensibleMull om2 = (ExtensibleMull)lstMulls.SelectedItems[0].Tag;
                frmMulls oM = new frmMulls(iWindowSetID, m_AO, om2);
                oM.ShowDialog(this);
            }
            Initialize();
        }
        /// <summary>
        /// Opens frmMulls without an existing mull, then reloads both lists so a newly created
        /// option can appear.
        /// </summary>
        private void butAddMull_Click(object sender, EventArgs e)
        {
            CheckDirty();
            frmMulls oM = new frmMulls(iWindowSetID, m_AO);
            oM.ShowDialog(this);
            Initialize();
        }

        /// <summary>
        /// Items are copied inside the loop and MullList is cleared only after it, because changing
        /// a List while a foreach enumerates it throws.
        /// </summary>
        private void butAddAll_Click(object sender, EventArgs e)
        {
            bDirty = true;
            foreach(ExtensibleMull em in MullList)
            {
                Mulls.Add(em);
            }
            MullList.Clear();
            DisplayLists();
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            // DisplayLists rebuilds every ListViewItem, so the previous selection is lost; the
            // moved objects are remembered in oSelected and selected again in lstMulls by
            // reference, and the last match is scrolled into view.
            if (lstMullList.SelectedItems != null && lstMullList.SelectedItems.Count > 0)
            {
                // build a list to re-select afterwards
                List<ExtensibleMull> oSelected = new List<ExtensibleMull>(lstMullList.SelectedItems.Count);
                foreach (ListViewItem item in lstMullList.SelectedItems)
                {
                    ExtensibleMull em = (ExtensibleMull)item.Tag;
                    Mulls.Add(em);
                    MullList.Remove(em);
                    oSelected.Add(em);
                }

                // rebuild list views
                DisplayLists();
                bDirty = true;
                lstMulls.ListViewItemSorter = null;
                lstMulls.SelectedItems.Clear();
                lstMullList.SelectedItems.Clear();
                // re-select wherever possible
                ListViewItem oItemToMakeVisible = null;
                foreach (ListViewItem item in lstMulls.Items)
                {
                    if (oSelected.Contains((ExtensibleMull)item.Tag))
                    {
                        item.Selected = true;
                        oItemToMakeVisible = item;
                    }
                }

                if (oItemToMakeVisible != null)
                {
                    oItemToMakeVisible.EnsureVisible();
                }
            }
        }

        /// <summary>
        /// Mirror of butAdd_Click: moves the selected assigned options back to the available list
        /// and re-selects them there.
        /// </summary>
        private void butRemove_Click(object sender, EventArgs e)
        {
            if (lstMulls.SelectedItems != null && lstMulls.SelectedItems.Count > 0)
            {
                // build a list to re-select afterwards
                List<ExtensibleMull> oSelected = new List<ExtensibleMull>(lstMulls.SelectedItems.Count);
                foreach (ListViewItem item in lstMulls.SelectedItems)
                {
                    ExtensibleMull em = (ExtensibleMull)item.Tag;
                    MullList.Add(em);
                    Mulls.Remove(em);
                    oSelected.Add(em);
                }

                // rebuild list views
                DisplayLists();
                bDirty = true;
                lstMullList.ListViewItemSorter = null;
                lstMulls.SelectedItems.Clear();
                lstMullList.SelectedItems.Clear();
                // re-select wherever possible
                ListViewItem oItemToMakeVisible = null;
                foreach (ListViewItem item in lstMullList.Items)
                {
                    if (oSelected.Contains((ExtensibleMull)item.Tag))
                    {
                        item.Selected = true;
                        oItemToMakeVisible = item;
                    }
                }

                if (oItemToMakeVisible != null)
                {
                    oItemToMakeVisible.EnsureVisible();
                }
            }
        }

        /// <summary>
        /// Moves every assigned option back to the available list, clearing Mulls only after the
        /// loop has finished.
        /// </summary>
        private void butRemoveAll_Click(object sender, EventArgs e)
        {
            bDirty = true;
            foreach (ExtensibleMull item in Mulls)
            {
                MullList.Add(item);
            }
            Mulls.Clear();
            DisplayLists();
        }

        /// <summary>
        /// Replaces the links rather than merging them: all links for this window set are cleared,
        /// then one GenericIDToID pair (MullID, window set ID) is added per entry in Mulls. If
        /// Mulls is empty, the window set ends with no mulls.
        /// </summary>
        private void SaveMulls()
        {
            m_AO.DataAccess.ClearMullOptionToWindowSet(new List<int> { iWindowSetID });
            GenericIDToIDList oGTi = new GenericIDToIDList();
            foreach (ExtensibleMull m in Mulls)
            {
                oGTi.Add(new GenericIDToID(m.MullID,iWindowSetID));                
            }
            m_AO.DataAccess.AddMullOptionToWindowSet(oGTi);
            bDirty = false;
            MessageBox.Show(this, Strings.SuccessfullySaved,this.Text);
        }
        private void butSave_Click(object sender, EventArgs e)
        {
            SaveMulls();
        }

        private void butCancel_Click(object sender, EventArgs e)
        {
            // Closes the modal dialog with OK without saving and without consulting bDirty.
            this.DialogResult = DialogResult.OK;
        }
        // see whether this is a repeat mouse click on the
        // same column as last time
        private void listView1_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            Type type = m_oTypes[e.Column];

            // Example: the first click on column 1 sorts it ascending, a second click on column 1
            // sorts it descending, and a click on column 0 then sorts ascending again.
            if (e.Column != m_iColumn)
            {
                // set column to sort by and default sort order
                m_iColumn = e.Column;
                m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            }
            else
            {
                // toggle sort order
                if (m_eSortOrder == System.Windows.Forms.SortOrder.Ascending)
                    m_eSortOrder = System.Windows.Forms.SortOrder.Descending;
                else
                    m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
            }
            // Set the ListViewItemSorter property to a new ListViewItemComparer 
            // object. Setting this property immediately sorts the 
            // ListView using the ListViewItemComparer object.
            ((System.Windows.Forms.ListView)sender).ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, type);
        }

        /// <summary>
        /// Answering No clears the flag without saving, so the Initialize that follows in both
        /// callers reloads from DataAccess and drops the unsaved moves.
        /// </summary>
        private void CheckDirty()
        {
            if (bDirty)
            {
                if (MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    SaveMulls();
                }
                else
                {
                    bDirty = false;
                }
            }
        }

        /// <summary>
        /// Edit is enabled only for exactly one selection, which matches butEdit2_Click using only
        /// the first selected item.
        /// </summary>
        private void lstMulls_SelectedIndexChanged(object sender, EventArgs e)
        {
            butEdit2.Enabled = lstMulls.SelectedItems.Count == 1;
        }
    }
}
