/*
 * Holds a purchase order header together with its lots and vendor parts. The header covers the ID
 * and PO number, shipping method, created, updated, expected and received dates, status, vendor ID
 * and vendor object, and approval and creator details. The constructor always creates empty
 * PurchaseLotList and List<VendorPart> collections. Clone relies on them: it builds a copy through
 * the constructor, copies the scalar header fields, then fills the copy's collections with
 * per-item clones from PurchaseLot.Clone and VendorPart.Clone.
 */
using System;
using System.Collections.Generic;
using TormeVex.Inventory;

namespace ZALDETIA.InventoryManager
{
    public class PurchaseOrder
    {
        private int m_iPurchaseOrderID;
        private string m_sPONumber;
        private string m_sShippingMethod;
        private DateTime m_dtDateCreated;
        private DateTime m_dtLastUpdated;
        private DateTime m_dtDateExpected;
        private DateTime m_dtDateReceived;
        private PurchaseLotList m_oPurchaseLots;
        private PurchaseOrderStatus m_eStatus;
        private int m_iVendorID;
        private Vendor m_oVendor;
        private List<VendorPart> m_oVendorParts;
        private DateTime m_dtApprovalDate;
        private string m_sApprovalUsername;
        private int m_iApprovalUserID;
        private int m_iCreatedByUserID;

        /// <summary>
        /// The constructor does not set the dates or Status, so they start at the default DateTime
        /// and the enum's default value. Strings start empty, IDs start at zero and VendorObj stays
        /// null.
        /// </summary>
        public PurchaseOrder()
        {
            m_iPurchaseOrderID = 0;
            m_sPONumber = "";
            m_sShippingMethod = "";
            m_oPurchaseLots = new PurchaseLotList();
            m_iVendorID = 0;
            m_oVendor = null;
            m_oVendorParts =new List<VendorPart>();
            m_sApprovalUsername = "";
            m_iApprovalUserID = 0;
            m_iCreatedByUserID = 0;
        }

        /// <summary>
        /// The approval fields and CreatedByUserID are not copied. The clone has an empty approval
        /// username, zero for both user IDs and a default ApprovalDate.
        /// </summary>
        public PurchaseOrder Clone()
        {
            PurchaseOrder oNewPO = new PurchaseOrder();
            oNewPO.PurchaseOrderID =this.PurchaseOrderID;
            oNewPO.PONumber = this.PONumber;
            oNewPO.ShippingMethod = this.ShippingMethod;
            oNewPO.DateCreated = this.DateCreated;
            oNewPO.LastUpdated = this.LastUpdated;
            oNewPO.VendorID = this.VendorID;
            // The vendor object is assigned directly, not cloned.
            oNewPO.VendorObj = this.VendorObj;
            oNewPO.DateExpected = this.DateExpected;
            oNewPO.DateReceived = this.DateReceived;
            oNewPO.Status = this.Status;

            // The source's PurchaseLots and VendorParts must be non-null. Their setters accept any
            // value, and a null collection here makes the loop throw a NullReferenceException.
            for (int i = 0; i < this.PurchaseLots.Count; i++)
            {
                // Each lot goes through PurchaseLot.Clone, so lots in the copy keep their LotID,
                // item, order and quantities. Their BranchID, Branch and BinLocation go back to
                // the constructor defaults.
                PurchaseLot oLot = this.PurchaseLots[i].Clone();
                // Adding to the copy's own list, which the constructor created empty, leaves the
                // source's lot list unchanged.
                oNewPO.PurchaseLots.Add(oLot);
            }

            // Vendor parts are copied one at a time in index order, so the copy's list keeps the
            // source's ordering.
            for (int i = 0; i < this.VendorParts.Count; i++)
            {
                VendorPart oVendorPart = this.VendorParts[i].Clone();
                oNewPO.VendorParts.Add(oVendorPart);
            }

            return oNewPO;
        }

        public int PurchaseOrderID
        {
            get
            {
                return m_iPurchaseOrderID;
            }
            set
            {
                m_iPurchaseOrderID = value;
            }
        }

        public string PONumber
        {
            get
            {
                return m_sPONumber;
            }
            set
            {
                m_sPONumber = value;
            }
        }

        public string ShippingMethod
        {
            get
            {
                return m_sShippingMethod;
            }
            set
            {
                m_sShippingMethod = value;
            }
        }

        public DateTime DateCreated
        {
            get
            {
                return m_dtDateCreated;
            }
            set
            {
                m_dtDateCreated = value;
            }
        }

        public DateTime LastUpdated
        {
            get
            {
                return m_dtLastUpdated;
            }
            set
            {
                m_dtLastUpdated = value;
            }
        }

        public DateTime DateExpected
        {
            get
            {
                return m_dtDateExpected;
            }
            set
            {
                m_dtDateExpected = value;
            }
        }

        public DateTime DateReceived
        {
            get
            {
                return m_dtDateReceived;
            }
            set
            {
                m_dtDateReceived = value;
            }
        }

        public PurchaseLotList PurchaseLots
        {
            get
            {
                return m_oPurchaseLots;
            }
            set
            {
                // Setting this replaces the list created in the constructor, and Clone then
                // iterates whatever list is set here.
                m_oPurchaseLots = value;
            }
        }

        public PurchaseOrderStatus Status
        {
            get
            {
                return m_eStatus;
            }
            set
            {
                m_eStatus = value;
            }
        }

        public int VendorID
        {
            get
            {
                return m_iVendorID;
            }
            set
            {
                m_iVendorID = value;
            }
        }

        public Vendor VendorObj
        {
            get
            {
                return m_oVendor;
            }
            set
            {
                m_oVendor = value;
            }
        }

        public List<VendorPart> VendorParts
        {
            get
            {
                return m_oVendorParts;
            }
            set
            {
                // Clone reads this list's Count and items, so a null value here makes Clone fail.
                m_oVendorParts = value;
            }
        }

        /// <summary>
        /// Last timestamp of PO approval
        /// </summary>
        public DateTime ApprovalDate
        {
            get
            {
                    return m_dtApprovalDate;
            }
            set
            {
                m_dtApprovalDate = value;
            }
        }

        /// <summary>
        /// Last username of user approving PO
        /// </summary>
        public string ApprovalUsername
        {
            get
            {
                return m_sApprovalUsername;
            }
            set
            {
                m_sApprovalUsername = value;
            }
        }

        /// <summary>
        /// Last user id of user approving PO
        /// </summary>
        public int ApprovalUserID
        {
            get
            {
                return m_iApprovalUserID;
            }
            set
            {
                m_iApprovalUserID = value;
            }
        }

        /// <summary>
        /// User ID of user that created po
        /// </summary>
        public int CreatedByUserID
        {
            get
            {
                return m_iCreatedByUserID;
            }
            set
            {
                m_iCreatedByUserID = value;
            }
        }
    }
}
