/*
 * Configures a grid adapter for purchasing rows with two status icons, a row formatter and a
 * rework column formatter. The row formatter looks up the ViewItem behind each row through the
 * adapter, colours held or previously purchased rows, and puts icon 0 on previously purchased
 * ones. The rework formatter turns a "Yes" cell into icon 1. Both formatters report IMAGE as their
 * display style, and their icon indexes depend on the order of the Add calls in Init.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.Controls.GroupGrid;
using TormeVex.Scheduling;

using ZALDETIA.View.Properties;
using TenTec.Windows.iGridLib;

namespace ZALDETIA.View.ViewGridAdapter
{
    public class PurchasingViewGridAdapter : ViewGridAdapter
    {
        public PurchasingViewGridAdapter(GroupGridControl Grid)
            : base(Grid) 
        { 
        }

        protected override void Init()
        {
            // Icon 0 is the manufactured-status image and icon 1 is the rework image. The
            // formatters below refer to them by these indexes, so the order of the Add calls must
            // be kept.
            StatusImages = new ImageList();
            StatusImages.ColorDepth = ColorDepth.Depth32Bit;
            StatusImages.Images.Add(Resources.XPMfgStatusManufactured);
            StatusImages.Images.Add(Resources.XPRework);

            RowFormatter = new PurchasingRowFormatter(this);
        }

        protected override IGroupGridCellFormatter GetCellFormatter(ViewField field)
        {
            IGroupGridCellFormatter formatter = null;

            // Only the column named exactly "Rework" gets a cell formatter; every other column
            // gets null.
            switch (field.Name)
            {
                case "Rework":
                    formatter = new PurchasingViewReworkCellFormatter(); 
                    break;
            }
            
            return formatter;
        }

        #region PurchasingRowFormatter : IGroupGridCellFormatter
        private class PurchasingRowFormatter : IGroupGridCellFormatter
            {
                private PurchasingViewGridAdapter m_oAdapter;

                public PurchasingRowFormatter(PurchasingViewGridAdapter Adapter)
                {
                    m_oAdapter = Adapter;
                }

                #region IGroupGridCellFormatter Members

                public CellImageDisplayStyle DisplayStyle
                {
                    get { return CellImageDisplayStyle.IMAGE; }
                }

                public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
                {
                    // Hold takes priority over previously purchased, so a row with both flags is
                    // yellow, not lavender.
                    ViewItem item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);
                    if (item != null)
                    {
                        if (item.Tag.Hold)
                        {
                            CurrentFormat.CurrentStyle.BackgroundColor = Color.Yellow;
                        }
                        else if (item.Tag.PreviouslyPurchased)
                        {
                            CurrentFormat.CurrentStyle.BackgroundColor = Color.Lavender;
                        }
                    }
                    return CurrentFormat;
                }

                public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
                {
                    // Only a previously purchased row sets icon 0. Other rows keep whatever
                    // ImageIndex they came with.
                    ViewItem item = m_oAdapter.GetItemByIndex(CurrentFormat.RowIndex);
                    if (item != null && item.Tag.PreviouslyPurchased)
                        CurrentFormat.CurrentValue.ImageIndex = 0;
                    return CurrentFormat;
                }

                #endregion
            }
        #endregion

        #region PurchasingViewReworkCellFormatter

        protected class PurchasingViewReworkCellFormatter : IGroupGridCellFormatter
        {

            #region IGroupGridCellFormatter Members

            public CellImageDisplayStyle DisplayStyle
            {
                get { return CellImageDisplayStyle.IMAGE; }
            }

            public GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat)
            {
                return CurrentFormat;
            }

            public GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat)
            {
				// The match ignores case, so "yes" and "YES" also show icon 1. Any other text sets
				// the index to -1 instead of leaving it unchanged.
				if (CurrentFormat.CurrentValue.Value.ToString().Equals("Yes", StringComparison.OrdinalIgnoreCase))
					CurrentFormat.CurrentValue.ImageIndex = 1;
				else
					CurrentFormat.CurrentValue.ImageIndex = -1;

                return CurrentFormat;
            }

            #endregion
        }

        #endregion


    }
}
