/*
 * Shows shipping work orders in a grouped grid, where each item whose Tag is a ShippingViewTag
 * carries a work order plus hold and back-ordered flags. Init builds a 16x16 image list whose
 * order (rush, rework, reorder) the image cell formatters rely on, and installs a row formatter
 * that colours each row from its tag. GetCellFormatter picks a formatter for each column by field
 * name. The three getters pull work orders from all, checked or selected items and drop items with
 * other tags.
 */
using System.Drawing;
using System.Windows.Forms;

using TormeVex.Scheduling;
using ZALDETIA.Controls.GroupGrid;
using ZALDETIA.View.Properties;

namespace ZALDETIA.View.ViewGridAdapter
{
	public class ShippingViewGridAdapter: ViewGridAdapter
	{
		/// <summary>
		/// Background for back-ordered rows that are not on hold. The row formatter reads it each
		/// time a row is formatted, so a change shows on the next repaint.
		/// </summary>
		public Color BackOrderedColor { get; set; }

		public ShippingViewGridAdapter(GroupGridControl Grid): base(Grid) { }

		public WorkOrderList GetAllWorkOrders()
		{
			WorkOrderList Result = new WorkOrderList();
			// The `is` test is false for null tags and for other tag types, so the list can hold
			// fewer orders than the grid has items.
			Result.AddRange(GetAllItems().FindAll(item => item.Tag is ShippingViewTag).ConvertAll(item => ((ShippingViewTag) item.Tag).WorkOrder));
			return Result;
		}

		public WorkOrderList GetCheckedWorkOrders()
		{
			WorkOrderList Result = new WorkOrderList();
			Result.AddRange(GetCheckedItems().FindAll(item => item.Tag != null && item.Tag is ShippingViewTag)
								.ConvertAll(item => ((ShippingViewTag) item.Tag).WorkOrder));
			return Result;
		}

		public WorkOrderList GetSelectedWorkOrders()
		{
			WorkOrderList Result = new TormeVex.Scheduling.WorkOrderList();
			Result.AddRange(GetSelectedItems().FindAll(item => item.Tag is ShippingViewTag).ConvertAll(item => ((ShippingViewTag) item.Tag).WorkOrder));
			return Result;
		}

		protected override IGroupGridCellFormatter GetCellFormatter(ViewField field)
		{
			// Field names must match exactly and are case-sensitive. Any name not listed returns
			// null.
			IGroupGridCellFormatter Result = null;
			switch (field.Name)
			{
				case "Rework":
					Result = new ShippingViewReworkCellFormatter();
					break;
				case "Rush":
					Result = new ShippingViewRushCellFormatter();
					break;
				// This name contains a space, unlike the price and weight field names below.
				case "Quote Reordered":
					Result = new ShippingViewReorderCellFormatter();
					break;
				case "LICustomerPrice":
				case "LICustomerExtendedPrice":
				case "LIDealerExtendedPrice":
					Result = new ShippingViewPriceCellFormatter();
					break;
				case "Weight":
				case "Total Area":
				case "TotalWeight":
					Result = new ShippingViewFloatCellFormatter();
					break;
			}
			return Result;
		}

		protected override void Init()
		{
            // The order of the Add calls fixes the image indexes: rush 0, rework 1, reorder 2. The
            // rush, rework and reorder formatters set ImageIndex to these numbers, so reordering
            // the calls would show the wrong icons.
            StatusImages = new System.Windows.Forms.ImageList();
            StatusImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            StatusImages.ImageSize = new System.Drawing.Size(16, 16);
            StatusImages.Images.Add(Resources.XPRush);
            StatusImages.Images.Add(Resources.XPRework);
            StatusImages.Images.Add(Resources.XPReorder);

            AutoGroup = true;
			CheckBoxBehavior = new CheckBoxBehavior(false);
			// The row formatter holds this adapter so it can look up items by row index and read
			// BackOrderedColor.
			RowFormatter = new ShippingViewRowFormatter(this);
		}

		protected class ShippingViewPriceCellFormatter : IGroupGridCellFormatter
		{
			public CellImageDisplayStyle DisplayStyle
			{
				get { return CellImageDisplayStyle.None; }
			}

			public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
			{
				return CurrentFormat;
			}
			public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
			{
				// Doubles are formatted with "N", which adds group separators and two decimals in
				// the current culture, so 1234.5 becomes "1,234.50" under en-US.
				if (CurrentFormat.CurrentValue.Value.GetType() == typeof(double))
				{
					CurrentFormat.CurrentValue.Value = ((double)CurrentFormat.CurrentValue.Value).ToString("N");
				}
				else
				{
					double TypedValue;
					// Other values, such as numeric strings, are parsed first. If parsing fails,
					// the value stays as it was.
					if (double.TryParse(CurrentFormat.CurrentValue.Value.ToString(), out TypedValue))
					{
						CurrentFormat.CurrentValue.Value = TypedValue.ToString("N");
					}
				}
				return CurrentFormat;
			}
		}

