/*
 * Bundles a variance list, a LastHistory state, a list view row and purchase order details into
 * one mutable record. Each field is exposed through a plain get/set property, and both
 * constructors assign all four fields.
 */
using System.Collections;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class History
    {
        /// <summary>
        /// An untyped ArrayList, so nothing enforces the element type and readers must cast.
        /// </summary>
        ArrayList _variances;
        LastHistory _state;
        ListViewItem _item;
        PurchaseOrderInfo _purchaseOrderInfo;

        public ArrayList Variances
        {
            get { return _variances; }
            set { _variances = value; }
        }

        public LastHistory State
        {
            get { return _state; }
            set { _state = value; }
        }

        public ListViewItem Item
        {
            get { return _item; }
            set { _item = value; }
        }
        public PurchaseOrderInfo PurchaseOrderInfo
        {
            get { return _purchaseOrderInfo; }
            set { _purchaseOrderInfo = value; }
        }

        /// <summary>
        /// Starts with empty objects and LastHistory.None, so no property begins as null.
        /// </summary>
        public History()
        {
            _variances = new System.Collections.ArrayList();
            _item = new ListViewItem();
            _state = LastHistory.None;
            _purchaseOrderInfo = new PurchaseOrderInfo();
        }

        /// <summary>
        /// Keeps the given references without null checks, so a null argument leaves that property
        /// null.
        /// </summary>
        public History(ArrayList variances, LastHistory state, ListViewItem item, PurchaseOrderInfo purchaseOrder)
        {
            _variances = variances;
            _item = item;
            _state = state;
            _purchaseOrderInfo = purchaseOrder;
        }

    
    }
}
