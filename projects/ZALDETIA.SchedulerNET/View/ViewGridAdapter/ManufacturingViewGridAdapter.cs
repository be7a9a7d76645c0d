/*
 * Configures a grid adapter with no row formatter and a CheckBoxBehavior built with true. No
 * status icons or cell formatters are set here.
 */
using ZALDETIA.Controls.GroupGrid;
using TormeVex.Scheduling;
using TenTec.Windows.iGridLib;

namespace ZALDETIA.View.ViewGridAdapter
{
    public class ManufacturingViewGridAdapter : ViewGridAdapter
    {
        public ManufacturingViewGridAdapter(GroupGridControl Grid)
            : base(Grid)
        {
        }

        protected override void Init()
        {
            RowFormatter = null;
            CheckBoxBehavior = new CheckBoxBehavior(true);
        }
    }
}
