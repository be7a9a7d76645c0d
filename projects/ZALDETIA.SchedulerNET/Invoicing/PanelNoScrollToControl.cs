/*
 * Stops the panel from scrolling when a child control gets focus by returning its current
 * location.
 */
using System.Windows.Forms;
using System.Drawing;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    public class PanelNoScrollToControl : Panel
    {
        protected override Point ScrollToControl(Control activeControl)
        {
            return DisplayRectangle.Location;
        }
    }
}
