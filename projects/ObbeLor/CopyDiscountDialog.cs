/*
 * Builds the wizard window in code, with no XAML. The wizard view model is the DataContext, and a
 * ContentControl shows its CurrentStep through implicit templates keyed by the step's view-model
 * type. A bottom row of buttons takes each button's Command from the wizard and its Visibility
 * from the current step. Closing goes from the view model's RequestClose event to Window.Close, so
 * the view model never holds the window.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using PrineDex;
using ObbeLor.ViewModels;
using ObbeLor.Views;

namespace ObbeLor
{
    /// <summary>
    /// The copy-discounts wizard's window: shows the wizard's current step (choose discounts,
    /// choose customers, copy summary) in its view, with the wizard's commands as buttons (each
    /// shown as the current step's matching Visibility says), and closes when the wizard asks.
    /// </summary>
    public class CopyDiscountDialog : Window
    {
        public CopyDiscountDialog(string connectionString, Guid userID, Guid clientID, List<ClientCompanyDiscount> discounts)
        {
            CopyDiscountWizardViewModel wizard = new CopyDiscountWizardViewModel(connectionString, userID, clientID, discounts);
            // Subscribing here lets the wizard's Close or Cancel commands shut this window.
            wizard.RequestClose += (sender, e) => Close();
            DataContext = wizard;
            Width = 700;
            Height = 500;
            // The path runs through CurrentStep, so each step change also retitles the window.
            SetBinding(TitleProperty, new Binding("CurrentStep.Title"));

            ContentControl step = new ContentControl();
            // A DataTemplateKey resource acts as an implicit template: when Content is a step of
            // this view-model type, WPF builds the paired view with that step as its DataContext.
            step.Resources.Add(new DataTemplateKey(typeof(CopyDiscountSelectDiscountViewModel)), ViewTemplate(typeof(CopyDiscountSelectDiscountView)));
            step.Resources.Add(new DataTemplateKey(typeof(CopyDiscountSelectCustomerViewModel)), ViewTemplate(typeof(CopyDiscountSelectCustomerView)));
            step.Resources.Add(new DataTemplateKey(typeof(CopyDiscountCopySummaryViewModel)), ViewTemplate(typeof(CopyDiscountCopySummaryView)));
            step.SetBinding(ContentControl.ContentProperty, new Binding("CurrentStep"));

            StackPanel buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            AddButton(buttons, "< Back", "BackCommand");
            AddButton(buttons, "Next >", "SelectCustomerCommand");
            AddButton(buttons, "Copy", "CopyDiscountsCommand");
            AddButton(buttons, "Save Results", "SaveResultsCommand");
            AddButton(buttons, "Close", "CloseCommand");
            AddButton(buttons, "Cancel", "CancelCommand");

            DockPanel panel = new DockPanel { Margin = new Thickness(8) };
            // A DockPanel fills its last child by default, so the buttons are added first and
            // docked to the bottom, and the step view takes the remaining space above them.
            DockPanel.SetDock(buttons, Dock.Bottom);
            panel.Children.Add(buttons);
            panel.Children.Add(step);
            Content = panel;
        }

        private static DataTemplate ViewTemplate(Type view)
        {
            // The factory creates a fresh instance of the view each time the template is applied.
            return new DataTemplate { VisualTree = new FrameworkElementFactory(view) };
        }

        private static void AddButton(Panel panel, string text, string command)
        {
            Button button = new Button { Content = text, Margin = new Thickness(4, 8, 0, 0), MinWidth = 75 };
            button.SetBinding(Button.CommandProperty, new Binding(command));
            // The Visibility path comes from the command name, so "SelectCustomerCommand" binds to
            // "CurrentStep.SelectCustomerVisibility".
            button.SetBinding(VisibilityProperty, new Binding("CurrentStep." + command.Replace("Command", "Visibility")));
            panel.Children.Add(button);
        }
    }
}
