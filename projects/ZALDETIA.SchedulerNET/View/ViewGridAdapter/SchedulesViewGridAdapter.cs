/*
 * Configures a grid adapter for schedule rows with the same seven-icon list as the capacity view,
 * a row formatter, and group-box handling by the grid. The row formatter reads each row's ViewItem
 * through the adapter and checks its tag's flags. It also reads BackOrderedColor from the adapter
 * to shade backordered assembly rows, so that colour must be set on the adapter for those rows to
 * stand out.
 */
using System.Drawing;
using System.Windows.Forms;

using TenTec.Windows.iGridLib;

using ZALDETIA.Controls.GroupGrid;
using TormeVex.Scheduling;

using ZALDETIA.View.Properties;
using TormeVex.Quotation;

namespace ZALDETIA.View.ViewGridAdapter
{
    public class SchedulesViewGridAdapter : ViewGridAdapter
    {
        public SchedulesViewGridAdapter(GroupGridControl Grid)
            : base(Grid)
        {
        }

        /// <summary>
        /// Sets the background of backordered rows. An unset auto-property holds default(Color),
        /// which is Color.Empty.
        /// </summary>
        public Color BackOrderedColor { get; set; }

        protected override void Init()
        {
            // Icon order fixes the indexes used in FormatValue: 4 is rush, 5 is rework and 6 is
            // rush rework.
            StatusImages = new ImageList();
            StatusImages.TransparentColor = Color.Transparent;
            StatusImages.Images.Add(Resources.XPStop);
            StatusImages.Images.Add(Resources.XPWarning);
            StatusImages.Images.Add(Resources.XPQuestion);
            StatusImages.Images.Add(Resources.XPBehindSchedule);
            StatusImages.Images.Add(Resources.XPRush);
            StatusImages.Images.Add(Resources.XPRework);
            StatusImages.Images.Add(Resources.XPRushRework);

            RowFormatter = new SchedulesViewRowFormatter(this);

            Grid.ManageGroupBox = true;
        }
        
        protected class SchedulesViewRowFormatter : IGroupGridCellFormatter
        {
            private SchedulesViewGridAdapter m_oAdapter;

            public SchedulesViewRowFormatter(SchedulesViewGridAdapter Adapter)
            {
                m_oAdapter = Adapter;
            }

            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.NONE; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                if (CurrentFormat.RowIndex >= 0)
                {
                    ViewItem item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);

                    if (item != null)
                    {
                        bool backordered = false;
                        // Only AssemblyToScheduleViewTag carries a backordered flag, so rows with
                        // any other tag type are treated as not backordered.
                        if(item.Tag is AssemblyToScheduleViewTag)
                        {
                            backordered = ((AssemblyToScheduleViewTag)item.Tag).Backordered;
                        }

                        if (!item.Tag.StartDateAutoOverRide)
                        {
                            CurrentFormat.CurrentStyle.ForegroundColor = Color.Blue;
                        }

                        // Background priority is hold yellow first, otherwise the backordered
                        // colour. The previously-purchased check runs afterwards and replaces
                        // either, so a held, previously purchased row ends up lavender.
                        if (item.Tag.Hold)
                        {
                            CurrentFormat.CurrentStyle.BackgroundColor = Color.Yellow;
                        }
                        else if (backordered)
                        {                            
                            CurrentFormat.CurrentStyle.BackgroundColor = m_oAdapter.BackOrderedColor;
                        }


                        if (item.Tag.PreviouslyPurchased)
                        {
                            CurrentFormat.CurrentStyle.BackgroundColor = Color.Lavender;
                        }
                        
                    }
                }

                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                // Rows with a negative index are passed through without an item lookup.
                if (CurrentFormat.RowIndex >= 0)
                {
                    ViewItem item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);
                    if (item != null)
                    {
                        // Rush plus rework picks icon 6, rush alone picks 4, and rework alone
                        // picks 5. With neither flag the ImageIndex is left as it came in. Unlike
                        // the capacity formatter, exceptions here propagate to the caller.
                        if (item.Tag.RushOrder)
                        {
                            if (item.Tag.Rework)
                            {
                                CurrentFormat.CurrentValue.ImageIndex = 6;
                            }
                            else
                            {
                                CurrentFormat.CurrentValue.ImageIndex = 4;
                            }
                        }
                        // Rework Order
                        else if (item.Tag.Rework)
                        {
                            CurrentFormat.CurrentValue.ImageIndex = 5;
                        }
                    }
                }

                return CurrentFormat;
            }

            #endregion
        }

    }
}
