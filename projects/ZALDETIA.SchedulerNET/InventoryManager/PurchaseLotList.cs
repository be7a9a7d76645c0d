using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// A list of PurchaseLots
    /// </summary>
    /// <remarks>
    /// <para>This class is a strongly typed list of <see cref="ZALDETIA.InventoryManager.PurchaseLot"/>.</para>
    /// </remarks>
    public class PurchaseLotList : List<PurchaseLot>
    {
        /// <summary>
        /// The totals are plain stored values. They are not computed from the lots in the list.
        /// </summary>
        private double m_fTotalQtyOrdered = 0;
        private double m_fTotalQtyReceived = 0;

        // default constructor
        public PurchaseLotList()
        {
           m_fTotalQtyOrdered = 0;
           m_fTotalQtyReceived = 0;
        }

        public double TotalQtyOrdered
        {
            get { return m_fTotalQtyOrdered; }
            set { m_fTotalQtyOrdered = value; }
        }

        public double TotalQtyReceived
        {
            get { return m_fTotalQtyReceived; }
            set { m_fTotalQtyReceived = value; }
        }
    }
}
