/*
 * Event data for a double-click on a grid cell. It extends the standard cell event arguments,
 * which hold the column and row index, with three string identifiers for the row type, the row's
 * item and the column's item.
 */
namespace ZALDETIA.BOMGenerator.GUI
{
    public class GridCellDoubleClickedEventArgs
        : System.Windows.Forms.DataGridViewCellEventArgs
    {
        public GridCellDoubleClickedEventArgs(int columnindex, int rowindex)
            : base(columnindex, rowindex)
        {

        }

        /// <summary>
        /// This constructor chains to the index-only one, so the base coordinates are set first.
        /// The three setters accept any value, including null.
        /// </summary>
        public GridCellDoubleClickedEventArgs(int columnindex, int rowindex, 
            string rowtype, string rowitemid, string columnitemid)
            : this(columnindex, rowindex)
        {
            this.RowType = rowtype;
            this.RowItemID = rowitemid;
            this.ColumnItemID = columnitemid;
        }

        private string sRowType;
        public string RowType
        {
            get { return this.sRowType; }
            set { this.sRowType = value; }
        }

        private string sRowItemID;
        public string RowItemID
        {
            get { return this.sRowItemID; }
            set { this.sRowItemID = value; }
        }

        private string sColumnItemID;
        public string ColumnItemID
        {
            get { return this.sColumnItemID; }
            set { this.sColumnItemID = value; }
        }
    }
}
