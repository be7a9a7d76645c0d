// Members of the iGrid stand-in's column pattern (see iGrid.cs) that TorraTo's workflow tasks tab
// sets: how the column sorts and groups, and its header text.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColPattern
    {
        /// <summary>Whether the user may group by the column (the stand-in has no user grouping).</summary>
        public bool AllowGrouping { get; set; } = true;

        public iGSortType SortType { get; set; }

        public bool ShowWhenGrouped { get; set; }

        public bool CustomGrouping { get; set; }

        public bool Visible { get; set; } = true;

        public string Text { get; set; }
    }
}
