using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>Written from its caller (ZALDETIA.SchedulerNET.ShippingRevised's RemoveWorkOrders): a grid's scaling.</summary>
    public static partial class UIHelper
    {
        /// <summary>Scales the grid's column widths by the horizontal factor, which the form's own scaling leaves as they were.</summary>
        public static void ScaleDataGridView(DataGridView Grid, SizeF Factor)
        {
            foreach (DataGridViewColumn column in Grid.Columns)
                column.Width = (int)(column.Width * Factor.Width);
        }
    }
}
