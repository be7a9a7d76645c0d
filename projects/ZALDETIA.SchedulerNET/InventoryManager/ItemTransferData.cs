using System;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Contains all the data for an inventory transfer line
    /// </summary>
    public class ItemTransferData
    {
        /// <summary>
        /// Item code, unit of measure, lot and unit fields are not set in the constructor and stay
        /// null until assigned.
        /// </summary>
        private int m_iItemMasterID;
        private double m_fQuantity;
        private string m_sNotes;
        private string m_sItemCode;
        private string m_sItemDescription;
        private bool m_bIsDeleted;
        private double m_fAvailableQty;
        private double m_fOnHandQty;
        private ItemTypeInventoryTransfer m_eItemType;

        private int? m_iPurchaseLotID;
        private int? m_iUnitID;
        private string m_sUnitOfMeasure;

        /// <summary>
        /// Defaults to 1 so that a line with no unit conversion keeps its quantity unchanged.
        /// </summary>
        private double m_dConversionFactor = 1;

        public ItemTransferData()
        {
            m_iItemMasterID = 0;
            m_sItemDescription = String.Empty;
            m_fQuantity = 0;
            m_sNotes = String.Empty;
            m_bIsDeleted = false;
            // New lines default to Part; ItemType decides where the line's details are looked up.
            m_eItemType = ItemTypeInventoryTransfer.Part;
        }

        /// <summary>
        /// Item being transfered, match with ItemMaster Table
        /// </summary>
        public int ItemMasterID
        {
            get { return m_iItemMasterID; }
            set { m_iItemMasterID = value; }
        }

        /// <summary>
        /// Quantity being transfered
        /// </summary>
        public double Quantity
        {
            get { return m_fQuantity; }
            set { m_fQuantity = value; }
        }

        /// <summary>
        /// Notes on line item
        /// </summary>
        public string Notes
        {
            get { return m_sNotes; }
            set { m_sNotes = value; }
        }

        /// <summary>
        /// Item code of line item
        /// </summary>
        public string ItemCode
        {
            get { return m_sItemCode; }
            set { m_sItemCode = value; }
        }

        /// <summary>
        /// Human-readable Item Description
        /// </summary>
        public string ItemDescription
        {
            get { return m_sItemDescription; }
            set { m_sItemDescription = value; }
        }

        /// <summary>
        /// Is this line to be deleted when the transfer is saved
        /// </summary>
        public bool IsDeleted
        {
            // Marks the line for removal on save instead of dropping it from the list straight
            // away.
            get { return m_bIsDeleted; }
            set { m_bIsDeleted = value; }
        }

        /// <summary>
        /// Available Quantity this inventory item has at FROM location
        /// </summary>
        public double AvailableQty
        {
            get { return m_fAvailableQty; }
            set { m_fAvailableQty = value; }
        }


        /// <summary>
        /// On Hand Quantity this inventory item has at FROM location
        /// </summary>
        public double OnHandQty
        {
            get { return m_fOnHandQty; }
            set { m_fOnHandQty = value; }
        }


        /// <summary>
        /// ItemType, used to determin where we find information on this inventory transfer line
        /// </summary>
        public ItemTypeInventoryTransfer ItemType
        {
            get { return m_eItemType; }
            set { m_eItemType = value; }
        }


        /// <summary>
        /// PurchaseLot that this transfer came from (PLID).
        /// </summary>
        public int? PurchaseLotID
        {
            get { return m_iPurchaseLotID; }
            set { m_iPurchaseLotID = value; }
        }

        /// <summary>
        /// Null when the line has no specific unit; UnitOfMeasure and ConversionFactor go with it.
        /// </summary>
        public int? UnitID
        {
            get { return m_iUnitID; }
            set { m_iUnitID = value; }
        }

        public double ConversionFactor
        {
            get { return m_dConversionFactor; }
            set { m_dConversionFactor = value; }
        }

        public string UnitOfMeasure
        {
            get { return m_sUnitOfMeasure; }
            set { m_sUnitOfMeasure = value; }
        }

        /// <summary>
        /// Built on every read, using the current culture's number format. With 2.5 and "EA" it
        /// gives "2.5 EA"; a null unit leaves a trailing space, as in "2.5 ".
        /// </summary>
        public string QuantityWithUnitOfMeasure
        {
            get { return m_fQuantity.ToString()+" "+m_sUnitOfMeasure; }
        }

    }

    /// <summary>
    /// Contains all the data for an inventory transfer line
    /// </summary>
    public class ItemTransferView:ItemTransferData
    {
        public string LocationName { get; set; }
        public bool ItemIsLotControlled { get; set; }
    }
}
