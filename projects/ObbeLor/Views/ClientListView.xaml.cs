/*
 * Sorts the client list when a column header is clicked. Clicking the same header again toggles
 * the direction, and the sorted header shows an arrow template. The sorted column and its
 * direction are kept in fields between clicks. The sort is applied to the default collection view
 * of the list's items source, so anything else using that default view sees the same order.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ObbeLor.Views
{
    /// <summary>
    /// Interaction logic for ClientListView.xaml
    /// </summary>
    public partial class ClientListView : UserControl
    {
        /// <summary>
        /// Used only once _sortColumn is set, and it starts as Ascending, the enum's default value.
        /// </summary>
        private ListSortDirection _sortDirection;
        private GridViewColumnHeader _sortColumn = null;
        /// <summary>
        /// Static lock shared by all instances, so InitializeComponent calls from different threads
        /// run one at a time.
        /// </summary>
        private static object ClientListViewLock = new object();

        public ClientListView()
        {
            lock (ClientListViewLock)
            {
                InitializeComponent();
            }
        }

        private void ClientsViewClick(object sender, RoutedEventArgs e)
        {
            GridViewColumnHeader headerClicked = e.OriginalSource as GridViewColumnHeader;

            // Clicks that do not come from a header with a column, such as the filler area past
            // the last column, are ignored.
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
                    // Gives back the 20 pixels added when this column became sorted; for example,
                    // 120 wide returns to 100. It uses ActualWidth, so any resize the user made in
                    // between is kept.
                    _sortColumn.Column.Width = _sortColumn.ActualWidth - 20;
                }
                _sortColumn = headerClicked;
                _sortDirection = ListSortDirection.Ascending;

                // Adds 20 pixels to make room for the arrow template; a 100-wide column becomes
                // 120.
                headerClicked.Column.Width = headerClicked.ActualWidth + 20;
            }

            if (_sortDirection == ListSortDirection.Ascending)
            {
                headerClicked.Column.HeaderTemplate = Resources["ArrowUp"] as DataTemplate;
            }
            else
            {
                headerClicked.Column.HeaderTemplate = Resources["ArrowDown"] as DataTemplate;
            }

            string sortBy = string.Empty;

            // The sort path is taken from the column's DisplayMemberBinding; a column without a
            // Binding leaves sortBy empty.
            if (_sortColumn.Column.DisplayMemberBinding is Binding)
            {
                Binding bind = _sortColumn.Column.DisplayMemberBinding as Binding;

                sortBy = bind.Path.Path;
            }

            ICollectionView dataView = CollectionViewSource.GetDefaultView(lsvClients.ItemsSource);

            // Clearing first keeps a single sort key; otherwise earlier columns would stay ahead
            // of the new one.
            dataView.SortDescriptions.Clear();

            dataView.SortDescriptions.Add(new SortDescription(sortBy, _sortDirection));
        }

        private void lsvClients_GotFocus(object sender, RoutedEventArgs e)
        {
        }

    }
}
