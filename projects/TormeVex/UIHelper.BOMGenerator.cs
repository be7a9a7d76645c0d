using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>The forms' scaling help (ZALDETIA.BOMGenerator.GUI, WeltaRiaEditor.RuleBuilder.UI and ZALDETIA.SchedulerNET call it through TormeVex).</summary>
    public static partial class UIHelper
    {
        /// <summary>
        /// Scales what a form's own scaling leaves as it was: the column widths of its list views
        /// and grids, by the horizontal factor.
        /// </summary>
        public static void ScaleRemainingControls(Control Parent, SizeF Factor)
        {
            foreach (Control control in Parent.Controls)
            {
                ListView list = control as ListView;
                if (list != null)
                    foreach (ColumnHeader column in list.Columns)
                        column.Width = (int)(column.Width * Factor.Width);
                DataGridView grid = control as DataGridView;
                if (grid != null)
                    foreach (DataGridViewColumn column in grid.Columns)
                        column.Width = (int)(column.Width * Factor.Width);
                ScaleRemainingControls(control, Factor);
            }
        }
    }
}
