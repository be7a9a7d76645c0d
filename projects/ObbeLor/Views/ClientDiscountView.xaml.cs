/*
 * Moves keyboard focus through the client discount screen. On load, focus goes to the first
 * focusable element, and on Enter it moves from a client list item into the discount list, then
 * from a button in the discount list into the detail view.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;

namespace ObbeLor.Views
{
    /// <summary>
    /// Interaction logic for ClientDiscountView.xaml
    /// </summary>
    public partial class ClientDiscountView : UserControl
    {
        public ClientDiscountView()
        {
            InitializeComponent();
        }

        void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Asking for the next element from the control itself moves focus to the first tab
            // stop inside it.
            this.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
        }

        private void ClientListView_KeyDown(object sender, KeyEventArgs e)
        {
            if ((e.Key == Key.Return) || (e.Key == Key.Return))
            {
                // Compares the exact runtime type name, so a subclass of ListViewItem does not
                // match.
                if (Keyboard.FocusedElement.GetType().Name == "ListViewItem")
                {
                    CALLEMEXDiscountListView.Focus();
                    // Focus puts focus on the control, and MoveFocus then passes it to the first
                    // focusable element inside.
                    CALLEMEXDiscountListView.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                }
            }
        }

        private void CALLEMEXDiscountListView_KeyDown(object sender, KeyEventArgs e)
        {
            if ((e.Key == Key.Return) || (e.Key == Key.Return))
            {
                // The check matches only a focused element whose runtime type is exactly Button.
                if (Keyboard.FocusedElement.GetType().Name == "Button")
                {
                    CALLEMEXDiscountDetailsView.Focus();
                    CALLEMEXDiscountDetailsView.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                }
            }
        }
        
    }
}
