using System.Windows;
using System.Windows.Controls;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// The container of a rule or group in the rule view (RuleView makes one for each item; no project
    /// holds it): a tree item whose own child items are rule view items too, so that the view finds
    /// the item under the pointer at any depth.
    /// </summary>
    public class RuleViewItem : TreeViewItem
    {
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RuleViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RuleViewItem;
        }
    }
}
