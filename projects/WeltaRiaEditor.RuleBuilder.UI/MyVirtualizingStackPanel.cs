/*
 * Extends the WPF virtualizing stack panel with index-based scrolling, and it keeps an item's
 * container from being cleaned up while that rule node, or any node nested inside it, is selected.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    public class MyVirtualizingStackPanel : VirtualizingStackPanel
    {
        /// <summary>
        /// Public wrapper, since BringIndexIntoView is protected on the base panel.
        /// </summary>
        public void BringIntoView(int index)
        {
            base.BringIndexIntoView(index);
        }

        protected override void OnCleanUpVirtualizedItem(CleanUpVirtualizedItemEventArgs e)
        {
            base.OnCleanUpVirtualizedItem(e);
            // The direct cast throws if an item is not an ARuleNode, and a null item stays null.
            ARuleNode ruleNode = (ARuleNode)e.Value;

            if (ruleNode != null && !e.Cancel)
            {
                bool isSelected = ruleNode.IsSelected;

                if (!isSelected && ruleNode.IsGroup)
                {
                    // This is a depth-first walk with an explicit stack. For example, group A
                    // holding group B holding selected C pushes A's children, then B's, and finds
                    // C.
                    Stack<ObservableCollection<ARuleNode>> rulesToCheck = new Stack<ObservableCollection<ARuleNode>>();
                    rulesToCheck.Push(ruleNode.ChildRules);

                    while (rulesToCheck.Count != 0 && !isSelected)
                    {
                        ObservableCollection<ARuleNode> rulesToCheckPopped = rulesToCheck.Pop();

                        foreach (ARuleNode childRuleNode in rulesToCheckPopped)
                        {
                            if (childRuleNode.IsSelected)
                            {
                                isSelected = true;
                                // Break exits only the foreach. The while condition then ends the
                                // search.
                                break;
                            }
                            else if (childRuleNode.IsGroup)
                            {
                                rulesToCheck.Push(childRuleNode.ChildRules);
                            }
                        }
                    }
                }

                if (isSelected)
                {
                    // Cancelling keeps the container realized instead of virtualizing it away.
                    e.Cancel = true;
                }
            }
        }
    }

}
