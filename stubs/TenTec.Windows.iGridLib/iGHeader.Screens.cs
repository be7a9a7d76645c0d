// Members of the iGrid stand-in's header (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
namespace TenTec.Windows.iGridLib
{
    /// <summary>The header's look settings and its cells (the columns' header cells, reached through the grid they are added to).</summary>
    public partial class iGHeader
    {
        internal iGrid Owner { get; set; }

        public bool AllowPress { get; set; }

        public iGControlPaintAppearance Appearance { get; set; }

        public iGHdrHotTrackFlags HotTrackFlags { get; set; }

        public int HotTrackFlagsXPStyles { get; set; }

        public bool HotTracking { get; set; }

        public bool UseXPStyles { get; set; }

        public iGHeaderCellCollection Cells
        {
            get { return new iGHeaderCellCollection(Owner); }
        }
    }
}
