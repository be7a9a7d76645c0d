using System.Windows.Controls;
using System.Windows.Input;
using WeltaRia.BusinessLogic;

namespace WeltaRia.UI
{
    /// <summary>
    /// Written from ProductTreeAndImagesControl's calls: the product tree beside the images area (WPF). Its items are the host
    /// form's TreeViewItems, each with the node's TreeNodeData in its Tag and its child nodes as its items; selecting
    /// one raises HandleSelectedItem, Enter on it raises EnterSelectedItem.
    /// </summary>
    public class ProductTreeViewControl : TreeView
    {
        public delegate void OnSelectedItemHandler(TreeNodeData oTreeNodeData, TreeViewItem TreeNode);

        /// <summary>Raised when a node is selected, with the node's data and its item.</summary>
        public event OnSelectedItemHandler HandleSelectedItem;

        /// <summary>Raised when Enter is pressed in the tree; a handler that takes it marks it handled.</summary>
        public event KeyEventHandler EnterSelectedItem;

        protected override void OnSelectedItemChanged(System.Windows.RoutedPropertyChangedEventArgs<object> e)
        {
            base.OnSelectedItemChanged(e);
            TreeViewItem oTreeNode = e.NewValue as TreeViewItem;
            if (oTreeNode != null && HandleSelectedItem != null)
            {
                HandleSelectedItem(oTreeNode.Tag as TreeNodeData, oTreeNode);
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.Key == Key.Return && EnterSelectedItem != null)
            {
                EnterSelectedItem(this, e);
                if (e.Handled)
                {
                    return;
                }
            }
            base.OnKeyDown(e);
        }

        /// <summary>Select the first node and give it the keyboard focus.</summary>
        public void SelectFirstNodeAndFocus()
        {
            TreeViewItem oFirstNode = Items.Count > 0 ? Items[0] as TreeViewItem : null;
            if (oFirstNode != null)
            {
                oFirstNode.IsSelected = true;
                oFirstNode.Focus();
            }
        }
    }
}
