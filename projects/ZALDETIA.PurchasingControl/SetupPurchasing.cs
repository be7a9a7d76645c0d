/*
 * A WinForms user control that fills itself with a PurchasingControl (a tree plus a tabstrip) and
 * turns that control's tree and tab events into purchase order load, edit, save and delete calls
 * on an IBusinessLogic. Initialize must run before any event arrives, because every handler that
 * loads, saves or deletes goes through the business logic it supplies. Editing or creating an
 * order opens an AddEditPurchaseOrder tab. That editor's own Save and Close events reach the same
 * SaveSelectedControl and CloseSelectedControl paths as the tabstrip's Save and Close events. Tree
 * nodes and tabs carry TagObjects keyed by PurchaseOrderID, and tree handlers tell order nodes
 * from others by the runtime type of the tag's object.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;

using ZALDETIA.BaseControls;
using TormeVex;
using TormeVex.Inventory;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.PurchasingControl
{
    public class SetupPurchasing : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Starts as an empty list from the constructor; Initialize replaces it with the caller's
        /// list, which becomes the object of the tree's root tag.
        /// </summary>
        private PurchaseOrderList m_alPurchaseOrders;
        /// <summary>
        /// Null until Initialize is called.
        /// </summary>
        private ZALDETIA.InventoryManager.IBusinessLogic m_oBusinessLogic;

        private PurchasingControl purchasingControl1;
        private System.ComponentModel.Container components;

        public SetupPurchasing()
        {       
            InitializeComponent();
            m_alPurchaseOrders = new PurchaseOrderList();

        }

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

        #region public functions 
        /// <summary>
        /// The root tag gets an empty ID and the order list as its object, so tree handlers see a
        /// non-PurchaseOrder object on it and decline to edit or delete it.
        /// </summary>
        public void Initialize(bool showTree, PurchaseOrderList alPurchaseOrders, ZALDETIA.InventoryManager.IBusinessLogic BusinessLogic )
        {
            m_oBusinessLogic = BusinessLogic;
            m_alPurchaseOrders = alPurchaseOrders;

            //Pass the tag with list
            TagObject oTO = new TagObject(string.Empty, m_alPurchaseOrders);

            purchasingControl1.Initialize(showTree, oTO);

        }
        #endregion 

        #region private functions

        /// <summary>
        /// Only a dirty editor prompts. Yes saves and then closes; No and Cancel both go to the
        /// else branch and close without saving.
        /// </summary>
        private void CloseSelectedControl(AddEditPurchaseOrder oAEP0)
        {
            if (oAEP0.IsDirty)
            {
                //Launch a dialog to ask wheter to save or not
                DialogResult result = ZALDETIABox.Show("Do you want to save the changes you have made?", "Confirm Close", MessageBoxButtons.YesNoCancel);

                if (result == DialogResult.Yes)
                {
                    oAEP0.Save(true);
                    purchasingControl1.CloseTabStripPanelItem();
                }
                else
                {
                    purchasingControl1.CloseTabStripPanelItem();
                }
            }
            else
            {
                purchasingControl1.CloseTabStripPanelItem();
            }


        }

        /// <summary>
        /// Returns before persisting when the editor is not validated, leaving IsDirty and
        /// IsNewItem as they were so the user can correct and save again. Clearing IsDirty after
        /// saving stops a later close from prompting. On the first save of a new order, the tab is
        /// retitled with its PONumber and a tree node is added. Clearing IsNewItem stops a second
        /// save from adding a duplicate node.
        /// </summary>
        private void SaveSelectedControl(AddEditPurchaseOrder oAEPO, PurchaseOrder original, PurchaseOrder modified)
        {
            //If the screen is not validated, we cannot save
            if (!oAEPO.IsValidated)
            {
                return;
            }

            m_oBusinessLogic.SavePurchaseOrder(original, modified);

            if (oAEPO.IsDirty)
            {
                oAEPO.IsDirty = false;
            }

            if (oAEPO.IsNewItem)
            {
                oAEPO.IsNewItem = false;
                //Set the New Title, for the tabstrip panel
                purchasingControl1.SelectedTabstripPanelItemText = modified.PONumber;
                //Add the Tree Node
                TagObject oTO2 = new TagObject(modified.PurchaseOrderID, modified);
                purchasingControl1.AddTreeNode(modified.PONumber, oTO2, string.Empty);
            }
        }

        /// <summary>
        /// The node's tag ID is used both to look for an already open tab and to load the order;
        /// the node text becomes the tab title.
        /// </summary>
        private void EditPurchaseOrder(TreeNode node)
        {

            string o0 = node.Text;
            TagObject oTag = (TagObject)node.Tag;

            // Filled through the ref argument with the position of the existing tab when
            // IsPanelItemExist returns true, then used to select that tab.
            int index = 0;

            //See if the control already exist on the tabstrip panel tab
            if (!purchasingControl1.IsPanelItemExist(oTag.ID, ref index))
            {
                PurchaseOrder po0 = m_oBusinessLogic.GetPurchaseOrder(oTag.ID);

                ArrayList alInventoryItemGroups = m_oBusinessLogic.GetAllInventoryItemGroupsTreeView();

                VendorLimitedInfoList oVendors = m_oBusinessLogic.GetAllVendorsLimitedInfo();

                //We should put a tablstrippanel of the item 
                AddEditPurchaseOrder oNewControl = new AddEditPurchaseOrder();
                // Passes true here, where the new-order path passes false, with the freshly loaded
                // order plus item groups and vendors for the editor's lists.
                oNewControl.Initialize(true, m_oBusinessLogic, po0, alInventoryItemGroups, oVendors);
                oNewControl.SaveControl += new SavePurchaseOrderHandler(OnSaveAddEditPurchaseOrder);
                oNewControl.CloseControl += new System.EventHandler(OnCloseAddEditPurchaseOrder);
                oNewControl.DirtyInput += new System.EventHandler(OnDirtyAddEditPurchaseOrder);


                // The tab's tag holds the order ID with no object, unlike tree node tags, which
                // hold the order itself.
                TagObject oTO2 = new TagObject(po0.PurchaseOrderID, null);
                purchasingControl1.AddTabStripPanelItem(o0, -1, oTO2, oNewControl);
            }
            else
            {
                purchasingControl1.SelectedTabstripPanelItem = index;
            }

        }
        #endregion

        #region handling UI events
        // handle PurchasingControl's events
        private void InitializeComponent()
        {
            this.purchasingControl1 = new PurchasingControl();
            this.SuspendLayout();
            // 
            // purchasingControl1
            // 
            this.purchasingControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.purchasingControl1.Name = "purchasingControl1";
            this.purchasingControl1.SelectedTabstripPanelItem = -1;
            this.purchasingControl1.Size = new System.Drawing.Size(472, 344);
            this.purchasingControl1.TabIndex = 0;
            this.purchasingControl1.TreeViewEditNode += new System.EventHandler(this.purchasingControl1_TreeViewEditNode);
            this.purchasingControl1.TreeViewDoubleClick += new System.EventHandler(this.purchasingControl1_TreeViewEditNode);
            this.purchasingControl1.TreeViewNewNode += new System.EventHandler(this.purchasingControl1_TreeViewNewNode);
            this.purchasingControl1.TreeViewDeleteNode += new System.EventHandler(this.purchasingControl1_TreeViewDeleteNode);
            this.purchasingControl1.TabStripPanelItemSave += new System.EventHandler(this.purchasingControl1_TabStripPanelItemSave);
            this.purchasingControl1.TabStripPanelItemClose += new System.EventHandler(this.purchasingControl1_TabStripPanelItemClose);
            // 
            // SetupPurchasing
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.purchasingControl1});
            this.Name = "SetupPurchasing";
            this.Size = new System.Drawing.Size(472, 344);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// The sender is the tree node to delete. Only nodes whose tag object is a PurchaseOrder,
        /// compared by type name, can be deleted; others, such as the root holding the list, get a
        /// warning. On Yes, the order is deleted in the business logic, any tab for that ID is
        /// closed, and the tree node is removed; No and Cancel do nothing.
        /// </summary>
        private void purchasingControl1_TreeViewDeleteNode(object sender, System.EventArgs e)
        {
            if (sender == null)
            {
                return;
            }

            TreeNode node = (TreeNode)sender;
            TagObject oTag = (TagObject)node.Tag;

            Type sourceType = oTag.Object.GetType();

            if (sourceType.Name == typeof(PurchaseOrder).Name)
            {
                PurchaseOrder vendor = (PurchaseOrder)oTag.Object;

                //Launch a dialog to ask whether to delete or not
                DialogResult result = ZALDETIABox.Show("Are sure you want to delete " + vendor.PONumber + " ?", "Confirm Delete", MessageBoxButtons.YesNoCancel);

                if (result == DialogResult.Yes)
                {
                    m_oBusinessLogic.DeletePurchaseOrder(vendor.PurchaseOrderID);
                    purchasingControl1.CloseTabStripPanelItem(vendor.PurchaseOrderID);
                    purchasingControl1.RemoveTreeNode();
                }
            }
            else
            {
                ZALDETIABox.Show("You are not able to delete this node!","Warning",MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Wired to both the edit and the double-click events. A null sender casts to a null node
        /// and returns early, and nodes whose tag object is not a PurchaseOrder are ignored.
        /// </summary>
        private void purchasingControl1_TreeViewEditNode(object sender, System.EventArgs e)
        {
            TreeNode node = (TreeNode)sender;
            if (node == null)
            {
                return;
            }

            TagObject oTag = (TagObject)node.Tag;
            Type sourceType = oTag.Object.GetType();
		
            if (sourceType.Name == typeof(PurchaseOrder).Name)
            {
                EditPurchaseOrder(node);
            }
        }

        /// <summary>
        /// The sender is the TreeView. A selected node is required, though it is not used further;
        /// the new order opens in a tab titled "[new order]" and is not added to the tree until its
        /// first successful save.
        /// </summary>
        private void purchasingControl1_TreeViewNewNode(object sender, System.EventArgs e)
        {
            if (sender == null)
            {
                return;
            }

            TreeView tv = (TreeView)sender;
            TreeNode node = tv.SelectedNode;
            if (node == null)
            {
                return;
            }

            string o0 = "[new order]";

            //Create a new Order
            PurchaseOrder po0 = new PurchaseOrder();

            ArrayList alInventoryItemGroups = m_oBusinessLogic.GetAllInventoryItemGroupsTreeView();

            VendorLimitedInfoList oVendors = m_oBusinessLogic.GetAllVendorsLimitedInfo();

            //We should put a tablstrippanel of the item 
            AddEditPurchaseOrder oNewControl = new AddEditPurchaseOrder();
            oNewControl.Initialize(false, m_oBusinessLogic, po0, alInventoryItemGroups, oVendors);
            oNewControl.SaveControl += new SavePurchaseOrderHandler(OnSaveAddEditPurchaseOrder);
            oNewControl.CloseControl += new System.EventHandler(OnCloseAddEditPurchaseOrder);
            oNewControl.DirtyInput += new System.EventHandler(OnDirtyAddEditPurchaseOrder);

            TagObject oTO2 = new TagObject(po0.PurchaseOrderID, null);
            purchasingControl1.AddTabStripPanelItem(o0, -1, oTO2, oNewControl);
        }

        /// <summary>
        /// Dispatches on the type name of the selected tab's control. Editors may prompt before
        /// closing, summaries close at once, and any other control type leaves the tab open.
        /// </summary>
        private void purchasingControl1_TabStripPanelItemClose(object sender, System.EventArgs e)
        {
            Control oControl0 = purchasingControl1.SelectedTabstripPanelItemControl();

            if (oControl0 == null)
            {
                return;
            }

            switch (oControl0.GetType().Name)
            {
                // Now, there are only PurchaseOrder
                case "AddEditPurchaseOrder":
                    AddEditPurchaseOrder oAEP0 = (AddEditPurchaseOrder)oControl0;
                    CloseSelectedControl(oAEP0);
                    break;

                case "PurchaseOrderSummary":
                    purchasingControl1.CloseTabStripPanelItem();
                    break;
                default:
                    break;

            }
        }

        /// <summary>
        /// For an editor, the editor's own Save runs first, and then its original and modified
        /// orders are persisted through SaveSelectedControl, which still refuses them if validation
        /// fails. Summary tabs and other types do nothing.
        /// </summary>
        private void purchasingControl1_TabStripPanelItemSave(object sender, System.EventArgs e)
        {

            Control oControl0 = purchasingControl1.SelectedTabstripPanelItemControl();

            if (oControl0 == null)
            {
                return;
            }

            switch (oControl0.GetType().Name)
            {
                // Now, there are only PurchaseOrder
                case "AddEditPurchaseOrder":
                    AddEditPurchaseOrder oAEP0 = (AddEditPurchaseOrder)purchasingControl1.SelectedTabstripPanelItemControl();
                    oAEP0.Save();
                    SaveSelectedControl(oAEP0, oAEP0.OriginalPurchaseOrder, oAEP0.ModifiedPurchaseOrder);
                    break;

                case "PurchaseOrderSummary":
                    break;
                default:
                    break;
            }

        }
        #endregion

        #region Handling Save or Close for PurchasingControl
        
        /// <summary>
        /// Raised by the editor itself, so the sender is cast straight to AddEditPurchaseOrder. The
        /// save prompt uses this editor's IsDirty, but CloseTabStripPanelItem is called with no
        /// argument naming this editor.
        /// </summary>
        private void OnCloseAddEditPurchaseOrder(object sender, System.EventArgs e)
        {
            AddEditPurchaseOrder oControl = (AddEditPurchaseOrder)sender;

            CloseSelectedControl(oControl);
        }

        private void OnSaveAddEditPurchaseOrder(AddEditPurchaseOrder sender, PurchaseOrder original, PurchaseOrder modified)
        {
            SaveSelectedControl(sender, original, modified);


        }

        /// <summary>
        /// Dirty state is read from IsDirty when a tab closes, so no work happens here.
        /// </summary>
        private void OnDirtyAddEditPurchaseOrder(object sender, System.EventArgs e)
        {
            
        }
        #endregion
    }

    /// <summary>
    /// The editor passes itself, so SaveSelectedControl can read and clear its IsValidated, IsDirty
    /// and IsNewItem flags, together with the order before and after editing.
    /// </summary>
    public delegate void SavePurchaseOrderHandler(AddEditPurchaseOrder sender, PurchaseOrder original, PurchaseOrder modified);
    public delegate void SavePurchaseLotHandler(AddEditPurchaseLot sender, PurchaseLot original, PurchaseLot modified);

}
