using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Vendor = TormeVex.Inventory.Vendor;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BaseControls;
using TormeVex;
using TormeVex.DealerVendor;
using TormeVex.Inventory;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;


namespace ZALDETIA.VendorControl
{
    public class SetupVendor : System.Windows.Forms.UserControl
    {
        VendorControl vendorControl1;

        private System.ComponentModel.Container components = null;
        private SchedulerConfiguration m_oSchedulerConfig = null;
        private clsApplicationObject m_clsAppObject = null;

        bool m_bAdd = false;
        bool m_bEdit = false;
        bool m_bDelete = false;
        BaseDataAccess m_oDataAccess;

        public SetupVendor(clsApplicationObject clsAppObject, SchedulerConfiguration SchedulerConfig,
            BaseDataAccess dataAccess)
        {
            InitializeComponent();
            m_clsAppObject = clsAppObject;
            SetUserSecurity();
            m_oSchedulerConfig = SchedulerConfig;
            m_oDataAccess = dataAccess;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        private void SetUserSecurity()
        {
            SetSecurityToControl();

            if (m_clsAppObject != null)
            {
                m_bAdd = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPVendorAdd");
                m_bEdit = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPVendorEdit");
                m_bDelete = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPVendorDelete");
            }

            SetSecurityToControl();
        }

        private void SetSecurityToControl()
        {
            vendorControl1.EnabledAdd = m_bAdd;
            vendorControl1.EnabledEdit = m_bEdit;
            vendorControl1.EnabledDelete = m_bDelete;
        }

        public void Initialize(List<VendorLimitedInfo> alVendorsInfo)
        {
            vendorControl1.InitializeAllVendorsFromTag(new TagObject(0, alVendorsInfo));
        }

        public void InitializeSearch(List<VendorLimitedInfo> alVendorsInfo)
        {
            vendorControl1.InitializeSearchResultVendorsFromTag(new TagObject(0, alVendorsInfo));
        }

        public void InitializeAll(List<VendorLimitedInfo> alVendorsInfo)
        {
            Initialize(alVendorsInfo);
        }

        public void AddVendorToAllVendorList(VendorLimitedInfo vendor)
        {
            vendorControl1.AddVendorToAllVendorList(vendor);
        }

        public void AddVendorToSearchResultList(VendorLimitedInfo vendor)
        {
            vendorControl1.AddVendorToSearchResultList(vendor);
        }

        public void ClearSearch()
        {
            vendorControl1.ClearSearch();
        }

        private void CloseSelectedControl(AddEditVendor oAEV)
        {
            if (oAEV.IsDirty)
            {
                DialogResult result = ZALDETIABox.Show("Do you want to save the changes you " +
                    "have made?", "Confirm Close", MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.Yes)
                {
                    oAEV.Save(true);
                    vendorControl1.CloseTabPage();
                }
                else if (result == DialogResult.No)
                {
                    vendorControl1.CloseTabPage();
                }
            }
            else
            {
                vendorControl1.CloseTabPage();
            }
        }

        void SaveSelectedControl(AddEditVendor oAEV, Vendor modified, DealerVendorDefinition dealerVendor, DealerVendorAction action)
        {
            List<VendorTermsLimitedInfo> m_alVendorTerms = new List<VendorTermsLimitedInfo>();

            int vendorId = m_oDataAccess.SaveVendor(modified);
            if (dealerVendor != null)
            {
                m_oDataAccess.UpdateDealerVendorAssociation(vendorId, dealerVendor.ID, dealerVendor.Name, Convert.ToByte(dealerVendor.Type),
                    Convert.ToByte(dealerVendor.Status), dealerVendor.IconComp, action);
            }

            if (oAEV.IsDirty)
                oAEV.IsDirty = false;
            VendorLimitedInfo vInfo = new VendorLimitedInfo();
            vInfo.ID = modified.ID;
            vInfo.Name = modified.Name;
            TagObject tag = new TagObject(modified.ID, vInfo);
            if (oAEV.IsNewItem)
            {
                oAEV.IsNewItem = false;
                vendorControl1.SelectedTabPageText = modified.Name;
                vendorControl1.AddTreeNode(modified.Name, tag);

                oAEV.Initialize(true, modified, m_alVendorTerms, m_oDataAccess, m_oSchedulerConfig);
            }
            else
            {
                TreeNode node = vendorControl1.GetNodeFromTag(tag);
                if (node != null)
                {
                    node.Text = modified.Name;
                    vendorControl1.SelectedTabPageText = modified.Name;
                }
            }
        }

        void EditVendor(TreeNode node)
        {
            string strName = node.Text;
            TagObject obj = (TagObject)node.Tag;
            int nPosition = 0;
            if (!vendorControl1.IsPanelItemExist(obj.ID, ref nPosition))
            {
                Vendor vendor = m_oDataAccess.GetVendorInv(obj.ID);
                //load all of the vendor
                List<VendorTermsLimitedInfo> m_alVendorTerms = new List<VendorTermsLimitedInfo>();
                m_alVendorTerms = m_oDataAccess.GetAllVendorTermsComboBox();
                AddEditVendor oAEV = new AddEditVendor();
                oAEV.Initialize(true, vendor, m_alVendorTerms, m_oDataAccess, m_oSchedulerConfig);
                oAEV.SaveControl += new SaveVendorHandler(this.OnSaveAddEditVendor);
                oAEV.CloseControl += new EventHandler(this.OnCloseAddEditVendor);
                oAEV.DirtyInput += new EventHandler(this.OnDirtyAddEditVendor);

                if (m_bEdit)
                    oAEV.EnabledSave = m_bEdit;
                else
                    oAEV.EnabledSave = false;

                TagObject subObj = new TagObject(vendor.ID, null);
                vendorControl1.AddTabPage(strName, -1, subObj, oAEV);
            }
            else
            {
                vendorControl1.SelectedTabPageIndex = nPosition;
            }
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            vendorControl1 = new VendorControl();
            SuspendLayout();
            // 
            // vendorControl1
            // 
            vendorControl1.Dock = DockStyle.Fill;
            vendorControl1.EnabledAdd = true;
            vendorControl1.EnabledDelete = true;
            vendorControl1.EnabledEdit = true;
            vendorControl1.Location = new Point(0, 0);
            vendorControl1.menuCopyEnabled = true;
            vendorControl1.menuDeleteEnabled = true;
            vendorControl1.menuSaveEnabled = true;
            vendorControl1.Name = "vendorControl1";
            vendorControl1.SelectedTabPageIndex = -1;
            vendorControl1.SelectedTabPageText = "";
            vendorControl1.Size = new Size(496, 384);
            vendorControl1.TabIndex = 0;
            vendorControl1.TreeViewDoubleClick += new EventHandler(vendorControl1_TreeViewEditNode);
            vendorControl1.TreeViewNewNode += new EventHandler(vendorControl1_TreeViewNewNode);
            vendorControl1.TreeViewEditNode += new EventHandler(vendorControl1_TreeViewEditNode);
            vendorControl1.TreeViewDeleteNode += new EventHandler(vendorControl1_TreeViewDeleteNode);
            vendorControl1.TabPageSave += new EventHandler(vendorControl1_TabStripPanelItemSave);
            vendorControl1.TabPageClose += new EventHandler(vendorControl1_TabStripPanelItemClose);
            // 
            // SetupVendor
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(vendorControl1);
            Name = "SetupVendor";
            Size = new Size(496, 384);
            ResumeLayout(false);

        }
        #endregion

        private void vendorControl1_TreeViewDeleteNode(object sender, EventArgs e)
        {
            if (sender == null)
                return;

            TagObject tag = (TagObject)((TreeNode)sender).Tag;
            if (tag.Object.GetType().Name == "VendorLimitedInfo")
            {
                VendorLimitedInfo vInfo = (VendorLimitedInfo)tag.Object;
                DialogResult result = ZALDETIABox.Show("Are sure you want to delete " + vInfo.Name + " ?",
                    "Confirm Delete", MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.Yes)
                {
                    m_oDataAccess.DeleteVendor(vInfo.ID);
                    vendorControl1.CloseTabPageFromID(vInfo.ID);
                    vendorControl1.RemoveTreeNode();
                }
            }
            else
            {
                ZALDETIABox.Show("You are not able to delete this node!", "Warning", MessageBoxButtons.OK);
            }
        }

        private void vendorControl1_TreeViewEditNode(object sender, EventArgs e)
        {
            TreeNode node = (TreeNode)sender;
            if (node == null)
                return;

            TagObject obje = (TagObject)node.Tag;
            if (obje.Object.GetType().Name == "VendorLimitedInfo")
            {
                EditVendor(node);
            }
        }

        private void vendorControl1_TreeViewNewNode(object sender, EventArgs e)
        {
            if (sender == null)
                return;

            TreeView treeview = (TreeView)sender;
            TreeNode parentNode = treeview.SelectedNode;

            string strName = "[new vendor]";
            Vendor vendor = new Vendor();
            List<VendorPart> vendorParts = new List<VendorPart>();
            List<VendorTermsLimitedInfo> m_alVendorTerms = new List<VendorTermsLimitedInfo>();

            m_alVendorTerms = m_oDataAccess.GetAllVendorTermsComboBox();

            AddEditVendor oAEV = new AddEditVendor();

            oAEV.Initialize(false, vendor, m_alVendorTerms, m_oDataAccess, m_oSchedulerConfig);
            oAEV.SaveControl += new SaveVendorHandler(this.OnSaveAddEditVendor);
            oAEV.CloseControl += new EventHandler(this.OnCloseAddEditVendor);
            oAEV.DirtyInput += new EventHandler(this.OnDirtyAddEditVendor);

            TagObject obj = new TagObject(vendor.ID, null);
            vendorControl1.AddTabPage(strName, -1, obj, oAEV);
        }

        private void vendorControl1_TabStripPanelItemClose(object sender, EventArgs e)
        {
            Control control = vendorControl1.SelectedTabPageControl();
            if (control == null)
                return;

            string s = control.GetType().Name;
            switch (s)
            {
                case "AddEditVendor":
                    AddEditVendor oAEV = (AddEditVendor)control;
                    CloseSelectedControl(oAEV);
                    break;
                case "VendorSummary":
                    vendorControl1.CloseTabPage();
                    break;
            }
        }

        private void vendorControl1_TabStripPanelItemSave(object sender, EventArgs e)
        {
            Control control = vendorControl1.SelectedTabPageControl();
            if (control == null)
                return;

            string s = control.GetType().Name;
            switch (s)
            {
                case "AddEditVendor":
                    AddEditVendor oAEV = (AddEditVendor)vendorControl1.SelectedTabPageControl();
                    oAEV.Save();
                    SaveSelectedControl(oAEV, oAEV.ModifiedVendor, oAEV.DealerVendor, oAEV.DealerVendorAction);
                    break;
                case "VendorSummary":
                    break;
            }
        }

        private void OnCloseAddEditVendor(object sender, EventArgs e)
        {
            AddEditVendor oAEV = (AddEditVendor)sender;
            CloseSelectedControl(oAEV);
        }

        private void OnSaveAddEditVendor(AddEditVendor sender, Vendor modified, DealerVendorDefinition dealerVendor, DealerVendorAction action)
        {
            SaveSelectedControl(sender, modified, dealerVendor, action);
        }

        void OnDirtyAddEditVendor(object sender, EventArgs e)
        {
        }
    }
}
