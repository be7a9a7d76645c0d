using System.Windows;
using System.Windows.Controls;

namespace ValmeVo.Views
{
    /// <summary>
    /// Interaction logic for BidSheetDimensionsStepCallSizeView.xaml
    /// </summary>
    public partial class BidSheetDimensionsStepCallSizeView : UserControl
    {
        public BidSheetDimensionsStepCallSizeView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Link the scrollbars of the column headers and the actual cells
        /// </summary>
        private void GridCellsScroll_ScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            // Computed visibilities give the scrollbars as actually shown, not as declared in the
            // XAML.
            Visibility curHorizontalScrollBarVisibility = GridCellsScroll.ComputedHorizontalScrollBarVisibility;
            Visibility curVerticalScrollBarVisibility = GridCellsScroll.ComputedVerticalScrollBarVisibility;

            if (GridWidthHeaderScrollBar.HorizontalOffset != GridCellsScroll.HorizontalOffset)
            {
                GridWidthHeaderScrollBar.ScrollToHorizontalOffset(GridCellsScroll.HorizontalOffset);

                // If both scroll bars are visible, adding the height of a horizontal scrollbar to the bottom.  Basically just to make something in the header
                // look similar to the invisible cell for the other one
                if(curHorizontalScrollBarVisibility == Visibility.Visible && 
                    curVerticalScrollBarVisibility  == Visibility.Visible &&
                    GridCellsScroll.HorizontalOffset == GridCellsScroll.ScrollableWidth)
                {
                    // Pads the header's second column by one scrollbar height once scrolled fully
                    // right, so its last column lines up with the cells, which are narrowed by the
                    // vertical scrollbar.
                    grdWidthHeaders.ColumnDefinitions[1].Width = new GridLength(SystemParameters.HorizontalScrollBarHeight);
                }
            }
            // The height header is also re-synced at offset zero, so the reset back to the top
            // always applies.
            if (GridHeightHeaderScrollBar.VerticalOffset != GridCellsScroll.VerticalOffset || GridCellsScroll.VerticalOffset == 0)
            {
                GridHeightHeaderScrollBar.ScrollToVerticalOffset(GridCellsScroll.VerticalOffset);

                // If both scroll bars are visible, adding the height of a horizontal scrollbar to the bottom.  Basically just to make the height of the cell
                // further to the bottom directly to the left as the cells are, so that the right column will line up exactly
                if (curHorizontalScrollBarVisibility == Visibility.Visible &&
                    curVerticalScrollBarVisibility == Visibility.Visible &&
                    GridCellsScroll.VerticalOffset == GridCellsScroll.ScrollableHeight )
                {
                    // Once scrolled fully down, pads the height header by one scrollbar height so
                    // its last row lines up with the cells above the horizontal scrollbar.
                    grdHeightHeaders.RowDefinitions[1].Height = new GridLength(SystemParameters.HorizontalScrollBarHeight);
                }
            }
        }
    }
}
