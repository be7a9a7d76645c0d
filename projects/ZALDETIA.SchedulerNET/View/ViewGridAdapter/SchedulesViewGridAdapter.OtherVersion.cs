/*
 * Styles the rows of a schedule grid from each row's item tag. Init fills StatusImages with seven
 * status icons and installs a row formatter that keeps a reference back to the adapter. For each
 * cell with a non-negative row index, the formatter looks the item up through the adapter. It then
 * sets text and background colours from flags on the item's tag and picks an icon index from the
 * rush and rework flags. That index counts into the image order set in Init.
 */
using ZALDETIA.Controls.GroupGrid;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.View.ViewGridAdapter
{
    /// <summary>
    /// A view grid adapter that provides special formatting to 
    /// display a schedule.
    /// </summary>
    public class SchedulesViewGridAdapter : ViewGridAdapter
    {
        public SchedulesViewGridAdapter(GroupGridControl Grid)
            : base(Grid)
        {
            
        }

        /// <summary>
        /// The order of the images here fixes the indices that FormatValue writes: 4 is XPRush, 5
        /// is XPRework and 6 is XPRushRework. The first four images are never chosen by this
        /// formatter.
        /// </summary>
        protected override void Init()
        {
            StatusImages = new ImageList();
            StatusImages.TransparentColor = Color.Transparent;
            StatusImages.Images.Add(Properties.Resources.XPStop);
            StatusImages.Images.Add(Properties.Resources.XPWarning);
            StatusImages.Images.Add(Properties.Resources.XPQuestion);
            StatusImages.Images.Add(Properties.Resources.XPBehindSchedule);
            StatusImages.Images.Add(Properties.Resources.XPRush);
            StatusImages.Images.Add(Properties.Resources.XPRework);
            StatusImages.Images.Add(Properties.Resources.XPRushRework);

            RowFormatter = new SchedulesViewRowFormatter(this);

            Grid.ManageGroupBox = true;
        }

        protected class SchedulesViewRowFormatter : IGroupGridCellFormatter
        {
            /// <summary>
            /// The adapter is used to map a grid row index back to its ViewItem on every format
            /// call.
            /// </summary>
            SchedulesViewGridAdapter m_oAdapter;

            public SchedulesViewRowFormatter(SchedulesViewGridAdapter Adapter)
            {
                m_oAdapter = Adapter;
            }
            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.icon; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {

                // A negative row index gets no lookup and passes through unchanged. So does a row
                // whose item lookup returns null.
                if (CurrentFormat.RowIndex >= 0)
                {
                    ViewItem Item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);

                    if (Item != null)
                    {

                        // Blue text marks items whose tag does not have StartDateAutoOverRide set.
                        if (!Item.Tag.StartDateAutoOverRide)
                        {
                            CurrentFormat.Style.ForegroundColor = Color.Blue;
                        }

                        if (Item.Tag.Hold)
                        {
                            CurrentFormat.Style.BackgroundColor = Color.Yellow;
                        }

                        // This is checked after Hold, so an item that is both held and previously
                        // purchased ends up lavender, not yellow.
                        if (Item.Tag.PreviouslyPurchased)
                        {
                            CurrentFormat.Style.BackgroundColor = Color.Lavender;                           
                        }

                    }
                }
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                if (CurrentFormat.RowIndex >= 0)
                {
                    ViewItem Item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);

                    if (Item != null)
                    {
                        // Rush is tested first. Rush with rework gives 6, rush alone gives 4 and
                        // rework alone gives 5. With neither flag the incoming ImageIndex is left
                        // as it was.
                        if (Item.Tag.RushOrder)
                        {
                            if (Item.Tag.Rework)
                            {
                                CurrentFormat.Value.ImageIndex = 6;
                            }
                            else
                            {
                                CurrentFormat.Value.ImageIndex = 4;
                            }
                        }
                        else if (Item.Tag.Rework)
                        {
                            CurrentFormat.Value.ImageIndex = 5;
                        }
                    }
                }
                return CurrentFormat;
            }

            #endregion
        }
    }
}
