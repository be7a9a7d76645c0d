/*
 * Holds the data for one line of an inventory transfer: the item, requested quantity, stock
 * figures, location and container, an optional purchase lot and a unit of measure with its
 * conversion factor. The constructor fills in defaults, and each property reads or writes its own
 * field directly. No setter validates its value or changes any other field, so callers must keep
 * related values consistent themselves.
 */
namespace ZALDETIA.ItemMasterControl
{
    public class ItemTransfer
    {
        private int m_iItemMasterID;
        private double m_fQuantity;
        private string m_sNotes;
        private string m_sItemCode;
        private string m_sItemDescription;
        private bool m_bIsDeleted;
        private double m_fAvailableQty;
        private double m_fOnHandQty;
        private ZALDETIA.InventoryManager.ItemTypeInventoryTransfer m_eItemType;
        private string m_sLocationName;
        private string m_sContainerCode;
        private int m_iContainerID;
        /// <summary>
        /// Nullable, and the constructor does not set it, so a new instance starts with no purchase
        /// lot.
        /// </summary>
        private int? m_iPurchaseLotID; 
        private bool m_ItemIsLotControlled;
        private string m_sStockUoM;
        /// <summary>
        /// Nullable and left unset by the constructor, so a new instance has no unit until one is
        /// assigned.
        /// </summary>
        private int? m_iUnitID;
        private string m_sUnitOfMeasure;
        /// <summary>
        /// The initializer runs before the constructor body, which does not touch this field, so
        /// every new instance starts at 1. Multiplying by 1 leaves a quantity unchanged.
        /// </summary>
        private double m_dConversionFactor=1;


        /// <summary>
        /// After construction, Quantity is 1 and ItemType is Part. ItemCode, StockUoM and
        /// UnitOfMeasure are still null rather than empty, and the numeric fields not set here are
        /// 0.
        /// </summary>
        public ItemTransfer()
        {
            m_iItemMasterID = 0;
            m_sItemDescription = string.Empty;
            m_fQuantity = 1;
            m_sNotes = string.Empty;
            m_bIsDeleted = false;
            m_eItemType = ZALDETIA.InventoryManager.ItemTypeInventoryTransfer.Part;
            // This goes through the property instead of the field, but the setter only stores the
            // value, so the result is the same.
            this.LocationName = string.Empty;
            m_sContainerCode = string.Empty;
        }

        //*****************Get/Set Properties***********************
        public int ItemMasterID
        {
            get { return m_iItemMasterID; }
            set { m_iItemMasterID = value; }
        }

        /// <summary>
        /// A double, so fractional quantities are allowed. Nothing compares it with AvailableQty or
        /// OnHandQty.
        /// </summary>
        public double Quantity
        {
            get { return m_fQuantity; }
            set { m_fQuantity = value; }
        }

        public string Notes
        {
            get { return m_sNotes; }
            set { m_sNotes = value; }
        }

        public string ItemCode
        {
            get { return m_sItemCode; }
            set { m_sItemCode = value; }
        }

        public string ItemDescription
        {
            get { return m_sItemDescription; }
            set { m_sItemDescription = value; }
        }

        /// <summary>
        /// Only a flag: setting it does not clear or change any other field.
        /// </summary>
        public bool IsDeleted
        {
            get { return m_bIsDeleted; }
            set { m_bIsDeleted = value; }
        }

        public double AvailableQty
        {
            get { return m_fAvailableQty; }
            set { m_fAvailableQty = value; }
        }   

        public double OnHandQty
        {
            get { return m_fOnHandQty; }
            set { m_fOnHandQty = value; }
        }

        public ZALDETIA.InventoryManager.ItemTypeInventoryTransfer ItemType
        {
            get { return m_eItemType; }
            set { m_eItemType = value; }
        }
        /// <summary>
        /// The location the item belongs to
        /// </summary>
        public string LocationName
        {
            get { return m_sLocationName; }
            set { m_sLocationName = value; }
        }
        /// <summary>
        /// The container code the item belongs to
        /// </summary>
        public string ContainerCode
        {
            get { return m_sContainerCode; }
            set { m_sContainerCode = value; }
        }

        public int ContainerID
        {
            get { return m_iContainerID; }
            set { m_iContainerID = value; }
        }
        public int? PurchaseLotID
        {
            get { return m_iPurchaseLotID; }
            set { m_iPurchaseLotID= value; }
        }

        /// <summary>
        /// Independent of PurchaseLotID: nothing here requires a lot when this is true or forbids
        /// one when it is false.
        /// </summary>
        public bool ItemIsLotControlled
        {
            get { return m_ItemIsLotControlled; }
            set { m_ItemIsLotControlled = value; }
        }

        public string StockUoM
        {
            get { return m_sStockUoM; }
            set { m_sStockUoM = value; }
        }
        public int? UnitID
        {
            get { return m_iUnitID; }
            set { m_iUnitID = value; }
        }
        public string UnitOfMeasure
        {
            get { return m_sUnitOfMeasure; }
            set { m_sUnitOfMeasure = value; }
        }

        /// <summary>
        /// The setter accepts any value, including zero or a negative number.
        /// </summary>
        public double ConversionFactor
        {
            get { return m_dConversionFactor; }
            set { m_dConversionFactor = value; }
        }

    }
}
