/*
 * Lists Free On Board entries and lets the user add, rename or delete them, with each action gated
 * by the user's security rights. The constructor reads three permission flags and enables the
 * matching toolbar buttons. On Load, every entry is fetched and shown, and each list item keeps
 * its FreeOnBoard object in Tag. Toolbar clicks and double-clicks go to AddData, EditData and
 * DeleteData. Each of these rechecks its flag, calls the data access object, and updates the list
 * only when the stored change reports success.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Form used to manage Free On Board entries
    /// </summary>
    public partial class FormFreeOnBoard : Form
    {
        HelpProvider hpHelpProvider;

        const string HELP_FILE_NAME = "CalnoVio.chm";
        const string HELP_FILE_TOPIC = "CalnoVio/Inventory_Manager/Free_On_Board.htm";

        private ColumnHeader colName;
        private ToolBar toolBar1;
        private ToolBarButton tbbAdd;
        private ToolBarButton tbbEdit;
        private ToolBarButton tbbDelete;

        private System.ComponentModel.Container components = null;
        private BaseDataAccess m_oDataAccess;

        private clsApplicationObject m_clsAppObject;

        /// <summary>
        /// Permission flags that start as false, so every action stays disabled until
        /// SetUserSecurity reads the user's rights.
        /// </summary>
        private bool m_bAdd;
        private bool m_bEdit;
        private ListView lstDetail;
        private bool m_bDelete;
        private SchedulerConfiguration m_oSchedulerConfig;

        public FormFreeOnBoard(Icon icon, clsApplicationObject clsAppObject, SchedulerConfiguration SchedulerConfig, BaseDataAccess DataAccess)
        {
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            m_oSchedulerConfig = SchedulerConfig;

            m_clsAppObject = clsAppObject;

            // Runs before m_oDataAccess is assigned; it calls only the static GetUserSecurity,
            // which does not need that field.
            SetUserSecurity();

            this.Icon = icon;
            m_oDataAccess = DataAccess;

        }

        #region SetUserSecurity
        private void SetUserSecurity()
        {

            // This first call applies the default false flags, so all three buttons start disabled
            // and stay disabled when there is no application object.
            SetSecurityToControl();

            // Get the security of the user
            if (m_clsAppObject != null)
            {
                // Each right is looked up by name for the current user, so these strings must
                // match the names GetUserSecurity checks.
                m_bAdd = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPFreeOnBoardAdd");
                m_bEdit = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPFreeOnBoardEdit");
                m_bDelete = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPFreeOnBoardDelete");
            }

            // Set the security to the control.
            SetSecurityToControl();

        }

        private void SetSecurityToControl()
        {
            this.tbbAdd.Enabled = m_bAdd;
            this.tbbEdit.Enabled = m_bEdit;
            this.tbbDelete.Enabled = m_bDelete;
        }
        #endregion

        /// <summary>
        /// components is disposed only on an explicit Dispose, and only when it is not null.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormFreeOnBoard));
            this.lstDetail = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.toolBar1 = new System.Windows.Forms.ToolBar();
            this.tbbAdd = new System.Windows.Forms.ToolBarButton();
            this.tbbEdit = new System.Windows.Forms.ToolBarButton();
            this.tbbDelete = new System.Windows.Forms.ToolBarButton();
            this.SuspendLayout();
            // 
            // lstDetail
            // 
            this.lstDetail.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName});
            this.lstDetail.FullRowSelect = true;
            resources.ApplyResources(this.lstDetail, "lstDetail");
            this.lstDetail.MultiSelect = false;
            this.lstDetail.Name = "lstDetail";
            this.lstDetail.UseCompatibleStateImageBehavior = false;
            this.lstDetail.View = System.Windows.Forms.View.Details;
            this.lstDetail.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstDetail_MouseDoubleClick);
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // toolBar1
            // 
            this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbbAdd,
            this.tbbEdit,
            this.tbbDelete});
            resources.ApplyResources(this.toolBar1, "toolBar1");
            this.toolBar1.Name = "toolBar1";
            this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
            // 
            // tbbAdd
            // 
            this.tbbAdd.Name = "tbbAdd";
            resources.ApplyResources(this.tbbAdd, "tbbAdd");
            // 
            // tbbEdit
            // 
            this.tbbEdit.Name = "tbbEdit";
            resources.ApplyResources(this.tbbEdit, "tbbEdit");
            // 
            // tbbDelete
            // 
            this.tbbDelete.Name = "tbbDelete";
            resources.ApplyResources(this.tbbDelete, "tbbDelete");
            // 
            // FormFreeOnBoard
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.toolBar1);
            this.Controls.Add(this.lstDetail);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormFreeOnBoard";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.FreeOnBoard_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void FreeOnBoard_Load(object sender, System.EventArgs e)
        {
            // Loading in the Load handler fills the list when the form is first shown rather than
            // at construction.
            LoadData();
        }

        private void LoadData()
        {
            List<FreeOnBoard> colFOB = m_oDataAccess.GetAllFreeOnBoard();
            // Clearing first lets LoadData run again without duplicating items.
            lstDetail.Items.Clear();
            for (int i = 0; i < colFOB.Count; i++)
            {
                FreeOnBoard aFOB = (FreeOnBoard)colFOB[i];
                ListViewItem lvItem = new ListViewItem();
                // Tag keeps the FreeOnBoard object, so EditData and DeleteData can read it back
                // from the selected item.
                lvItem.Tag = aFOB;
                lvItem.Text = aFOB.Name;
                lstDetail.Items.Add(lvItem);
            }
        }

        #region AddData

        private void AddData()
        {
            if (!m_bAdd)
                return;

            FormAddFreeOnBoard aForm = new FormAddFreeOnBoard();
            if (aForm.ShowDialog() == DialogResult.OK)
            {
                FreeOnBoard aFOB = new FreeOnBoard();
                // The entry is built with FOBID 0 and the typed name, then saved; the list item is
                // added only if the save reports success.
                aFOB.FOBID = 0;
                aFOB.Name = aForm.NameFOB;
                if (m_oDataAccess.SaveFreeOnBoard(aFOB))
                {
                    ListViewItem lvItem = new ListViewItem();
                    lvItem.Tag = aFOB;
                    lvItem.Text = aFOB.Name;
                    lstDetail.Items.Add(lvItem);
                }
            }

            // The dialog is closed and disposed whatever its result.
            aForm.Close();
            aForm.Dispose();
            aForm = null;
        }
        #endregion

        #region EditData
        private void EditData()
        {
            if (!m_bEdit)
                return;

            // The method needs both items and a selection; with no selection it does nothing.
            if (lstDetail.Items.Count > 0)
            {
                if (lstDetail.SelectedIndices.Count > 0)
                {
                    FormAddFreeOnBoard aForm = new FormAddFreeOnBoard();
                    // StatusForm is set to 1, and the current name is filled in before the dialog
                    // opens.
                    aForm.StatusForm = 1;
                    FreeOnBoard aFOB = (FreeOnBoard)lstDetail.SelectedItems[0].Tag;
                    aForm.NameFOB = aFOB.Name;
                    if (aForm.ShowDialog() == DialogResult.OK)
                    {
                        string sOldName = aFOB.Name;
                        aFOB.Name = aForm.NameFOB;
                        if (m_oDataAccess.SaveFreeOnBoard(aFOB))
                        {
                            lstDetail.SelectedItems[0].Text = aFOB.Name;
                        }
                        else
                        {
                            // Restoring the old name keeps the Tag object in line with the list
                            // text when the save fails.
                            aFOB.Name = sOldName;
                        }
                    }
                    aForm.Close();
                    aForm.Dispose();
                    aForm = null;
                }
            }
        }
        #endregion

        #region DeleteData
        private void DeleteData()
        {
            if (!m_bDelete)
                return;

            if (lstDetail.Items.Count > 0)
            {
                if (lstDetail.SelectedIndices.Count > 0)
                {
                    FreeOnBoard aFOB = (FreeOnBoard)lstDetail.SelectedItems[0].Tag;
                    // Deletion goes ahead only when IsExistFreeOnBoard returns false for this
                    // FOBID; otherwise a warning names purchase orders as the reason.
                    if (m_oDataAccess.IsExistFreeOnBoard(aFOB.FOBID) == false)
                    {

                        // The index is captured before removal to choose the next selection. With
                        // three items and index 2 removed, two remain; 2 is past the last index 1,
                        // so item 1 is selected. Removing index 0 selects the new item 0.
                        int index = lstDetail.SelectedIndices[0];

                        if (m_oDataAccess.DeleteFreeOnBoard(aFOB))
                        {
                            lstDetail.SelectedItems[0].Remove();
                            if (lstDetail.Items.Count > 0)
                            {
                                if (index <= (lstDetail.Items.Count - 1))
                                {
                                    lstDetail.Items[index].Selected = true;
                                }
                                else if ((index - 1) <= (lstDetail.Items.Count - 1))
                                {
                                    lstDetail.Items[index - 1].Selected = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        ZALDETIABox.Show("This item cannot be deleted because it is associated with existing purchase orders.", "Warning");
                    }
                }
            }
        }
        #endregion

        private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            // The handler dispatches on each button's Text, which comes from the resources, so
            // those texts must stay Add, Edit and Delete.
            if (e.Button.Text == "Add")
                AddData();
            else if (e.Button.Text == "Edit")
            {
                if (lstDetail.Items.Count > 0)
                    EditData();
            }
            else if (e.Button.Text == "Delete")
            {
                if (lstDetail.Items.Count > 0)
                    DeleteData();
            }

        }

        private void lstDetail_MouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Double-click goes through EditData, which checks m_bEdit itself, so it obeys the
            // same right as the toolbar button.
            EditData();
        }

    }
}
