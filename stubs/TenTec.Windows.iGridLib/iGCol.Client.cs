// Members of the iGrid stand-in's column (see iGrid.cs) that TorraTo's workflow tasks tab uses: how
// its rows are sorted and grouped.
namespace TenTec.Windows.iGridLib
{
    public partial class iGCol
    {
        public iGSortType SortType { get; set; }

        /// <summary>When true, iGrid.Group asks CustomGroupValue for each row's group value.</summary>
        public bool CustomGrouping { get; set; }

        /// <summary>When false, the column is hidden while the rows are grouped by it.</summary>
        public bool ShowWhenGrouped { get; set; }

        public int MinWidth
        {
            get { return m_oColumn.MinimumWidth; }
            set { m_oColumn.MinimumWidth = value; }
        }

        internal void ApplyPattern(iGColPattern pattern)
        {
            SortType = pattern.SortType;
            CustomGrouping = pattern.CustomGrouping;
            ShowWhenGrouped = pattern.ShowWhenGrouped;
            m_oColumn.Visible = pattern.Visible;
            m_oColumn.HeaderText = pattern.Text ?? pattern.Key;
        }
    }
}