		protected class ShippingViewReworkCellFormatter : IGroupGridCellFormatter
		{
            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.SmallImage; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }
            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                // The comparison ignores case, so "YES" and "yes" both show image 1, the rework
                // icon. Any other value sets -1. The cell text itself is not changed.
                if (CurrentFormat.CurrentValue.Value.ToString().Equals("Yes", System.StringComparison.OrdinalIgnoreCase))
                {
                    CurrentFormat.CurrentValue.ImageIndex = 1;
                }
                else
                {
                    CurrentFormat.CurrentValue.ImageIndex = -1;
                }

                return CurrentFormat;
            }
        }

        protected class ShippingViewRowFormatter : IGroupGridCellFormatter
		{
			/// <summary>
			/// The formatter keeps the adapter it was given for its whole life and does not replace
			/// it.
			/// </summary>
			public ShippingViewRowFormatter(ShippingViewGridAdapter Adapter)
			{
				m_oAdapter = Adapter;
			}

			public CellImageDisplayStyle DisplayStyle
			{
				get { return CellImageDisplayStyle.None; }
			}

			public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
			{
				// Rows with a negative index are returned without changes.
				if (CurrentFormat.RowIndex >= 0)
				{
					ViewItem Item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);
					if (Item != null)
					{
						if (Item.Tag is ShippingViewTag)
						{
							ShippingViewTag Tag = (ShippingViewTag)Item.Tag;
                            // Hold is checked first, so a row that is both on hold and
                            // back-ordered shows yellow. Rows with neither flag are set back to
                            // the grid's own back colour.
                            if (Tag.Hold)
                            {
                                CurrentFormat.CurrentStyle.BackgroundColor = Color.Yellow;
                            }
                            else if (Tag.BackOrdered)
                            {
								CurrentFormat.CurrentStyle.BackgroundColor = m_oAdapter.BackOrderedColor;
							}
							else
							{
								CurrentFormat.CurrentStyle.BackgroundColor = m_oAdapter.Grid.BackColor;
							}
						}
					}
				}
				return CurrentFormat;
			}
			public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
			{
				return CurrentFormat;
			}

			/// <summary>
			/// Holds the adapter passed to the constructor. FormatAppearance uses it for
			/// GetItemByIndex, BackOrderedColor and Grid.BackColor.
			/// </summary>
			private ShippingViewGridAdapter m_oAdapter;
		}

		protected class ShippingViewRushCellFormatter : IGroupGridCellFormatter
		{
            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.SmallImage; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }
            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                // This works like the rework formatter but sets index 0, the rush icon, on a
                // case-insensitive "Yes".
                if (CurrentFormat.CurrentValue.Value.ToString().Equals("Yes", System.StringComparison.OrdinalIgnoreCase))
                {
                    CurrentFormat.CurrentValue.ImageIndex = 0;
                }
                else
                {
                    CurrentFormat.CurrentValue.ImageIndex = -1;
                }

                return CurrentFormat;
            }
        }

		protected class ShippingViewReorderCellFormatter : IGroupGridCellFormatter
		{
            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.SmallImage; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }
            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                // This sets index 2, the reorder icon, when the value is "Yes" in any case, and -1
                // otherwise.
                if (CurrentFormat.CurrentValue.Value.ToString().Equals("Yes", System.StringComparison.OrdinalIgnoreCase))
                {
                    CurrentFormat.CurrentValue.ImageIndex = 2;
                }
                else
                {
                    CurrentFormat.CurrentValue.ImageIndex = -1;
                }

                return CurrentFormat;
            }
        }

		protected class ShippingViewFloatCellFormatter : IGroupGridCellFormatter
		{
            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.None; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }
            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                // The type test is exact, so a double value falls to the parse branch below.
                if (CurrentFormat.CurrentValue.Value.GetType() == typeof(float))
                {
                    // ".##" keeps at most two decimals and drops trailing zeros, so 12.5f becomes
                    // "12.5" and 3f becomes "3".
                    CurrentFormat.CurrentValue.Value = ((float)CurrentFormat.CurrentValue.Value).ToString(".##");
                }
                else
                {
                    float TypedValue;
                    // Non-float values are converted through their string form. If the text does
                    // not parse, the value is left unchanged.
                    if (float.TryParse(CurrentFormat.CurrentValue.Value.ToString(), out TypedValue))
                    {
                        CurrentFormat.CurrentValue.Value = TypedValue.ToString(".##");
                    }
                }
                return CurrentFormat;
            }
        }
    }
}
