/*
 * Configures a grid adapter for capacity rows: Init loads seven status icons, installs a row
 * formatter and hands group-box handling to the grid. The row formatter asks the adapter for the
 * ViewItem behind each grid row. It uses that item's tag flags to colour the row and pick a status
 * icon, whose index must match the order the icons were added in. GetCellFormatter attaches a
 * percentage formatter only to the "Percentage" and "Labor Percentage" columns, and every other
 * column gets null.
 */
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.Controls.GroupGrid;
using TenTec.Windows.iGridLib;

using ZALDETIA.View.Properties;
using TormeVex.Scheduling;

namespace ZALDETIA.View.ViewGridAdapter
{
    public class CapacityViewGridAdapter : ViewGridAdapter
    {
        public CapacityViewGridAdapter(GroupGridControl Grid)
            : base(Grid)
        {
        }

        protected override void Init()
        {
            // Icon order fixes the indexes used by CapacityViewRowFormatter.FormatValue: 0 stop, 1
            // warning, 2 question, 3 behind schedule, 4 rush, 5 rework, 6 rush rework. Inserting
            // or reordering an entry shifts those indexes.
            StatusImages = new ImageList();
            StatusImages.TransparentColor = Color.Transparent;
            StatusImages.Images.Add(Resources.XPStop);
            StatusImages.Images.Add(Resources.XPWarning);
            StatusImages.Images.Add(Resources.XPQuestion);
            StatusImages.Images.Add(Resources.XPBehindSchedule);
            StatusImages.Images.Add(Resources.XPRush);
            StatusImages.Images.Add(Resources.XPRework);
            StatusImages.Images.Add(Resources.XPRushRework);

            RowFormatter = new CapacityViewRowFormatter(this);

            Grid.ManageGroupBox = true;
        }

        protected override IGroupGridCellFormatter GetCellFormatter(ViewField field)
        {
            IGroupGridCellFormatter formatter = null;

            // Matching is by exact, case-sensitive field name.
            switch (field.Name)
            {
                case "Percentage":
                case "Labor Percentage":
                    formatter = new CapacityViewPercentageCellFormatter();
                    break;
            }

            return formatter;
        }

        protected class CapacityViewPercentageCellFormatter : IGroupGridCellFormatter
        {
            public CapacityViewPercentageCellFormatter()
            {
            
            }

            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.NONE; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {

                CurrentFormat.CurrentStyle.TextAlign = iGContentAlignment.MiddleRight;
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {

                // Values are divided by 100 because the "P2" format multiplies by 100 again. For
                // example 45.5 becomes 0.455 and is shown as 45.50 with the culture's percent sign
                // and two decimals.
                if (CurrentFormat.CurrentValue.Value.GetType() == typeof(double))
                {
                    double DoubleValue = ((double)(CurrentFormat.CurrentValue.Value));
                    DoubleValue = DoubleValue / 100.0;
                    CurrentFormat.CurrentValue.Value = DoubleValue.ToString("P2");
                }
                else
                {
                    // Values of other types, such as strings or ints, are parsed from their text.
                    // Text that does not parse as a number is left as it is.
                    double DoubleValue;
                    if (double.TryParse(CurrentFormat.CurrentValue.Value.ToString(), out DoubleValue))
                    {
                        DoubleValue = DoubleValue / 100.0;
                        CurrentFormat.CurrentValue.Value = DoubleValue.ToString("P2");
                    }
                }

                return CurrentFormat;
            }

            #endregion
        }


        protected class CapacityViewRowFormatter : IGroupGridCellFormatter
        {
            private CapacityViewGridAdapter m_oAdapter;

            public CapacityViewRowFormatter(CapacityViewGridAdapter Adapter)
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
                // Rows with a negative index are passed through without an item lookup.
                if (CurrentFormat.RowIndex >= 0)
                {
                    ViewItem item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);

                    if (item != null)
                    {
                        // The two checks are independent, so a held row whose start date is not
                        // auto-overridden gets blue text on a yellow background.
                        if (!item.Tag.StartDateAutoOverRide)
                        {
                            CurrentFormat.CurrentStyle.ForegroundColor = Color.Blue;
                        }

                        if (item.Tag.Hold)
                        {
                            CurrentFormat.CurrentStyle.BackgroundColor = Color.Yellow;
                        }
                    }
                }

                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                // Any exception raised while looking up the item or reading its tag is caught, and
                // the cell keeps the format it came in with.
                try
                {
                    if (CurrentFormat.RowIndex >= 0)
                    {
                        ViewItem item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);
                        if (item != null)
                        {
                            // Rush Order
                            if (item.Tag.RushOrder)
                            {
                                // Rush takes precedence: rush plus rework picks icon 6, rush alone
                                // picks 4, and rework alone picks 5 in the else branch. Rows with
                                // neither flag keep whatever ImageIndex they already had.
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
                }
                catch { }


                return CurrentFormat;
            }

            #endregion
        }

    }//CapacityViewGridAdapter

}
