/*
 * Code-behind for the customer selection view, which only loads its XAML.
 */
using System.Windows;
using System.Windows.Controls;

namespace ObbeLor.Views
{
    /// <summary>
    /// Interaction logic for CopyDiscountSelectCustomerView.xaml
    /// </summary>
    public partial class CopyDiscountSelectCustomerView : UserControl
    {
        public CopyDiscountSelectCustomerView()
        {
            InitializeComponent();
        }
    }
}
