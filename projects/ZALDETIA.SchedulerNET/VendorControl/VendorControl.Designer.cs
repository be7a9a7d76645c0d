using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.BaseControls;
using TormeVex;
using TormeVex.Inventory;

namespace ZALDETIA.VendorControl
{
    public class VendorControl : BaseControl
    {
        private TreeNode m_oRootNode;
        private TreeNode m_oSearchNode;
        private bool m_bInitialized = false;

        private System.ComponentModel.Container components = null;

        #region Public Members

        public bool EnabledAdd
        {
            get { return miNew.Enabled; }
            set { miNew.Enabled = (bool)value;  }
        }

        public bool EnabledEdit
        {
            get { return this.miEdit.Enabled; }
            set { this.miEdit.Enabled = (bool)value; }
        }

        public bool EnabledDelete
        {
            get { return this.miDelete.Enabled; }
            set { this.miDelete.Enabled = (bool)value; }
        }
        #endregion

        public VendorControl()
        {
            InitializeComponent();

            this.miNew.Text = "New Vendor";
            this.miEdit.Text = "Edit Vendor";
            this.miDelete.Text = "Delete Vendor";
            this.miSeperator.Visible = false;
            this.miNew2.Visible = false;
            this.miEdit2.Visible = false;
            this.miDelete2.Visible = false;

        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                if (components != null)
                    components.Dispose();
            base.Dispose(disposing);
        }

        protected void SetupTopLevelNode(TagObject obj, ref TreeNode node, string name)
        {
            if (node == null)
            {
                node = new TreeNode(name, 0, 0);
                TagObject nodeTag = obj;
                node.Tag = nodeTag;
                tvLeft.Nodes.Add(node);
                tvLeft.SelectedNode = (TreeNode)node;

                List<VendorLimitedInfo> lst = nodeTag.Object as List<VendorLimitedInfo>;
                if (lst != null)
                {
                    foreach (VendorLimitedInfo vInfo in lst)
                        AddTreeNode(vInfo.Name, new TagObject(vInfo.ID, vInfo), node);
                }
                else
                {
                    VendorLimitedInfo vInfo = nodeTag.Object as VendorLimitedInfo;
                    if (vInfo != null)
                    {
                        List<VendorLimitedInfo> lstVendorLimitedInfo = new List<VendorLimitedInfo>();
                        lstVendorLimitedInfo.Add(vInfo);
                        node.Tag = new TagObject(name, 0, lstVendorLimitedInfo);
                        AddTreeNode(vInfo.Name, new TagObject(vInfo.ID, vInfo), node);
                    }
                }
            }
            else
            {
                tvLeft.SelectedNode = node;
                if (((TagObject)node.Tag).Object is List<VendorLimitedInfo>)
                {
                    foreach (VendorLimitedInfo vInfo in (List<VendorLimitedInfo>)obj.Object)
                        AddVendorToList(vInfo, node);
                }
                else
                {
                    VendorLimitedInfo vInfo = ((TagObject)node.Tag).Object as VendorLimitedInfo;
                    if (vInfo != null)
                        AddVendorToList(vInfo, node);
                }
            }
        }

        public void InitializeSearchResultVendorsFromTag(TagObject obj)
        {
            if (!m_bInitialized)
            {
                m_bInitialized = true;
                Initialize(true);
            }
            SetupTopLevelNode(obj, ref m_oSearchNode, "Search Results");

            tvLeft.ExpandAll();
        }

        public void InitializeAllVendorsFromTag(TagObject obj)
        {
            if (!m_bInitialized)
            {
                m_bInitialized = true;
                Initialize(true);
            }
            SetupTopLevelNode(obj, ref m_oRootNode, "All");

            tvLeft.ExpandAll();
        }

        public void ClearSearch()
        {
            if (m_oSearchNode != null)
            {
                this.m_oSearchNode.Nodes.Clear();
                ((List<VendorLimitedInfo>)((TagObject)m_oSearchNode.Tag).Object).Clear();
            }
        }

        public void AddVendorToAllVendorList(VendorLimitedInfo vendor)
        {
            if (m_oRootNode == null)
                SetupTopLevelNode(new TagObject(vendor.ID, vendor), ref m_oRootNode, "All");
            AddVendorToList(vendor, m_oRootNode);
        }

        public void AddVendorToSearchResultList(VendorLimitedInfo vendor)
        {
            if (m_oSearchNode == null)
                SetupTopLevelNode(new TagObject(vendor.ID, vendor), ref m_oSearchNode, "Search Results");
            AddVendorToList(vendor, m_oSearchNode);
        }

        protected void AddVendorToList(VendorLimitedInfo vendor, TreeNode node)
        {
            if (node != null)
            {
                TreeNode[] nodes = node.Nodes.Find(vendor.ID.ToString(), false);
                if (nodes == null || nodes.Length == 0)
                {
                    ((List<VendorLimitedInfo>)((TagObject)node.Tag).Object).Add(vendor);
                    AddTreeNode(vendor.Name, new TagObject(vendor.ID, vendor), node);
                }
            }
        }

        protected void AddTreeNode(string text, TagObject tag, TreeNode parent)
        {
            if (parent == null)
                return;

            TreeNode newNode = new TreeNode(text, 1, 1);
            if (tag != null)
            {
                newNode.Tag = tag;
                newNode.Name = tag.ID.ToString();
            }
            else
                newNode.Name = text;
            parent.Nodes.Add(newNode);
        }

        public override void AddTreeNode(string text, object obj)
        {
            AddTreeNode(text, obj as TagObject, m_oRootNode);
        }

        public TreeNode GetNodeFromTag(TagObject tag)
        {
            TreeNode[] nodes = tvLeft.Nodes.Find(tag.ID.ToString(), true);
            if (nodes.Length != 0)
                return nodes[0];
            return null;
        }
        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // tvLeft
            // 
            this.tvLeft.LineColor = System.Drawing.Color.Black;
            // 
            // cmTreeViewLeft
            // 
            this.cmTreeViewLeft.Popup += new System.EventHandler(this.cmTreeViewLeft_Popup);
            // 
            // VendorControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "VendorControl";
            this.ResumeLayout(false);
        }
        #endregion
        private void cmTreeViewLeft_Popup(object sender, EventArgs e)
        {
            TreeNode selNode = this.tvLeft.SelectedNode;
            if (selNode != null && selNode.Parent == null) //all
            {
                this.miNew.Visible = true;
                miEdit.Visible = false;
                miDelete.Visible = false;
                miSeperator.Visible = false;
                miNew2.Visible = false;
                miEdit2.Visible = false;
                miDelete2.Visible = false;
            }
            else if (selNode == null)//nothing is selected
            {
                this.miNew.Visible = true;
                miEdit.Visible = false;
                miDelete.Visible = false;
                miSeperator.Visible = false;
                miNew2.Visible = false;
                miEdit2.Visible = false;
                miDelete2.Visible = false;
            }
            else if (selNode.Nodes.Count == 0) // user selected vendor
            {
                this.miNew.Visible = true;
                miEdit.Visible = true;
                miDelete.Visible = true;
                miSeperator.Visible = false;
                miNew2.Visible = false;
                miEdit2.Visible = false;
                miDelete2.Visible = false;
            }
        }
    }
}
