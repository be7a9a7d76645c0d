// Members of the iGrid stand-in's header (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question assignment
// sets: the lines of the header, kept as settings (the headers keep the grid's own look).
using System.Drawing;
using System.Drawing.Drawing2D;

namespace TenTec.Windows.iGridLib
{
    public partial class iGHeader
    {
        public iGPenStyle SeparatingLine { get; } = new iGPenStyle(SystemColors.ControlDark, 1, DashStyle.Solid);

        public iGPenStyle VGridLinesStyle { get; } = new iGPenStyle(SystemColors.ControlDark, 1, DashStyle.Solid);

        public iGPenStyle HGridLinesStyle { get; } = new iGPenStyle(SystemColors.ControlDark, 1, DashStyle.Solid);

        /// <summary>Whether the system draws the headers.</summary>
        public bool DrawSystem { get; set; }
    }
}
