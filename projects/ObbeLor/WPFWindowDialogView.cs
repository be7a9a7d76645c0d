/*
 * Builds the dialog body in code: wrapped text filling the space above a right-aligned row of
 * buttons, whose commands bind by name to the view model set as DataContext. Only the buttons
 * whose show flags are set are added, in positive, negative, cancel order.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using ObbeLor.ViewModels;

namespace ObbeLor
{
    /// <summary>The content of the dialog shell: the view model's text and its buttons, each shown when its flag is set.</summary>
    public class WPFWindowDialogView : UserControl
    {
        public WPFWindowDialogView(WPFWindowDialogViewModel vm)
        {
            // The Command bindings below name properties on this DataContext, so the view model
            // must expose TrueCommand, FalseCommand and CancelCommand.
            DataContext = vm;
            StackPanel buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            AddButton(buttons, vm.PositiveButtonName, vm.ShowPositiveButton, "TrueCommand");
            AddButton(buttons, vm.NegativeButtonName, vm.ShowNegativeButton, "FalseCommand");
            AddButton(buttons, vm.CancelButtonName, vm.ShowCancelButton, "CancelCommand");
            DockPanel panel = new DockPanel { Margin = new Thickness(8) };
            // The button row is docked at the bottom and added before the text, so the text block,
            // as the DockPanel's last child, fills the space that is left.
            DockPanel.SetDock(buttons, Dock.Bottom);
            panel.Children.Add(buttons);
            panel.Children.Add(new TextBlock { Text = vm.Text, TextWrapping = TextWrapping.Wrap });
            Content = panel;
        }

        private static void AddButton(Panel panel, string text, bool show, string command)
        {
            if (!show)
            {
                return;
            }
            Button button = new Button { Content = text, Margin = new Thickness(4, 8, 0, 0), MinWidth = 75 };
            button.SetBinding(Button.CommandProperty, new Binding(command));
            panel.Children.Add(button);
        }
    }
}
