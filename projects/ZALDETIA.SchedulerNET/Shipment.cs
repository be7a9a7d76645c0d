/*
 * Shipment models a load: scalar fields for identity, dates, shipping method and zone, trailer and
 * branches, plus a list of work-order groups and an optional truck. It round-trips through XML.
 * GetSerialization writes the properties through the base writer and then writes the groups and
 * the truck by hand, and LoadSerialization reads them back by the same element names. Several
 * getters compute their value from the groups or the trailer fields instead of just returning the
 * stored field. SetActualTrailerCapacity must run after the groups change for the weight-based
 * values to be current. ShipmentList adds element-wise cloning.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using System.Xml;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for Shipment.
	/// </summary>

	public class Shipment: TormeVex.BaseSerialization, TormeVex.Scheduling.IShipmentLoad
	{

        #region MemberVariables

		private bool				m_bStatusAction;
		private int				    m_iShipmentID;
		private int				    m_nShipmentNumber;
		private string				m_sName;
		private string				m_sNotes;
        private ShipmentStatus		m_eStatus;
		private DateTime			m_dtCreationDate;
		private DateTime			m_dtShipDate;
		private DateTime			m_dtLoadDate;
		private DateTime			m_dtReturnDate;
		private Guid				m_gShippingMethodID;
		private string				m_sShippingMethod;
		private Guid				m_gShippingZoneID;
		private string				m_sShippingZone;
		private string				m_sTrackingNumber;
		private WeightType			m_eWeightType;
		private double				m_fTotalWOWeight;
		private double				m_fTotalWOCapacity;
		private double				m_fTotalWOCount;
        /// <summary>
        /// Holds the count that TotalWindowCount returns when there are no groups. The summed count
        /// overwrites it on each read while groups exist.
        /// </summary>
        private int                 m_fTotalWindowCount;
        private string              m_sDockNumber;
        private string              m_sDriverNameConcatenated;
        private Guid                m_gDriverID;
		private bool				m_bIsFinishPlanning;
		private int					m_iTruckingID;
		private string				m_sTrailerType;
		private double				m_fTrailerCapacity;
		private int					m_iBranchID;
		private Truck				m_oTruck;
		/// <summary>
		/// Starts as an empty list in the constructor. The totals below treat a null list as having
		/// no groups.
		/// </summary>
		private WorkOrderGroupList	m_alWOGroups;
		/// <summary>
		/// Summed work-order weight. Only SetActualTrailerCapacity or the setter refreshes it, and
		/// both OverCapacity and TotalWOWeight read it.
		/// </summary>
		private double				m_fActualTrailerCapacity;
		/// <summary>
		/// Stored flag that OverCapacity returns only while the group list exists and is empty.
		/// </summary>
		private bool				m_OverCapacity;
		private DateTime			m_dtLastUpdated;
        private decimal             m_dTrailerAreaCapacity;
        private decimal             m_dActualTrailerAreaCapacity;
		private int		            m_iReceivingBranchID;
        private InternalShipmentStatus m_eInternalShipmentStatus;
		/// <summary>
		/// The branch names start empty. The constructor does not reset them and CloneMe does not
		/// copy them.
		/// </summary>
		private string				m_sShippingBranchName = string.Empty;
        private string              m_sReceivingBranchName = string.Empty;
        /// <summary>
        /// The constructor does not set this, so it starts false, and CloneMe does not copy it.
        /// </summary>
        private bool                m_bHasReturns;

        #endregion


        #region Overrides
        /// <summary>
        /// Converts enum-typed element values while loading. When PropertyType is the full name of
        /// ShipmentStatus, WeightType or InternalShipmentStatus, Value is parsed as an integer and
        /// cast; for example, Value "2" sets the property to (ShipmentStatus)2. Other property
        /// types and attribute entries are left untouched here. Convert.ToInt32 throws
        /// FormatException on non-numeric text and returns 0 for null. The cast does not check that
        /// the number is a defined member.
        /// </summary>
        protected override void OnEventLoadSerialization(Object Object, Type ClassName, string PropertyType, string PropertyName, SerializationType eSerializationType, string Value)
        {
            if (eSerializationType == SerializationType.Element)
            {
                switch (PropertyType)
                {
                    case "ZALDETIA.SchedulerNET.ShipmentStatus":
                        // If no property has that name, GetProperty returns null and the SetValue
                        // call throws.
                        ClassName.GetProperty(PropertyName).SetValue(Object, (ShipmentStatus)Convert.ToInt32(Value), null);
                        break;

                    case "ZALDETIA.SchedulerNET.WeightType":
                        ClassName.GetProperty(PropertyName).SetValue(Object, (WeightType)Convert.ToInt32(Value), null);
                        break;

                    case "ZALDETIA.SchedulerNET.InternalShipmentStatus":
                        ClassName.GetProperty(PropertyName).SetValue(Object, (InternalShipmentStatus)Convert.ToInt32(Value), null);
                        break;
                }
            }
        }
        /// <summary>
        /// Convert the xml text to this object
        /// </summary>
        /// <param name="sXML"></param>
        public void LoadSerialization(string sXML)
        {
            // The public properties found by reflection are handed to the base loader so that it
            // can fill the values it handles.
            PropertyInfo[] oInfos = this.GetType().GetProperties();

            // The groups and the truck are parsed only when the base loader returns true. On
            // false, neither is touched.
            if (base.LoadSerialization(sXML, this.GetType(), this, oInfos))
            {
                XmlDocument xmldoc = new XmlDocument();
                XmlNode     node = null;

                // The same text is parsed again here; malformed XML throws XmlException.
                xmldoc.LoadXml(sXML);

                // Selects the shipmentworkordergroups elements directly under any shipment
                // element. Each match replaces WorkOrderGroups, so with several matches the last
                // one wins, and with none the current list stays.
                XmlNodeList nodes = xmldoc.SelectNodes("//shipment/shipmentworkordergroups");
                for (int i = 0; i < nodes.Count; i++)
                {
                    //get the each node
                    node = nodes[i];

                    WorkOrderGroupList alWorkOrderGroup = new WorkOrderGroupList();

                    // InnerXml passes only the wrapper's children, which are what GetSerialization
                    // wrote raw inside the wrapper.
                    alWorkOrderGroup.LoadSerialization(node.InnerXml);

                    this.WorkOrderGroups = alWorkOrderGroup;
                }

                // OuterXml passes the truck element itself to Truck.LoadSerialization. With no
                // match, TruckObj is left unchanged.
                nodes = xmldoc.SelectNodes("//shipment/truck");
                for (int i = 0; i < nodes.Count; i++)
                {
                    node = nodes[i];

                    Truck oTruck = new Truck();

                    oTruck.LoadSerialization(node.OuterXml);

                    this.TruckObj = oTruck;
                }
                
                //clean up
                nodes = null;
                xmldoc = null;
            }
        }

        /// <summary>
        /// Convert this object to xml text
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            // Builds the XML in memory: a shipment element with a Version attribute, the
            // properties written by the base writer, a shipmentworkordergroups wrapper, and then
            // the truck's XML if there is a truck. LoadSerialization selects these same element
            // names.
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // The writer settings come from XmlSettingHelper.
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            //start element
            writer.WriteStartElement("shipment");

            //add version info
            writer.WriteAttributeString("Version", this.Version.ToString());

            // Passing the property list lets the base writer serialize those properties inside the
            // open shipment element.
            PropertyInfo[] oInfos = this.GetType().GetProperties();

            //call base fist for serialization standrazation
            this.GetSerialization(writer, this.GetType(), this, oInfos);

            writer.WriteStartElement("shipmentworkordergroups", null);
            // WriteRaw inserts the group XML without escaping or checking it, so the groups'
            // output must be a well-formed fragment. WorkOrderGroups must be non-null here, or the
            // call throws NullReferenceException.
            writer.WriteRaw(this.WorkOrderGroups.GetSerialization());
            writer.WriteEndElement();

            //call to truck, if truck exists
            if (this.TruckObj != null)
            {
                // The truck writes into the same writer, inside the shipment element. A null truck
                // produces no truck element, and loading that XML leaves TruckObj as it was.
                this.TruckObj.GetSerialization(writer);
            }

            //close the shipment
            writer.WriteEndElement();

            //write all to xml
            writer.Flush();
            // Flush and Close must run before sb is read, or buffered output could be missing from
            // the result.
            writer.Close();

            return sb.ToString();
        }
        #endregion

		
        #region ConstructorsDestructors

		/// <summary>
		/// Sets the defaults: name "Unassigned", status NotLoaded, weight type lb,
		/// DateTime.MinValue dates, Guid.Empty IDs, an empty group list and no truck. The capacity
		/// total field, the stored over-capacity flag and HasReturns are not set here and stay 0 or
		/// false.
		/// </summary>
		public Shipment()
		{
			m_bStatusAction = false;
			m_iShipmentID = 0;
			m_nShipmentNumber = 0;
			m_sName = "Unassigned";
			m_sNotes = "";
			m_eStatus = ShipmentStatus.NotLoaded;
			m_dtCreationDate = DateTime.MinValue;
			m_dtShipDate = DateTime.MinValue;
			m_dtLoadDate = DateTime.MinValue;
			m_dtReturnDate = DateTime.MinValue;
			m_gShippingMethodID = Guid.Empty;
			m_sShippingMethod = "";
			m_gShippingZoneID = Guid.Empty;
			m_sShippingZone = "";
			m_sTrackingNumber = "";
			m_eWeightType = WeightType.lb;
			m_fTotalWOWeight = 0;
			m_fTotalWOCount = 0;
            m_fTotalWindowCount = 0;
			m_bIsFinishPlanning = false;
			m_iTruckingID = 0;
			m_sTrailerType = "";
			m_fTrailerCapacity = 0;
			m_iBranchID = 0;
			m_iReceivingBranchID = 0;
			m_oTruck = null;
			m_alWOGroups = new WorkOrderGroupList();
			m_dtLastUpdated = DateTime.MinValue;
			m_fActualTrailerCapacity = 0;
            m_dActualTrailerAreaCapacity = 0;
            m_dTrailerAreaCapacity = 0;
            m_eInternalShipmentStatus = InternalShipmentStatus.NotInternal;
            m_sDockNumber = string.Empty;
            m_gDriverID = Guid.Empty;
            m_sDriverNameConcatenated = string.Empty;
		}

		/// <summary>
		/// Copies through the public properties, so the computed getters pass this shipment's
		/// current values to the clone. Groups and truck are copied through their own CloneMe, and
		/// a null truck stays null. StatusAction, HasReturns and both branch names are not copied
		/// and keep the new-shipment defaults.
		/// </summary>
		public Shipment CloneMe()
		{

            Shipment newShipment = new Shipment();
            newShipment.ID = this.ID;
            newShipment.ShipmentNumber = this.ShipmentNumber;
            newShipment.Name = this.Name;
            newShipment.Notes = this.Notes;
            newShipment.Status = this.Status;
            newShipment.CreationDate = this.CreationDate;
            newShipment.ShipDate = this.ShipDate;
            newShipment.LoadDate = this.LoadDate;
            newShipment.ReturnDate = this.ReturnDate;
            newShipment.ShippingMethodID = this.ShippingMethodID;
            newShipment.ShippingMethod = this.ShippingMethod;
            newShipment.ShippingZoneID = this.ShippingZoneID;
            newShipment.ShippingZone = this.ShippingZone;
            newShipment.TrackingNumber = this.TrackingNumber;
            newShipment.WeightType = this.WeightType;
            newShipment.TotalWOWeight = this.TotalWOWeight;
			newShipment.TotalWOCapacity = this.TotalWOCapacity;
            newShipment.TotalWOCount = this.TotalWOCount;
            newShipment.IsFinishPlanning = this.IsFinishPlanning;
            newShipment.TotalWindowCount = this.TotalWindowCount;
            newShipment.TruckingID = this.TruckingID;
            newShipment.TrailerType = this.TrailerType;
            newShipment.TrailerCapacity = this.TrailerCapacity;
            newShipment.BranchID = this.BranchID;
            // The groups are assigned after TotalWOCount and TotalWindowCount, so those setters
            // stored values while the clone's list was still empty. From here on, the clone's
            // getters recompute from the copied groups.
            newShipment.WorkOrderGroups = this.WorkOrderGroups.CloneMe();
            if (this.TruckObj != null)
            {
                newShipment.TruckObj = this.TruckObj.CloneMe();
            }
            newShipment.LastUpdated = this.LastUpdated;
            newShipment.ActualTrailerCapacity = this.ActualTrailerCapacity;
            // This is set after the groups are assigned. On the clone, the stored flag matters
            // only if its group list is empty.
            newShipment.OverCapacity = this.OverCapacity;
            newShipment.ActualTrailerAreaCapacity = this.ActualTrailerAreaCapacity;
            newShipment.TrailerAreaCapacity = this.TrailerAreaCapacity;
            newShipment.InternalShipmentStatus = this.InternalShipmentStatus;
            newShipment.ReceivingBranchID = this.ReceivingBranchID;
            newShipment.DockNumber = this.DockNumber;
            newShipment.DriverID = this.DriverID;
            newShipment.DriverNameConcatenated = this.DriverNameConcatenated;

          return newShipment;
		}

		#endregion
		
        #region Public Properties

		public string ShippingBranchName
		{
			get { return m_sShippingBranchName; }
			set { m_sShippingBranchName = value; }
		}

        public string ReceivingBranchName
        {
            get { return m_sReceivingBranchName; }
            set { m_sReceivingBranchName = value; }
        }

        public InternalShipmentStatus InternalShipmentStatus
        {
            get { return m_eInternalShipmentStatus; }
            set { m_eInternalShipmentStatus = value; }
        }

        /// <summary>
        /// Any status other than NotInternal counts as internal. The property has no setter.
        /// </summary>
        public bool IsInternal
        {
            get
            {
                return m_eInternalShipmentStatus != InternalShipmentStatus.NotInternal;
            }
        }

		public int ReceivingBranchID
		{
			get { return m_iReceivingBranchID; }
			set { m_iReceivingBranchID = value; }
		}

        public decimal ActualTrailerAreaCapacity
        {
            get {return m_dActualTrailerAreaCapacity;}
            set {m_dActualTrailerAreaCapacity = value; }
        }

        public decimal TrailerAreaCapacity
        {
            get { return m_dTrailerAreaCapacity; }
            set { m_dTrailerAreaCapacity = value; }
        }

		/// <summary>
		/// With at least one group, the result is computed: TrailerCapacity 1000 and
		/// ActualTrailerCapacity 1200 give true, while TrailerCapacity 0 gives false whatever the
		/// weight. With an empty list the stored flag is returned, and with a null list the result
		/// is false. The setter only stores the flag.
		/// </summary>
		public bool OverCapacity
		{
			get
			{
				bool bOverCapacity = false;

                if (this.WorkOrderGroups != null)
                {
                    if (this.WorkOrderGroups.Count > 0)
                    {
                        // ActualTrailerCapacity is not recomputed here, so
                        // SetActualTrailerCapacity must run after the groups change.
                        if (this.ActualTrailerCapacity > this.TrailerCapacity && this.TrailerCapacity > 0)
                        {
                            bOverCapacity = true;
                        }
                    }
                    else
                    {
                        bOverCapacity = m_OverCapacity;
                    }
                }
				return bOverCapacity;	
			}
			set { m_OverCapacity = value; }
		}

        /// <summary>
        /// Shows the shipment number, so a new shipment shows "0".
        /// </summary>
        public override string ToString()
        {
            return m_nShipmentNumber.ToString();
        }

		/// <summary>
		/// Stores nothing. It returns the sum of every group's TotalWindowCount, or 0 for a null
		/// list, and the TotalWindowCount getter keeps the result.
		/// </summary>
		private int SetTotalWindowCount()
		{
			int iTotalWindowCount = 0;

            if (this.WorkOrderGroups != null)
            {
                for (int i = 0; i < this.WorkOrderGroups.Count; i++)
                {
                    WorkOrderGroup woGroup = this.WorkOrderGroups[i];

                    iTotalWindowCount += woGroup.TotalWindowCount;
                }
            }

			return iTotalWindowCount;
		}

		//Get the total weight of all work orders
		public void SetActualTrailerCapacity()
		{
			// Adds the TotalWeight of every work order in every group. For example, one group with
			// orders of 100 and 250 and another with 50 gives 400, and a null list gives 0. The
			// sum overwrites ActualTrailerCapacity.
			double fTotalWeightCapacity = 0;

            if (this.WorkOrderGroups != null)
            {
                for (int i = 0; i < this.WorkOrderGroups.Count; i++)
                {
                    WorkOrderGroup woGroup = this.WorkOrderGroups[i];

                    for (int j = 0; j < woGroup.WorkOrders.Count; j++)
                    {
                        WorkOrder wo = woGroup.WorkOrders[j];
                        fTotalWeightCapacity = fTotalWeightCapacity + wo.TotalWeight;
                    }
                }
            }

			this.ActualTrailerCapacity = fTotalWeightCapacity;
		}

		private void SetTotalWOCount()
		{
			// Adds up each group's Quantity; for example, groups of 3 and 2 give 5. The
			// TotalWOCount getter calls this on every read.
			double fTotalWOCount = 0;

            if (this.WorkOrderGroups != null)
			{
                for (int i = 0; i < this.WorkOrderGroups.Count; i++)
				{
					WorkOrderGroup woGroup = this.WorkOrderGroups[i];
					fTotalWOCount = fTotalWOCount + woGroup.Quantity;
				}
			}

			this.TotalWOCount = fTotalWOCount;
		}

		/// <summary>
		/// With a non-empty list, the sum of the groups replaces the stored count on every read;
		/// for example, groups with 4 and 6 windows give 10 even after the setter stored 3. A set
		/// value survives only while the list is null or empty.
		/// </summary>
		public int TotalWindowCount
		{
			get
			{
				if (this.WorkOrderGroups != null && this.WorkOrderGroups.Count > 0)
				{
					int iTotalWOWindowCount = this.SetTotalWindowCount();
					if (iTotalWOWindowCount != m_fTotalWindowCount)
					{
						m_fTotalWindowCount = iTotalWOWindowCount;
					}
				}
				return m_fTotalWindowCount;
			}
			set { m_fTotalWindowCount = value; }
		}

		public int ID
		{
			get { return m_iShipmentID; }
			set { m_iShipmentID = value; }
		}

		public bool StatusAction
		{
			get { return m_bStatusAction; }
			set { m_bStatusAction = value; }
		}

		public int ShipmentNumber
		{
			get { return m_nShipmentNumber; }
			set { m_nShipmentNumber = value; }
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

		public DateTime ShipDate
		{
			get { return m_dtShipDate; }
			set { m_dtShipDate = value; }
		}

		public DateTime LoadDate
		{
			get { return m_dtLoadDate; }
			set { m_dtLoadDate = value; }
		}

		public DateTime ReturnDate
		{
			get { return m_dtReturnDate; }
			set { m_dtReturnDate = value; }
		}

		public Guid ShippingMethodID
		{
			get { return m_gShippingMethodID; }
			set { m_gShippingMethodID = value; }
		}

		public string ShippingMethod
		{
			get { return m_sShippingMethod; }
			set { m_sShippingMethod = value; }
		}

		public Guid ShippingZoneID
		{
			get { return m_gShippingZoneID; }
			set { m_gShippingZoneID = value; }
		}

		public string ShippingZone
		{
			get { return m_sShippingZone; }
			set { m_sShippingZone = value; }
		}

		public string TrackingNumber
		{
			get { return m_sTrackingNumber; }
			set { m_sTrackingNumber = value; }
		}

		public WeightType WeightType
		{
			get { return m_eWeightType; }
			set { m_eWeightType = value; }
		}

		/// <summary>
		/// Returns ActualTrailerCapacity and copies it into the backing field, so a value given to
		/// the setter is replaced on the next read.
		/// </summary>
		public double TotalWOWeight
		{
			get
			{
				m_fTotalWOWeight = m_fActualTrailerCapacity;
				return m_fTotalWOWeight;
			}
			set { m_fTotalWOWeight = value; }
		}

		public double TotalWOCapacity
		{
			get
			{
				m_fTotalWOWeight = m_fTrailerCapacity;
				return m_fTotalWOWeight;
			}
			set { m_fTotalWOCapacity = value; }
		}

		/// <summary>
		/// Recomputed from the groups on every read, giving 0 with a null list, so any value set is
		/// overwritten.
		/// </summary>
		public double TotalWOCount
		{
			get
			{
				this.SetTotalWOCount();
				return m_fTotalWOCount;
			}
			set { m_fTotalWOCount = value; }
		}
		
		public bool IsFinishPlanning
		{
			get { return m_bIsFinishPlanning; }
			set { m_bIsFinishPlanning = value; }
		}

		public int BranchID
		{
			get { return m_iBranchID; }
			set { m_iBranchID = value; }
		}

		/// <summary>
		/// This property and WorkOrderGroups carry SerializationAttribute(false). Both are written
		/// and read by hand in GetSerialization and LoadSerialization. Null means the shipment has
		/// no truck element.
		/// </summary>
		[SerializationAttribute(false)]
		public Truck TruckObj
		{
			get { return m_oTruck; }
			set { m_oTruck = value; }
		}

		/// <summary>
		/// This returns a collection of WorkOrderGroup objects.
		/// </summary>
		/// <returns></returns>
		[SerializationAttribute(false)]
		public WorkOrderGroupList WorkOrderGroups
		{
			// May be set to null, which the totals treat as no groups. GetSerialization and
			// CloneMe call it without a null check.
			get { return m_alWOGroups; }
			set { m_alWOGroups = value; }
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

		public double ActualTrailerCapacity
		{
			// A plain stored value; SetActualTrailerCapacity is what derives it from the work
			// orders.
			get { return m_fActualTrailerCapacity; }
			set { m_fActualTrailerCapacity = value; }
		}

		public DateTime LastUpdated
		{
			get { return m_dtLastUpdated; }
			set { m_dtLastUpdated = value; }
		}

        public bool HasReturns
        {
            get { return m_bHasReturns; }
            set { m_bHasReturns = value; }
        }

        public string DockNumber
        {
            get { return m_sDockNumber; }
            set { m_sDockNumber = value; }
        }

        public Guid DriverID
        {
            get { return m_gDriverID; }
            set { m_gDriverID = value; }
        }

        public string DriverNameConcatenated
        {
            get { return m_sDriverNameConcatenated; }
            set { m_sDriverNameConcatenated = value; }
        }

        #endregion

	}

    /// <summary>
    /// Class containing a collection of Shipment objects.
    /// </summary>
    public class ShipmentList : System.Collections.Generic.List<Shipment>
    {
        /// <summary>
        /// Builds a new list holding each shipment's CloneMe, in the same order. An empty list
        /// gives an empty clone.
        /// </summary>
        public ShipmentList CloneMe()
        {
            ShipmentList l = new ShipmentList();

            foreach (Shipment e in this)
            {
                l.Add(e.CloneMe());
            }

            return l;
        }
    }
}
