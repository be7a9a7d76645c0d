using System.Windows.Forms;


namespace ZALDETIA.Controls.VirtualListView
{
    public partial class VirtualListView
    {
        /// <summary>
        /// Summary description for SelectedListViewItemCollection.
        /// </summary>
        public class SelectedListViewItemCollection : ListItemCollectionBase
        {

            /// <summary>
            /// Kept only so the collection is tied to its control.
            /// </summary>
            private VirtualListView owner;
            /// <summary>
            /// Initializes a new instance of the <see cref="SelectedListViewItemCollection"/> class.
            /// </summary>
            /// <param name="owner"></param>
            public SelectedListViewItemCollection(VirtualListView owner)
            {
                this.owner = owner;
            }

            /// <summary>
            /// Destructor for the collection class.
            /// </summary>
            ~SelectedListViewItemCollection()
            {
                owner = null;
            }
            /// <summary>
            /// The <see cref="System.Windows.Forms.ListView.ListViewItem"/> at the specified index
            /// </summary>
            /// <param name="index">0-based index into the list</param>
            public new ListViewItem this[int index]
            {
                get
                {
                    // Items are the ones added when SelectedItems was last read.
                    return ((ListViewItem)innerList[index]);
                }
            }
        }
    }
}
