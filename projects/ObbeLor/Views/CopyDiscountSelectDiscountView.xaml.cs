/*
 * Sorts the discount data list by the clicked column header, keeping the current column and
 * direction in fields between clicks. A repeat click reverses the direction, and a click on a new
 * header resets it to ascending. The arrow template and the extra 20 pixels of width move to the
 * newly sorted header.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ObbeLor.Views
{
    /// <summary>
    /// Interaction logic for CopyDiscountSelectDiscountView.xaml
    /// </summary>
    public partial class CopyDiscountSelectDiscountView : UserControl
    {
        /// <summary>
        /// Meaningful only once a column has been chosen, and it defaults to Ascending.
        /// </summary>
        private ListSortDirection _sortDirection;
        private GridViewColumnHeader _sortColumn = null;

        public CopyDiscountSelectDiscountView()
        {
            InitializeComponent();
        }


        private void ClientDiscountDataViewClick(object sender, RoutedEventArgs e)
        {
            GridViewColumnHeader headerClicked = e.OriginalSource as GridViewColumnHeader;

            // Ignores anything other than a header that has a column, such as the filler space
            // after the last column.
            if (headerClicked == null || headerClicked.Column == null)
            {
                return;
            }

            if (_sortColumn == headerClicked)
            {
                _sortDirection = _sortDirection == ListSortDirection.Ascending
                    ? ListSortDirection.Descending
                    : ListSortDirection.Ascending;
            }
            else
            {
                if (_sortColumn != null)
                {
                    _sortColumn.Column.HeaderTemplate = null;
                    // Removes the 20 pixels added earlier, based on the current ActualWidth; a
                    // column now 130 wide becomes 110.
                    _sortColumn.Column.Width = _sortColumn.ActualWidth - 20;
                }
                _sortColumn = headerClicked;
                _sortDirection = ListSortDirection.Ascending;

                headerClicked.Column.Width = headerClicked.ActualWidth + 20;
            }

            if (_sortDirection == ListSortDirection.Ascending)
            {
                // The arrow templates are looked up in this control's own Resources by key.
                headerClicked.Column.HeaderTemplate = Resources["ArrowUp"] as DataTemplate;
            }
            else
            {
                headerClicked.Column.HeaderTemplate = Resources["ArrowDown"] as DataTemplate;
            }

            string sortBy = string.Empty;

            if (_sortColumn.Column.DisplayMemberBinding is Binding)
            {
                Binding bind = _sortColumn.Column.DisplayMemberBinding as Binding;

                // Sorts by the binding path of the column's DisplayMemberBinding; without a
                // Binding the property name stays empty.
                sortBy = bind.Path.Path;
            }

            ICollectionView dataView = CollectionViewSource.GetDefaultView(lsvClientDiscountData.ItemsSource);

            // Existing sort descriptions are removed first so only the clicked column orders the
            // view.
            dataView.SortDescriptions.Clear();

            dataView.SortDescriptions.Add(new SortDescription(sortBy, _sortDirection));
        }

    }
}
