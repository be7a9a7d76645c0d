// Stand-in for 10Tec iGrid's sort item (see iGrid.cs): a column of the sort and its order.
namespace TenTec.Windows.iGridLib
{
    public class iGSortItem
    {
        public int ColIndex { get; set; }

        /// <summary>The column's key, where it was named so.</summary>
        public string ColKey { get; set; }

        public iGSortOrder SortOrder { get; set; }
    }
}
