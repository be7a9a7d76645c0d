/*
 * Presents shipping work orders in a group grid and supplies the formatting for that display. It
 * turns grid items that carry a ShippingViewTag into WorkOrder lists for all, checked or selected
 * rows. GetCellFormatter maps specific column names to cell formatters that either show an icon
 * when the cell reads "Yes" or reformat price text. The row formatter tints back-ordered rows with
 * BackOrderedColor. The icon indices those formatters write depend on the order in which Init adds
 * images to StatusImages, so that order and the indices must change together.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.Controls.GroupGrid;
using System.Windows.Forms;
using System.Drawing;
using ZALDETIA.View.Entity;
using TormeVex.Scheduling;

namespace ZALDETIA.View.ViewGridAdapter
{
    public class ShippingViewGridAdapter : ViewGridAdapter
    {
        #region Properties

        /// <summary>
        /// The row formatter paints back-ordered rows with this colour. As an unset Color property
        /// it holds Color.Empty until a caller assigns it.
        /// </summary>
        public Color BackOrderedColor
        {
            get;
            set;
        }

        #endregion

        #region Data Accessors


        /// <summary>
        /// Keeps only items whose tag is a ShippingViewTag, casts each through WorkOrderViewTag and
        /// collects its WorkOrder into a new list. Items with any other tag or a null tag are
        /// skipped, so a grid with no such items gives an empty list.
        /// </summary>
        public WorkOrderList GetAllWorkOrders()
        {
            WorkOrderList list = new WorkOrderList();
            list.AddRange(GetAllItems().FindAll(item => item.Tag is ShippingViewTag).ConvertAll(item => ((WorkOrderViewTag)(ShippingViewTag)item.Tag).WorkOrder));
            return list;
        }

        /// <summary>
        /// Uses the same filter and conversion as GetAllWorkOrders, limited to the checked items.
        /// </summary>
        public WorkOrderList GetCheckedWorkOrders()
        {
            WorkOrderList list = new WorkOrderList();
            list.AddRange(GetCheckedItems().FindAll(item => item.Tag != null && item.Tag is ShippingViewTag).ConvertAll(item => ((WorkOrderViewTag)(ShippingViewTag)item.Tag).WorkOrder));
            return list;
        }

        /// <summary>
        /// Uses the same filter and conversion as GetAllWorkOrders, limited to the selected items.
        /// </summary>
        public WorkOrderList GetSelectedWorkOrders()
        {
            WorkOrderList list = new WorkOrderList();
            list.AddRange(GetSelectedItems().FindAll(item => item.Tag is ShippingViewTag).ConvertAll(item => ((WorkOrderViewTag)(ShippingViewTag)item.Tag).WorkOrder));
            return list;
        }

        #endregion

        #region Object Lifetime

        public ShippingViewGridAdapter(GroupGridControl Grid)
            : base(Grid)
        {
        }

        #endregion

        #region Protected Formatter Implementations
        /// <summary>
        /// Shows the XPRework icon, index 1 in Init, beside cells whose text is "Yes" in any letter
        /// case, keeping the text visible as well.
        /// </summary>
        protected class ShippingViewReworkCellFormatter : IGroupGridCellFormatter
        {
            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.text_and_image; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                if (CurrentFormat.Value.Text.Equals("Yes", StringComparison.OrdinalIgnoreCase))
                {
                    CurrentFormat.Value.ImageIndex = 1;
                }
                else
                {
                    // Setting -1 means no icon is shown for any value other than "Yes", such as
                    // "No" or an empty cell.
                    CurrentFormat.Value.ImageIndex = -1;
                }

                return CurrentFormat;
            }

            #endregion
        }

        /// <summary>
        /// Follows the same rule as the rework formatter but uses index 0, the XPRush icon.
        /// </summary>
        protected class ShippingViewRushCellFormatter : IGroupGridCellFormatter
        {
            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.text_and_image; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                if (CurrentFormat.Value.Text.Equals("Yes", StringComparison.OrdinalIgnoreCase))
                {
                    CurrentFormat.Value.ImageIndex = 0;
                }
                else
                {
                    CurrentFormat.Value.ImageIndex = -1;
                }

                return CurrentFormat;
            }

            #endregion
        }

        /// <summary>
        /// Follows the same rule but uses index 2, the XPReorder icon, for the "Quote Reordered"
        /// column.
        /// </summary>
        protected class ShippingViewReorderCellFormatter : IGroupGridCellFormatter
        {
            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.text_and_image; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                if (CurrentFormat.Value.Text.Equals("Yes", StringComparison.OrdinalIgnoreCase))
                {
                    CurrentFormat.Value.ImageIndex = 2;
                }
                else
                {
                    CurrentFormat.Value.ImageIndex = -1;
                }

                return CurrentFormat;
            }

            #endregion
        }

        /// <summary>
        /// Rewrites numeric cell text as a number with group separators and two decimals in the
        /// current culture.
        /// </summary>
        protected class ShippingViewPriceCellFormatter : IGroupGridCellFormatter
        {
            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.icon; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
                double num;
                // Parsing uses the current culture. Text that does not parse, such as an empty
                // cell, is returned unchanged. For example, under en-US "1234.5" becomes
                // "1,234.50" and "n/a" stays "n/a".
                if (Double.TryParse(CurrentFormat.Value.Text, out num))
                {
                    CurrentFormat.Value.Text = num.ToString("N");
                }
                return CurrentFormat;
            }

            #endregion
        }

        /// <summary>
        /// Colours whole rows whose tag is a ShippingViewTag by their back-order flag. It changes
        /// only the appearance and leaves values alone.
        /// </summary>
        protected class ShippingViewRowFormatter : IGroupGridCellFormatter
        {
            private ShippingViewGridAdapter m_oAdapter;

            public ShippingViewRowFormatter(ShippingViewGridAdapter Adapter)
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

                if (CurrentFormat.RowIndex >= 0)
                {
                    ViewItem Item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);
                    if (Item != null)
                    {
                        // Rows whose item has any other kind of tag keep their incoming
                        // background.
                        if (Item.Tag is ShippingViewTag)
                        {
                            ShippingViewTag SaneItem = (ShippingViewTag)Item.Tag;
                            // Both branches assign a colour, so a row that is not back-ordered is
                            // set to the grid's own background rather than keeping whatever colour
                            // came in.
                            if (SaneItem.BackOrdered)
                            {
                                CurrentFormat.Style.BackgroundColor = m_oAdapter.BackOrderedColor;
                            }
                            else
                            {
                                CurrentFormat.Style.BackgroundColor = m_oAdapter.Grid.BackColor;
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

            #endregion
        }
        #endregion

        /// <summary>
        /// Picks a column formatter by exact, case-sensitive field name. The three price columns
        /// share one formatter type, and each call builds a new instance. Any other name yields
        /// null.
        /// </summary>
        protected override IGroupGridCellFormatter GetCellFormatter(ViewField field)
        {
            IGroupGridCellFormatter formatter = null;

            switch (field.Name)
            {
                case "Rework":
                    formatter = new ShippingViewReworkCellFormatter();
                    break;

                case "Rush":
                    formatter = new ShippingViewRushCellFormatter();
                    break;

                case "Quote Reordered":
                    formatter = new ShippingViewReorderCellFormatter();
                    break;  
              
                case "LICustomerPrice":
                case "LICustomerExtendedPrice":
                case "LIDealerExtendedPrice":
                    formatter = new ShippingViewPriceCellFormatter();
                    break;

                default:
                    break;
            }

            return formatter;
        }

        /// <summary>
        /// The three images are added in the order the cell formatters rely on: 0 is rush, 1 is
        /// rework and 2 is reorder. They are fixed at 16 by 16 pixels with 32-bit colour.
        /// </summary>
        protected override void Init()
        {
            StatusImages = new ImageList();
            StatusImages.ColorDepth = ColorDepth.Depth32Bit;
            StatusImages.ImageSize = new Size(16, 16);
            StatusImages.Images.Add(Properties.Resources.XPRush);
            StatusImages.Images.Add(Properties.Resources.XPRework);
            StatusImages.Images.Add(Properties.Resources.XPReorder);

            AutoGroup = true;

            CheckBoxBehavior = new CheckBoxBehavior(false);
            // The row formatter gets this adapter so that it can read BackOrderedColor and the
            // grid's background each time a row is formatted.
            RowFormatter = new ShippingViewRowFormatter(this);
        }
    }
}
