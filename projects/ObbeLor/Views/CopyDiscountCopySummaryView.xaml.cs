/*
 * Code-behind for the copy summary view, which only loads its XAML.
 */
using System.Windows;
using System.Windows.Controls;

namespace ObbeLor.Views
{
    /// <summary>
    /// Interaction logic for CopyDiscountCopySummaryView.xaml
    /// </summary>
    public partial class CopyDiscountCopySummaryView : UserControl
    {
        public CopyDiscountCopySummaryView()
        {
            InitializeComponent();
        }
    }
}
