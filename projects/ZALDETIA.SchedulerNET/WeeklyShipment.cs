/*
 * Holds a recurring weekly shipment template. It has the same identity, status, trailer, truck and
 * branch fields as Shipment, but days stand in for dates and ShippingMethod and ShippingZone
 * objects stand in for IDs and names. It has no serialization, cloning, work-order groups or
 * derived totals, so every value is returned exactly as stored.
 */
using System;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class WeeklyShipment
    {

        #region Members

        private int m_iShipmentNumber;
        private string m_sName;
        private string m_sNotes;
        private ShipmentStatus m_eStatus;
        private DateTime m_dtCreationDate;
        /// <summary>
        /// The ship, load and return days are plain ints with no range check. The constructor sets
        /// each to -1.
        /// </summary>
        private int m_iShipDay;
        private int m_iLoadDay;
        private int m_iReturnDay;
        /// <summary>
        /// These hold whole objects, not the Guid and name pairs Shipment keeps.
        /// </summary>
        private ShippingMethod m_oShippingMethod;
        private ShippingZone m_oShippingZone;
        private WeightType m_eWeightType;
        private int m_iTruckingID;
        private string m_sTrailerType;
        private double m_fTrailerCapacity;
        private int m_iBranchID;
        private Truck m_oTruck;
        private DateTime m_dtLastUpdated;

        #endregion


        #region Constructor/Destructor

        /// <summary>
        /// Default constructor
        /// </summary>
        public WeeklyShipment()
        {
            m_iShipmentNumber = 0;
            // Name, Notes and TrailerType start null, unlike Shipment, which starts its strings as
            // empty or "Unassigned". Callers must allow for null.
            m_sName = null;
            m_sNotes = null;
            m_eStatus = ShipmentStatus.NotLoaded;
            m_dtCreationDate = DateTime.MinValue;
            m_iShipDay = -1;
            m_iLoadDay = -1;
            m_iReturnDay = -1;
            // The method, zone and truck stay null until they are assigned.
            m_oShippingMethod = null;
            m_oShippingZone = null;
            // Defaults to WeightType.Other, whereas Shipment defaults to lb.
            m_eWeightType = WeightType.Other;
            m_iTruckingID = 0;
            m_sTrailerType = null;
            m_fTrailerCapacity = 0;
            m_iBranchID = 0;
            m_oTruck = null;
            m_dtLastUpdated = DateTime.MinValue;
            // The two auto-properties are set explicitly so that the internal status starts as
            // NotInternal, the same default Shipment uses.
            this.ReceivingBranchID = 0;
            this.InternalShipmentStatus = InternalShipmentStatus.NotInternal;
        }
        #endregion


        #region Properties

        public int ShipmentNumber
        {
            get { return m_iShipmentNumber; }
            set { m_iShipmentNumber = value; }
        }

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        public string Notes
        {
            get { return m_sNotes; }
            set { m_sNotes = value; }
        }


        public ShipmentStatus Status
        {
            get { return m_eStatus; }
            set { m_eStatus = value; }
        }

        public DateTime CreationDate
        {
            get { return m_dtCreationDate; }
            set { m_dtCreationDate = value; }
        }

        public int ShipDay
        {
            get { return m_iShipDay; }
            set { m_iShipDay = value; }
        }

        public int LoadDay
        {
            get { return m_iLoadDay; }
            set { m_iLoadDay = value; }
        }

        public int ReturnDay
        {
            get { return m_iReturnDay; }
            set { m_iReturnDay = value; }
        }


        public ShippingMethod ShippingMethod
        {
            get { return m_oShippingMethod; }
            set { m_oShippingMethod = value; }
        }

        public ShippingZone ShippingZone
        {
            get { return m_oShippingZone; }
            set { m_oShippingZone = value; }
        }


        public WeightType WeightType
        {
            get { return m_eWeightType; }
            set { m_eWeightType = value; }
        }

        public int BranchID
        {
            get { return m_iBranchID; }
            set { m_iBranchID = value; }
        }


        /// <summary>
        /// Null means no truck is assigned; nothing here creates one.
        /// </summary>
        public Truck TruckObj
        {
            get { return m_oTruck; }
            set { m_oTruck = value; }
        }


        public int TruckingID
        {
            get { return m_iTruckingID; }
            set { m_iTruckingID = value; }
        }

        public string TrailerType
        {
            get { return m_sTrailerType; }
            set { m_sTrailerType = value; }
        }

        public double TrailerCapacity
        {
            get { return m_fTrailerCapacity; }
            set { m_fTrailerCapacity = value; }
        }

        public DateTime LastUpdated
        {
            get { return m_dtLastUpdated; }
            set { m_dtLastUpdated = value; }
        }

        /// <summary>
        /// Unlike Shipment, this type has no IsInternal helper, so callers compare
        /// InternalShipmentStatus themselves.
        /// </summary>
        public int ReceivingBranchID { get; set; }
        
        public InternalShipmentStatus InternalShipmentStatus { get; set; }

        #endregion
    }
}
