// Stand-in for 10Tec iGrid's column pattern (see iGrid.cs): what a new column is made from.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColPattern
    {
        /// <summary>The column's key, by which its cells are found.</summary>
        public string Key { get; set; }

        public iGCellStyle CellStyle { get; set; }

        public iGColHdrStyle ColHdrStyle { get; set; }
    }
}
