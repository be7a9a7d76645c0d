/*
 * Holds one purchase lot. It has string IDs for the lot, item, purchase order and branch, display
 * text for branch and bin location, references to an InventoryItem and an
 * InventoryItemLimitedInfo, and ordered and received quantities. The constructor gives each new
 * lot a freshly generated GUID string as LotID. Clone builds a new lot through that constructor
 * and then copies selected properties across.
 */
using System;
using TormeVex.Inventory;

namespace ZALDETIA.InventoryManager
{
    public class PurchaseLot
    {
        /// <summary>
        /// The IDs are stored as strings, and the setters accept any text, so nothing here checks
        /// that a value is a well-formed GUID.
        /// </summary>
        private string m_gLotID;
        private string m_gItemID;
        private string m_gPurchaseOrderID;
        private string m_gBranchID;
        private string m_sBranch;
        private string m_sBinLocation;
        private InventoryItem m_oItem;
        private InventoryItemLimitedInfo m_oItemInfo;
        private double m_fQuantityOrdered;
        private double m_fQuantityReceived;


        /// <summary>
        /// After all the assignments, LotID holds a new GUID's text, different for every instance.
        /// ItemID, PurchaseOrderID and BranchID hold the text of Guid.Empty, Branch and BinLocation
        /// read "N/A", both item references are null and both quantities are zero.
        /// </summary>
        public PurchaseLot()
        {
            Guid nGuid = System.Guid.Empty;
            m_gLotID = nGuid.ToString();
            nGuid=System.Guid.Empty;
            m_gItemID = nGuid.ToString();
            nGuid = System.Guid.Empty;
            m_gPurchaseOrderID = nGuid.ToString();
            nGuid = System.Guid.Empty;
            m_gBranchID = nGuid.ToString();
            m_gLotID = System.Guid.NewGuid().ToString();
            nGuid = System.Guid.Empty;
            m_gItemID = nGuid.ToString();
            nGuid = System.Guid.Empty;
            m_gPurchaseOrderID = nGuid.ToString();
            nGuid = System.Guid.Empty;
            m_gBranchID = nGuid.ToString();
            m_sBranch = "N/A";
            m_sBinLocation = "N/A";
            m_oItem = null;
            m_oItemInfo = null;
            m_fQuantityOrdered = 0;
            m_fQuantityReceived = 0;
        }


        /// <summary>
        /// Clone copies ItemID, LotID, both item references, PurchaseOrderID and both quantities.
        /// BranchID, Branch and BinLocation are not copied, so the clone keeps the constructor's
        /// Guid.Empty text and "N/A".
        /// </summary>
        public PurchaseLot Clone()
        {
            PurchaseLot oLot=new PurchaseLot();
            oLot.ItemID = this.ItemID;
            // Copying LotID overwrites the fresh GUID from the constructor, so the clone carries
            // the same lot ID as the source.
            oLot.LotID = this.LotID;
            // The item references are assigned directly rather than cloned.
            oLot.LotItem = this.LotItem;
            oLot.LotItemInfo = this.LotItemInfo;
            oLot.PurchaseOrderID = this.PurchaseOrderID;
            oLot.QuantityOrdered = this.QuantityOrdered;
            oLot.QuantityReceived = this.QuantityReceived;

            return oLot;
        }

        public string LotID
        {
            get
            {
                return m_gLotID;
            }
            set
            {
                m_gLotID = value;
            }
        }

        public string ItemID
        {
            get
            {
                return m_gItemID;
            }
            set
            {
                m_gItemID = value;
            }
        }

        public string PurchaseOrderID
        {
            get
            {
                return m_gPurchaseOrderID;
            }
            set
            {
                m_gPurchaseOrderID = value;
            }
        }

        public string BranchID
        {
            get
            {
                return m_gBranchID;
            }
            set
            {
                m_gBranchID = value;
            }
        }

        public string Branch
        {
            get
            {
                return m_sBranch;
            }
            set
            {
                m_sBranch = value;
            }
        }

        public string BinLocation
        {
            get
            {
                return m_sBinLocation;
            }
            set
            {
                m_sBinLocation = value;
            }
        }

        public InventoryItem LotItem
        {
            get
            {
                return m_oItem;
            }
            set
            {
                m_oItem = value;
            }
        }

        public InventoryItemLimitedInfo LotItemInfo
        {
            get
            {
                return m_oItemInfo;
            }
            set
            {
                m_oItemInfo = value;
            }
        }

        public double QuantityOrdered
        {
            get
            {
                return m_fQuantityOrdered;
            }
            set
            {
                m_fQuantityOrdered = value;
            }
        }

        public double QuantityReceived
        {
            get
            {
                return m_fQuantityReceived;
            }
            set
            {
                m_fQuantityReceived = value;
            }
        }
    }
}
