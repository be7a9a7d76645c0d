using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using TormeVex.Scheduling;
using TormeVex.Purchasing;
using TormeVex.Quotation;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Defines the data and actions of a SchedulingNET PurchaseOrder object
	/// </summary>
	public class PurchaseOrder: ICloneable
	{
		#region members
		private BaseDataAccess m_oDA;
		private TempDataAccess m_oTempDataAccess;
		private LandedCostDataAccess m_oLandedCostDataAccess;
		private string m_sVendorID;
        private string m_sShippingAddressID;
		private string m_sShippingMethod;
		private string m_sFOBName;
        private string m_sFOBID;
		private string m_sPOID;
		private DateTime m_dExpectedDate;
		private double m_fShippingCost;
		private ArrayList m_alPurchasedParts;
		private string m_sPurchaseOrderID ;
		private PurchasedPartStatusEnum m_ePurchasedPartStatusEnum;
		private int m_nPurchaseOrderID;
		private bool m_bIsStock;
		private PurchaseLotList m_oPurchaseLotList;
		private DateTime m_dPurchaseDate;
		private string m_sVendorInvoiceNumber; 

        private string m_sComment = "";
        private DateTime m_dtHoldDate = DateTime.MinValue;
        private bool m_IsOutstanding;
        private int m_iCurrencyID;
        private string m_sCurrencyName;
        private string m_sReservedQuoteID = Guid.Empty.ToString();
        private DealerQuoteInfo m_oQuoteInfo;

        private List<LandedCost> m_lLandedCosts = new List<LandedCost>();

        private Nullable<bool> m_IsSent = false;

        private POFaxEmailMethods m_ePOMethod = POFaxEmailMethods.NotSpecified;

        private long _readStamp;

		#endregion
		#region constructors

		public PurchaseOrder()
		{
            m_sVendorID = System.Guid.Empty.ToString();
            m_sShippingAddressID = System.Guid.Empty.ToString();
            m_sFOBID = System.Guid.Empty.ToString();
            m_sPOID = System.Guid.Empty.ToString();
            // -9999 marks a shipping cost that was never set; ShippingCostISNull tests for exactly
            // this value.
            m_fShippingCost = -9999;
            m_sPurchaseOrderID = System.Guid.Empty.ToString();
            m_sVendorInvoiceNumber = "";

		}

		public PurchaseOrder(int PurchaseOrderID)
		{
            m_sVendorID = System.Guid.Empty.ToString();
            m_sShippingAddressID = System.Guid.Empty.ToString();
            m_sFOBID = System.Guid.Empty.ToString();
            m_sPOID = System.Guid.Empty.ToString();
            m_fShippingCost = -9999;
            m_sPurchaseOrderID = System.Guid.Empty.ToString();
            m_sVendorInvoiceNumber = "";

			m_nPurchaseOrderID = PurchaseOrderID;
		}
		#endregion
		#region properties
		/// <summary>
		/// Gets the Purchase order number
		/// </summary>
		public int PurchaseOrderNumber
		{
			get	{return m_nPurchaseOrderID;}
		}
		#endregion
		#region functions
		/// <summary>
		/// Initializes the object
		/// </summary>
		/// <param name="oDA">A reference to the DataAccess object</param>
		public void Initialize(BaseDataAccess oDA)
		{
			m_oDA = oDA;
			m_oTempDataAccess = new TempDataAccess(m_oDA);
			m_oLandedCostDataAccess = new LandedCostDataAccess(m_oDA);
			// A purchase order number is reserved only when none was given, and the read stamp
			// from that reservation is kept for the first save.
			if(m_nPurchaseOrderID == 0)
			{
				m_nPurchaseOrderID = GetNextPurchaseOrderNumber();
			}
            // Under the FENMERO schema IDs are integers, so the GUID placeholders become "0". This has
            // to happen before LoadPurchaseLots, which queries by m_sPurchaseOrderID.
            if(m_oDA.SchedulerConfiguration.UseFENMEROSchema)
            {
                m_sVendorID = "0";
                m_sShippingAddressID = "0";
                m_sFOBID = "0";
                m_sPOID = "0";
                m_sPurchaseOrderID = "0";
            }
			LoadPurchaseLots();

		}

		/// <summary>
		/// Loads the purchase order
		/// </summary>
		/// <param name="oDA">A reference to the DataAccess object</param>
		public PurchaseOrder LoadPurchaseOrder(BaseDataAccess oDA, string ValueID, byte Status)
		{
			m_oDA = oDA;
			this.m_oTempDataAccess = new TempDataAccess(m_oDA);
			this.m_oLandedCostDataAccess = new LandedCostDataAccess(m_oDA);
			// The header and parts are loaded before the lots and quote info, because both of
			// those read the ID and parts that LoadDetail fills in.
			LoadPurchaseOrder(ValueID, Status);
			LoadPurchaseLots();
            LoadDealerQuoteInfo();
			return this;
		}

        public POFaxEmailMethods POMethod
        {
            get { return m_ePOMethod; }
            set { m_ePOMethod = value; }
        }

        /// <summary>
        /// Gets or sets the flag denoting if this PO was sent to the vendor
        /// </summary>
        public Nullable<bool> IsSent
        {
            get { return m_IsSent; }
            set { m_IsSent = value; }
        }

        public DealerQuoteInfo QuoteInfo
        {
            get { return m_oQuoteInfo; }
            set { m_oQuoteInfo = value; }
        }

        public bool ShippingCostISNull
        {
            get { return m_fShippingCost == -9999; }
        }

        public string Comment
        {
            get { return m_sComment; }
            set { m_sComment = value; }
        }

        public DateTime HoldDate
        {
            get { return m_dtHoldDate; }
            set { m_dtHoldDate = value; }
        }

        public bool IsOutstanding
        {
            get { return m_IsOutstanding; }
            set{ m_IsOutstanding = value; }
        }

        public int CurrencyID
        {
            get { return m_iCurrencyID; }
            set { m_iCurrencyID = value; }
        }

        public string CurrencyName
        {
            get { return m_sCurrencyName; }
            set { m_sCurrencyName = value; }
        }

        public List<LandedCost> LandedCosts
        {
            get { return m_lLandedCosts; }
            set { m_lLandedCosts = value; }
        }

		/// <summary>
		/// Gets a next free purchase order number
		/// </summary>
		/// <returns>The next free purchase order number</returns>
		private int GetNextPurchaseOrderNumber()
		{
			return m_oTempDataAccess.GetNextPurchaseOrderNumber(ref _readStamp);
		}
		/// <summary>
		/// Saves the purchase order to the DataBase(transaction)
		/// </summary>
		/// <param name="VendorID">The vendor ID</param>
		/// <param name="ShippingAddressID">The shipping address ID</param>
		/// <param name="ShippingMethod">The shipping method</param>
		/// <param name="ExpectedDate">The expected date the item arrives</param>
		/// <param name="ShippingCost">The shipping cost</param>
		/// <param name="aPurchasedParts">Array containing the purchased parts associated with <see cref="m_sPOID" /></param>
        /// <param name="status">Enum value of the status of the PartsPurchaseGroup that this purchase order was generated from.</param>
		/// <param name="IsStock">Boolean variable indicating if the POs contain stock parts exclusively (true) or not at all (false)</param>
        /// <param name="UpdatePO">Boolean variable indicating whether or not the PO should be updated</param>
		/// <param name="FOBID">The ID of the FOB to associate with the PO</param>
		/// <param name="FOBName">The name of the purchaser's FOB</param>
		/// <param name="vendorInvoiceNumber">The vendor invoice number</param>
        /// <param name="bInternalRequisition">Boolean value indicating whether or not this is an in repair shop purchased part</param>
        /// <param name="lLandedCosts">The landed costs associated with the PO</param>
        public void Save(string VendorID, string ShippingAddressID, string ShippingMethod, DateTime ExpectedDate,
			double ShippingCost, ArrayList aPurchasedParts, PurchasedPartStatusEnum status, bool IsStock, bool UpdatePO, string FOBID, string FOBName, string vendorInvoiceNumber, bool bInternalRequisition, string Comment, DateTime HoldDate, int currencyID, bool isOutstanding, List<LandedCost> lLandedCosts, Nullable<bool> IsSent)
		{
			m_sFOBName = FOBName;
			// A null landed cost list falls back to the list already held by this order.
			this.Save(VendorID, ShippingAddressID,ShippingMethod,ExpectedDate,ShippingCost,aPurchasedParts,status,IsStock, UpdatePO,FOBID,vendorInvoiceNumber, bInternalRequisition, Comment, HoldDate, currencyID, isOutstanding, lLandedCosts ?? LandedCosts, IsSent);
		}

		/// <summary>
		/// Saves the purchase order to the DataBase(transaction)
		/// </summary>
		/// <param name="VendorID">The vendor ID</param>
		/// <param name="ShippingAddressID">The shipping address ID</param>
		/// <param name="ShippingMethod">The shipping method</param>
		/// <param name="ExpectedDate">The expected date the item arrives</param>
		/// <param name="ShippingCost">The shipping cost</param>
		/// <param name="aPurchasedParts">Array containing the purchased parts associated with <see cref="m_sPOID" /></param>
        /// <param name="status">Enum value of the status of the PartsPurchaseGroup that this purchase order was generated from.</param>
		/// <param name="IsStock">Boolean variable indicating if the POs contain stock parts exclusively (true) or not at all (false)</param>
        /// <param name="UpdatePO">Boolean variable indicating whether or not the PO should be updated</param>
		/// <param name="FOBID">The ID of the FOB to associate with the PO</param>
		/// <param name="vendorInvoiceNumber">The vendor invoice number</param>
        /// <param name="bInternalRequisition">Boolean value indicating whether or not this is an in repair shop purchased part</param>
        /// <param name="lLandedCost">The landed costs to associate with the PO</param>
        public void Save(string VendorID, string ShippingAddressID, string ShippingMethod, DateTime ExpectedDate, 
			double ShippingCost, ArrayList aPurchasedParts, PurchasedPartStatusEnum status, bool IsStock, bool UpdatePO, string FOBID, string vendorInvoiceNumber, bool bInternalRequisition, string Comment, DateTime HoldDate, int currencyID, bool isOutstanding, List<LandedCost> lLandedCost, Nullable<bool> IsSent) 
		{
            SqlConnection WTSDBConnection = null;
            SqlTransaction WTSDBTransaction = null;

			// A PO counts as new while its ID is still the placeholder: the empty GUID string, or
			// "0" once Initialize has switched to the FENMERO schema.
			bool bIsNewPO = (this.m_sPurchaseOrderID==System.Guid.Empty.ToString() || m_sPurchaseOrderID == "0");
			bool bCanProcessPartForInventory = false, bProcessIsChanging = false;
            bool bStatusIsChanging;
            PurchasedPartStatusEnum tempPartStatus = status, tempStatus;

            try
            {
                if (UpdatePO)
                {
                    if (bIsNewPO)
                    {
                        // The number reserved in GetNextPurchaseOrderNumber is passed by ref with
                        // the read stamp taken then, so the saved number can come back different
                        // and m_nPurchaseOrderID is updated in place.
                        m_sPurchaseOrderID = m_oTempDataAccess.SavePurchaseOrder(ref m_nPurchaseOrderID, _readStamp, VendorID, ShippingAddressID, ShippingMethod, ExpectedDate, ShippingCost, tempPartStatus, IsStock, FOBID, vendorInvoiceNumber, Comment, HoldDate, currencyID, isOutstanding, IsSent);
                        m_sPOID = m_sPurchaseOrderID;

                        if (m_oDA.SchedulerConfiguration.UseFENMEROSchema)
                        {
                            WTSDBConnection = new SqlConnection(m_oDA.FENMEROConnectionString);
                        }
                        else
                        {
                            WTSDBConnection = new SqlConnection(m_oDA.CalnovioConnectionString);
                        }
                        WTSDBConnection.Open();
                        // This transaction covers only the line item status updates below; the PO
                        // header saved above is already written and is not rolled back if one of
                        // them fails.
                        WTSDBTransaction = WTSDBConnection.BeginTransaction();

                        //set production status for all line items
                        foreach (PurchasedPart oPurchasedPart in aPurchasedParts)
                        {
                            // Every part on a new PO marks its work order line item InProcess,
                            // whatever the part's own status.
                            m_oDA.UpdateLineItemProductionStatus(WTSDBConnection, WTSDBTransaction, m_oDA.GetLineItemIDForPart(oPurchasedPart.PartID), ProductionStatus.InProcess);
                        }
                        // Commit before closing the connection, otherwise disposing an open
                        // transaction rolls the status updates back.
                        if(WTSDBTransaction != null)
                        {
                            WTSDBTransaction.Commit();
                            WTSDBTransaction.Dispose();
                            WTSDBTransaction = null;
                        }
                        if(WTSDBConnection != null)
                        {
                            // Close is only attempted on a connection that is still usable; a
                            // broken one is just disposed.
                            if(WTSDBConnection.State != ConnectionState.Closed && WTSDBConnection.State != ConnectionState.Broken)
                            {
                                WTSDBConnection.Close();
                            }
                            WTSDBConnection.Dispose();
                            WTSDBConnection = null;
                        }
                    }
                    else
                    {
                        m_oTempDataAccess.UpdatePurchaseOrder(m_sPurchaseOrderID, PurchaseOrderNumber, VendorID, ShippingAddressID, ShippingMethod, ExpectedDate, ShippingCost, status, FOBID, vendorInvoiceNumber, Comment, HoldDate, currencyID, isOutstanding, IsSent);
                    }
                }
                m_sFOBID = FOBID;
                m_sVendorID = VendorID;
                m_sShippingAddressID = ShippingAddressID;
                m_sShippingMethod = ShippingMethod;
                m_dExpectedDate = ExpectedDate;
                m_fShippingCost = ShippingCost;
                m_alPurchasedParts = aPurchasedParts;
                // tempStatus keeps the PO's status from before this save, and the branches below
                // compare the new status against it. It must be read before
                // m_ePurchasedPartStatusEnum is overwritten.
                tempStatus = m_ePurchasedPartStatusEnum;
                bStatusIsChanging = tempStatus != status;
                if (bStatusIsChanging)
                {
                    m_ePurchasedPartStatusEnum = status;
                }

                // Instantiate a new application object for working with inventory
                ZALDETIA.InventoryManager.ApplicationObject oInventoryAO = new ZALDETIA.InventoryManager.ApplicationObject();
                oInventoryAO.Initialize(m_oDA.SchedulerConfiguration);

                //now insert parts
                foreach (PurchasedPart part in aPurchasedParts)
                {
                    part.PurchaseOrderID = m_sPurchaseOrderID;

                    // If this is a stock PO
                    if (IsStock)
                    {
                        // If this is part is to be saved in the master database
                        if (part.Status == PurchasedPartStatusEnum.NotPurchased)
                        {
                            // We will get an ArgumentOutOfRangeException if we try to set Status
                            // to any status higher than Saved when it is not attached to a work order
                            // Prevent that from occurring here.
                            bCanProcessPartForInventory = true;
                        }
                        else
                        {
                            // We already have this stock part in the master database and are
                            // not going to overwrite this information
                            bCanProcessPartForInventory = false;
                        }
                    }
                    else
                    {
                        // If the purchased part has no sequence number, we are
                        // missing information in the master database
                        if (part.SequenceNumber == null || part.SequenceNumber == string.Empty)
                        {
                            // We will get an ArgumentOutOfRangeException if we try to set Status
                            // to any status higher than Saved when it is not attached to a work order
                            // Prevent that from occurring here.
                            bCanProcessPartForInventory = true;
                        }
                        else
                        {
                            // We already have this information in the master database
                            // and are not going to overwrite this information
                            bCanProcessPartForInventory = false;
                        }
                    }


                    if (status == PurchasedPartStatusEnum.Received || status == PurchasedPartStatusEnum.Accepted)
                    {
                        if (bCanProcessPartForInventory)
                        {
                            tempPartStatus = PurchasedPartStatusEnum.Ordered;
                        }
                    }
                    if (part.isFlaggedForDeletion)
                    {
                        m_oTempDataAccess.DeletePurchasedPart(part.ID);
                    }
                    else
                    {
                        // When the PO status changes, only parts still at the PO's old status
                        // follow it, and only to Ordered; a move to Received, Accepted or Closed
                        // leaves part.Status as it is here.
                        if (bStatusIsChanging && part.Status == tempStatus)
                        {
                            if (status == PurchasedPartStatusEnum.Ordered)
                            {
                                part.Status = status;
                            }
                        }
                        //handle newly-created Purchased Order, so we can continue with the proper inventory processing
                        //  using Purchase Orders from internal repair shop Requisition POs
                        else if (bInternalRequisition && status == PurchasedPartStatusEnum.Ordered)
                        {
                            part.Status = status;
                            // Treating the old status as NotPurchased lets a requisition part that
                            // has just been ordered go through the ordered-quantity branch below.
                            tempStatus = PurchasedPartStatusEnum.NotPurchased;
                        }

                        if (part.Status == PurchasedPartStatusEnum.NotPurchased)
                        {
                            if (status == PurchasedPartStatusEnum.Ordered || status == PurchasedPartStatusEnum.Received || status == PurchasedPartStatusEnum.Accepted)
                            {
                                // bProcessIsChanging marks the NotPurchased to Ordered step for
                                // this part, so its ordered quantity is added to inventory once,
                                // in this save only.
                                part.Status = PurchasedPartStatusEnum.Ordered;
                                bProcessIsChanging = true;
                            }
                            else
                            {
                                bProcessIsChanging = false;
                            }
                        }
                        else
                        {
                            bProcessIsChanging = false;
                        }
                        // POExpectedDate always follows the PO; ExpectedReceiveDate follows it
                        // only when the part has not been given its own date.
                        part.PartExpectedDate["POExpectedDate"] = ExpectedDate;
                        if (!Convert.ToBoolean(part.PartExpectedDate["IsOverwriteExpectedDate"]))
                        {
                            part.PartExpectedDate["ExpectedReceiveDate"] = ExpectedDate;
                        }
                        //can only delete or update parts for an unclosed po 
                        if (!IsStock)
                        {
                            //NOTE: If this is a stock PO and is being closed, work order parts will NOT have saved entries
                            //but if they exist, they must be updated with new status, e.g. 'Received'
                            if (bIsNewPO || bCanProcessPartForInventory)
                            {
                                // New POs and parts lacking master data are inserted; everything
                                // else is updated in place.
                                m_oTempDataAccess.SavePurchasedParts(part);
                            }
                            else if ((tempStatus == PurchasedPartStatusEnum.Ordered || tempStatus == PurchasedPartStatusEnum.Accepted) && status == PurchasedPartStatusEnum.Closed)
                            {
                                m_oTempDataAccess.UpdatePurchasedPart(part.ID, part.PartSequenceID, part.Quantity, part.Description, part.Cost, (int)PurchasedPartStatusEnum.Closed, part.PartExpectedDate, part.QuantityReceived, null, part.Comment, part.GLAccountNumber, false, part.VarianceReasonID, part.VarianceComment, part.PartPromisedDate, part.PurchasedPartOrder, part.Reintegrate);
                            }
                            else
                            {
                                m_oTempDataAccess.UpdatePurchasedPart(part.ID, part.PartSequenceID, part.Quantity, part.Description, part.Cost, (int)part.Status, part.PartExpectedDate, part.QuantityReceived, null, part.Comment, part.GLAccountNumber, false, part.VarianceReasonID, part.VarianceComment, part.PartPromisedDate, part.PurchasedPartOrder, part.Reintegrate);
                            }
                        }
                        else
                        {
                            if ((tempStatus == PurchasedPartStatusEnum.Ordered || tempStatus == PurchasedPartStatusEnum.Accepted) && status == PurchasedPartStatusEnum.Closed)
                            {
                                // UpdatePurchasedPart returns false when no row matches, and the
                                // part is then inserted instead, so a stock part is never lost on
                                // close.
                                if (!m_oTempDataAccess.UpdatePurchasedPart(part.ID, part.PartSequenceID, part.Quantity, part.Description, part.Cost, (int)PurchasedPartStatusEnum.Closed, part.PartExpectedDate, part.QuantityReceived, part.VendorPartNumber, part.Comment, part.GLAccountNumber, false, part.VarianceReasonID, part.VarianceComment, part.PartPromisedDate, part.PurchasedPartOrder, part.Reintegrate))
                                {
                                    // Stock purchase orders...
                                    // If we are not able to find a stock part with criteria, the stock part is being
                                    // being purchased for work orders on a given day other than the day when it was saved.
                                    // Downloaded versions of work orders will have a modified date equal to the current date
                                    // to ensure transfer, so the matching criteria will fail. Since we are finding that the
                                    // stock part does not exist for a stock purchase order that is being closed, we will
                                    // absolutely save it. Hence the special case here.
                                    m_oTempDataAccess.SavePurchasedParts(part);
                                }
                            }
                            else if (!m_oTempDataAccess.UpdatePurchasedPart(part.ID, part.PartSequenceID, part.Quantity, part.Description, part.Cost, (int)part.Status, part.PartExpectedDate, part.QuantityReceived, part.VendorPartNumber, part.Comment, part.GLAccountNumber, false, part.VarianceReasonID, part.VarianceComment, part.PartPromisedDate, part.PurchasedPartOrder, part.Reintegrate))
                            {
                                m_oTempDataAccess.SavePurchasedParts(part);
                            }
                        }

                        //also update WorkOrder link if needed
                        if (part.WorkOrderNumber != null && part.WorkOrderNumber.Length > 0 && part.UpdateWorkOrderLink)
                        {
                            m_oTempDataAccess.SavePurchasedPartsWorkOrderLink(part);
                        }

                        //now process inventory transaction for receiving.
                        if (part.Status != PurchasedPartStatusEnum.NotPurchased)
                        {
                            InventoryItem originalInventoryItem = null, inventoryItem = null;

                            // An empty GUID or "0" ItemMasterID means no item master link, so the
                            // item is looked up by its part code instead.
                            if (part.ItemMasterID != System.Guid.Empty.ToString() && part.ItemMasterID != "0")
                            {
                                // The item is fetched twice so that one copy keeps the values from
                                // before the changes below; both copies are passed to
                                // SaveInventoryItem.
                                originalInventoryItem = m_oDA.GetInventoryItem(part.ItemMasterID);
                                inventoryItem = m_oDA.GetInventoryItem(part.ItemMasterID);
                            }
                            else
                            {
                                originalInventoryItem = m_oDA.GetInventoryItemByCode(part.PartNumber);
                                inventoryItem = m_oDA.GetInventoryItemByCode(part.PartNumber);

                                // An item matched by code while the PO status stays Ordered is
                                // handled as if it were not yet purchased.
                                if (!bStatusIsChanging && tempStatus == PurchasedPartStatusEnum.Ordered)
                                {
                                    tempStatus = PurchasedPartStatusEnum.NotPurchased;
                                }
                            }

                            // If no inventory item is found, the part is saved but stock
                            // quantities are left alone.
                            if (originalInventoryItem != null && inventoryItem != null)
                            {
                                
                                // Inventory is only adjusted when something changed: the part's
                                // status, a nonzero received quantity, missing master data or the
                                // PO status.
                                if (part.Status != part.PreviousStatus || part.QuantityReceived != 0 || bCanProcessPartForInventory || bStatusIsChanging)
                                {
                                    if (tempStatus != PurchasedPartStatusEnum.Ordered && bCanProcessPartForInventory != false && part.Status == PurchasedPartStatusEnum.Ordered || ((bCanProcessPartForInventory || bProcessIsChanging)))
                                    {
                                        // Quantities are converted to stock units by
                                        // ConversionFactor; ordering 5 boxes with a factor of 12
                                        // adds 60 to OrderedQuantity.
                                        inventoryItem.OrderedQuantity += (part.Quantity * part.ConversionFactor);

                                        foreach (ItemLocation oItemLocation in inventoryItem.ItemLocations)
                                        {
                                            // Only the location whose BranchID equals the PO's
                                            // shipping address is adjusted; if none matches, only
                                            // the item totals change.
                                            if (oItemLocation.BranchID.ToString() == ShippingAddressID)
                                            {
                                                oItemLocation.QuantityOnOrdered += (part.Quantity * part.ConversionFactor);
                                            }
                                        }

                                        if (m_oDA.SchedulerConfiguration.UseFENMEROSchema)
                                        {
                                            //must always pass in a default item supplier category
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, "0", m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                        else
                                        {
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, System.Guid.Empty.ToString(), m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                    }
                                    else if ((part.Status == PurchasedPartStatusEnum.Received || part.Status == PurchasedPartStatusEnum.Accepted || part.Status == PurchasedPartStatusEnum.Ordered)
                                        && (tempStatus == PurchasedPartStatusEnum.Ordered || tempStatus == PurchasedPartStatusEnum.Accepted || tempStatus == PurchasedPartStatusEnum.Received)
                                        && status != PurchasedPartStatusEnum.Closed)
                                    {
                                        // Receiving adds QuantityReceived in stock units to
                                        // received, available and on hand alike; 3 boxes at a
                                        // factor of 12 add 36 to each.
                                        inventoryItem.ReceivedQuantity += (part.QuantityReceived * part.ConversionFactor);
                                        inventoryItem.AvailableQuantity += (part.QuantityReceived * part.ConversionFactor);
                                        inventoryItem.OnHandQuantity += (part.QuantityReceived * part.ConversionFactor);

                                        // The change to the ordered quantity depends on the
                                        // previous received amount and on both the old and new
                                        // statuses, so it is left to
                                        // PurchaseLib.CalculateOrderedQuantity rather than simply
                                        // subtracting what was received.
                                        inventoryItem.OrderedQuantity += PurchaseLib.CalculateOrderedQuantity(part.Quantity, part.QuantityReceived, part.PreviousQuantityReceived, status, tempStatus, part.ConversionFactor, part.Status);

                                        foreach (ItemLocation oItemLocation in inventoryItem.ItemLocations)
                                        {
                                            if (oItemLocation.BranchID.ToString() == ShippingAddressID)
                                            {
                                                oItemLocation.AvailableQuantity += (part.QuantityReceived * part.ConversionFactor);
                                                oItemLocation.QuantityOnHand += (part.QuantityReceived * part.ConversionFactor);
                                                oItemLocation.ReceivedQuantity += (part.QuantityReceived * part.ConversionFactor);
                                                oItemLocation.QuantityOnOrdered += PurchaseLib.CalculateOrderedQuantity(part.Quantity, part.QuantityReceived, part.PreviousQuantityReceived, status, tempStatus, part.ConversionFactor, part.Status);
                                            }
                                        }
                                        if (m_oDA.SchedulerConfiguration.UseFENMEROSchema)
                                        {
                                            //this will set the AverageCost to the Supplier's SupplierCost/InventoryConversionFactor
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, "0", m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                        else
                                        {
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, System.Guid.Empty.ToString(), m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                    }
                                    else if (tempStatus == PurchasedPartStatusEnum.Ordered && (status == PurchasedPartStatusEnum.Closed || part.Status == PurchasedPartStatusEnum.Closed))
                                    {
                                        //reset inventory item values, which should have been online during this process anyway
                                        //pevious status will be closed
                                        inventoryItem.OrderedQuantity -= part.Quantity * part.ConversionFactor;
                                        foreach (ItemLocation oItemLocation in inventoryItem.ItemLocations)
                                        {
                                            if (oItemLocation.BranchID.ToString() == ShippingAddressID)
                                            {
                                                oItemLocation.QuantityOnOrdered -= (part.Quantity * part.ConversionFactor);
                                            }
                                        }
                                        if (m_oDA.SchedulerConfiguration.UseFENMEROSchema)
                                        {
                                            //must always pass in a default item supplier category
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, "0", m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                        else
                                        {
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, "0", m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                    }
                                    else if (tempStatus == PurchasedPartStatusEnum.Accepted && (status == PurchasedPartStatusEnum.Closed || part.Status == PurchasedPartStatusEnum.Closed))
                                    {
                                        // For a PO that was Accepted, a part still Ordered gives
                                        // back its full quantity, while Accepted or Closed parts
                                        // pass 0 as received so that only the outstanding
                                        // remainder is settled.
                                        if (part.Status == PurchasedPartStatusEnum.Ordered)
                                        {
                                            inventoryItem.OrderedQuantity -= (part.Quantity * part.ConversionFactor);
                                            foreach (ItemLocation oItemLocation in inventoryItem.ItemLocations)
                                            {
                                                if (oItemLocation.BranchID.ToString() == ShippingAddressID)
                                                {
                                                    oItemLocation.QuantityOnOrdered -= (part.Quantity * part.ConversionFactor);
                                                }
                                            }
                                        }
                                        else if (part.Status == PurchasedPartStatusEnum.Accepted || part.Status == PurchasedPartStatusEnum.Closed)
                                        {
                                            inventoryItem.OrderedQuantity += PurchaseLib.CalculateOrderedQuantity(part.Quantity, 0, part.PreviousQuantityReceived, status, tempStatus, part.ConversionFactor, part.Status);
                                            foreach (ItemLocation oItemLocation in inventoryItem.ItemLocations)
                                            {
                                                if (oItemLocation.BranchID.ToString() == ShippingAddressID)
                                                {
                                                    oItemLocation.QuantityOnOrdered += PurchaseLib.CalculateOrderedQuantity(part.Quantity, 0, part.PreviousQuantityReceived, status, tempStatus, part.ConversionFactor, part.Status);
                                                }
                                            }
                                        }

                                        if (m_oDA.SchedulerConfiguration.UseFENMEROSchema)
                                        {
                                            //must always pass in a default item supplier category
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, "0", m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                        else
                                        {
                                            m_oDA.SaveInventoryItem(originalInventoryItem, inventoryItem, System.Guid.Empty.ToString(), m_sPurchaseOrderID, ShippingAddressID);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // The lots take the PO ID only now, because a new PO receives its real ID during
                // this save.
                m_oPurchaseLotList.PurchaseOrderID = PONumberID;
                m_oPurchaseLotList.SyncListAndDataSet();
                m_oDA.SavePurchaseLots(this.m_oPurchaseLotList.PurchaseLotsData);
                foreach (PurchaseLot oPL in m_oPurchaseLotList)
                {
                    // We load our average cost on the client; in SaveInventoryItem (called above)
                    // we save to the DB; now we need to update the PurchaseLots in the DB.
                    // This is simplest to do in a for loop here, over a multiple item flavor
                    // of UpDatePurchaseLotAverageCost (which just loops here, anyway.)
                    if (oPL.IsNew())
                    {
                        // A new lot adds its full received quantity to the average cost, while an
                        // existing lot adds only the change, so saving the same PO again does not
                        // count stock twice.
                        m_oDA.UpdatePurchaseLotAverageCost(oPL.ItemID, oPL.ReceivedDateTime, oPL.ReceivedQuantity);
                    }
                    else
                    {
                        m_oDA.UpdatePurchaseLotAverageCost(oPL.ItemID, oPL.ReceivedDateTime, oPL.ReceivedQuantityChange);
                    }
                }

                // lLandedCost must not be null here; the overload that takes FOBName substitutes
                // the LandedCosts property for a null list.
                if (lLandedCost.Count > 0)
                {
                    // Identical parts are merged first so each landed cost filters against one
                    // entry per part rather than against duplicate lines.
                    List<PurchasedPart> tmpCombinedPPList = PurchaseLib.CombineIdenticalPurchasedParts(aPurchasedParts, IsStock, m_sPurchaseOrderID);
                    foreach (LandedCost lc in lLandedCost)
                    {
                        lc.UpdatePPGFilterIDs(tmpCombinedPPList, IsStock);
                    }
                    m_oLandedCostDataAccess.SaveLandedCosts(lLandedCost, m_sPurchaseOrderID);
                }
            }
            catch (Exception e)
            {
                throw e;
            }
		}

		/// <summary>
		/// Method to get parts that belong to a PO. (one PO per workorder part)
		/// </summary>
		public ArrayList GetPurchasedParts(string WorkOrderId, string PartSequenceId)
		{
			if(m_oDA.SchedulerConfiguration.UseFENMEROSchema)
			{
				// FENMERO IDs are parsed as integers and other IDs as GUIDs; input in the wrong form
				// throws.
				return GetPurchasedParts(Convert.ToInt32(WorkOrderId), Convert.ToInt32(PartSequenceId));
			}
			return GetPurchasedParts(new System.Guid(WorkOrderId), new System.Guid(PartSequenceId));
		}

		private ArrayList GetPurchasedParts(int WorkOrderId, int PartSequenceId)
		{
			DataTable dtblPO = m_oDA.GetPurchaseOrder(WorkOrderId.ToString(), (byte)PurchasedPartStatusEnum.Ordered, PartSequenceId.ToString());
			ArrayList aPurchasedParts = new ArrayList();
			int PurchaseOrderId = -1;
			if(dtblPO.Rows.Count > 0)
			{
				PurchasedPart part = null;
				foreach(DataRow dr in dtblPO.Rows)
				{
					part = new PurchasedPart(m_oDA);
					part.ID = Convert.ToString(dr["PurchasedPartID"]);
					part.PurchaseOrderID = Convert.ToString(dr["PurchaseOrderID"]);
					// The PO ID comes from the first row, so all rows are expected to belong to
					// the same PO.
					if(PurchaseOrderId == -1)
					{
						PurchaseOrderId = Convert.ToInt32(part.PurchaseOrderID);
					}
					part.PONumber = Convert.ToString(dr["PONumber"]);
					part.SONumber = Convert.ToString(dr["SONumber"]);
					part.PartSequenceNumber = Convert.ToString((int)dr["PartSequenceNumber"]);
					part.Cost = Convert.ToDouble(dr["Cost"]);
					part.Description = Convert.ToString(dr["Description"]);
					part.PartID = Convert.ToString(dr["PartID"]);
					part.PartNumber = Convert.ToString(dr["Code"]);
					part.PartSequenceID = Convert.ToString(dr["PartSequenceID"]);
					part.Quantity = Convert.ToDouble(dr["Quantity"]);
					part.QuantityReceived = Convert.ToDouble(dr["ReceivedQuantity"]);
					part.Status = (PurchasedPartStatusEnum)Convert.ToInt32(Convert.ToByte(dr["Status"]));
					if(dr["AccCode"] != null)
					{
						part.GLAccountNumber = Convert.ToString(dr["AccCode"]);
					}							
					if (dr["PurchasedPartOrder"] != DBNull.Value) { part.PurchasedPartOrder = (int)dr["PurchasedPartOrder"];}
					else{part.PurchasedPartOrder = 0;}
					aPurchasedParts.Add(part);
					part = null;
				}
			}
			if(PurchaseOrderId!=-1)
			{
				// The header is loaded only when exactly one row comes back; otherwise the parts
				// are returned without any PO details.
				dtblPO = m_oDA.GetPurchaseOrder(PurchaseOrderId.ToString(), (byte)0);
				//should be only and exeptionally only on po
				if(dtblPO.Rows.Count==1)
				{
					//load PO info into PO object
					DataRow dr = dtblPO.Rows[0];
					LoadDetail(dr, aPurchasedParts);
				}
			}
			return aPurchasedParts;
		}

		private ArrayList GetPurchasedParts(Guid WorkOrderId, Guid PartSequenceId)
		{
			DataTable dtblPO = m_oDA.GetPurchaseOrder(WorkOrderId.ToString(), (byte)PurchasedPartStatusEnum.Ordered, PartSequenceId.ToString());
			ArrayList aPurchasedParts = new ArrayList();
			string PurchaseOrderId = Guid.Empty.ToString();
			if (m_oDA.SchedulerConfiguration.UseFENMEROSchema) PurchaseOrderId = "0";
			if(dtblPO.Rows.Count > 0)
			{
				PurchasedPart part = null;
				foreach(DataRow dr in dtblPO.Rows)
				{
					part = new PurchasedPart(m_oDA);
					part.ID = Convert.ToString(dr["PurchasedPartID"]);
					part.PurchaseOrderID = Convert.ToString(dr["PurchaseOrderID"]);
					// The first row's PO ID replaces the placeholder, which is the empty GUID or
					// "0".
					if(PurchaseOrderId==System.Guid.Empty.ToString() || PurchaseOrderId == "0")
					{
						PurchaseOrderId = part.PurchaseOrderID;
					}
					part.PONumber = Convert.ToString(dr["PONumber"]);
					part.SONumber = Convert.ToString(dr["SONumber"]);
					part.PartSequenceNumber = Convert.ToString((int)dr["PartSequenceNumber"]);
					part.Cost = Convert.ToDouble(dr["Cost"]);
					part.Description = Convert.ToString(dr["Description"]);
					part.PartID = Convert.ToString(dr["PartID"]);
					part.PartNumber = Convert.ToString(dr["Code"]);
					part.PartSequenceID = Convert.ToString(dr["PartSequenceID"]);
					part.Quantity = Convert.ToDouble(dr["Quantity"]);
					part.QuantityReceived = Convert.ToDouble(dr["ReceivedQuantity"]);
					part.Status = (PurchasedPartStatusEnum)Convert.ToInt32(Convert.ToByte(dr["Status"]));
					if(dr["AccCode"] != null)
					{
						part.GLAccountNumber = Convert.ToString(dr["AccCode"]);
					}							
					if (dr["PurchasedPartOrder"] != DBNull.Value) { part.PurchasedPartOrder = (int)dr["PurchasedPartOrder"]; }
					else {part.PurchasedPartOrder = 0; }
					aPurchasedParts.Add(part);
					part = null;
				}
			}
			if(PurchaseOrderId != System.Guid.Empty.ToString() && PurchaseOrderId != "0")
			{
				dtblPO = m_oDA.GetPurchaseOrder(PurchaseOrderId, (byte)0);
				//should be only and exeptionally only on po
				if(dtblPO.Rows.Count==1)
				{
					//load PO info into PO object
					DataRow dr = dtblPO.Rows[0];
					LoadDetail(dr, aPurchasedParts);
				}
			}
			return aPurchasedParts;
		}

		private void LoadDetail(DataRow oDR, ArrayList oArrayList)
		{
			this.m_sPurchaseOrderID = Convert.ToString(oDR["PurchaseOrderID"]);
			this.m_sPOID = this.m_sPurchaseOrderID;
			this.m_dExpectedDate = (DateTime)oDR["ExpectedDate"];
			this.m_dPurchaseDate = (DateTime)oDR["PurchaseDate"];
			// A missing shipping cost loads as 0, not -9999, so ShippingCostISNull is false for
			// any loaded PO.
			if(oDR["ShippingCost"] != DBNull.Value)
			{
				this.m_fShippingCost = Convert.ToDouble(oDR["ShippingCost"]);
			}
			else
			{
				this.m_fShippingCost = 0;
			}
			if(oDR["ShippingAddressID"] != DBNull.Value)
			{
				this.m_sShippingAddressID = Convert.ToString(oDR["ShippingAddressID"]);
			}
			this.m_sVendorID = Convert.ToString(oDR["VendorID"]);
			this.m_nPurchaseOrderID = int.Parse(Convert.ToString(oDR["PurchaseOrderNumber"]));
			if(oDR["ShippingMethod"] != DBNull.Value)
			{
				this.m_sShippingMethod = Convert.ToString(oDR["ShippingMethod"]);
			}
			// The FOB column is named FOBID or FreightOnBoardID depending on the query that
			// produced the row.
			if(oDR.Table.Columns.Contains("FOBID"))
			{
				if(oDR["FOBID"] != DBNull.Value)
				{
					this.m_sFOBID = Convert.ToString(oDR["FOBID"]);
				}
			}
			else if(oDR["FreightOnBoardID"] != DBNull.Value)
			{
				this.m_sFOBID = Convert.ToString(oDR["FreightOnBoardID"]);
			}
			if(oDR["FOBName"] != DBNull.Value)
			{
				this.m_sFOBName = Convert.ToString(oDR["FOBName"]);
			}
			// Depending on the schema, status arrives as a byte or as an int, and unboxing to the
			// wrong type would throw.
			if(oDR["status"].GetType() == typeof(byte))
			{
				this.m_ePurchasedPartStatusEnum = (PurchasedPartStatusEnum)(byte)oDR["status"];
			}
			else
			{
				this.m_ePurchasedPartStatusEnum = (PurchasedPartStatusEnum)(int)oDR["status"];
			}
			if(oDR["IsStock"] != DBNull.Value)
			{
				// IsStock may be stored as an int, where 1 means true, or as a bit.
				if(oDR["IsStock"].GetType() == typeof(int))
				{
					this.m_bIsStock = ((int)oDR["IsStock"]) == 1;
				}
				else
				{
					this.m_bIsStock = Convert.ToBoolean(oDR["IsStock"]);
				}
			}
			if (oDR["VendorInvoiceNumber"] != DBNull.Value)
			{
				this.m_sVendorInvoiceNumber = oDR["VendorInvoiceNumber"].ToString();
			}
            if (oDR["Comment"] != DBNull.Value)
            {
                this.m_sComment = oDR["Comment"].ToString();
            }
            if (oDR["HoldDate"] != DBNull.Value)
            {
                this.m_dtHoldDate = (DateTime)oDR["HoldDate"];
            }
            if (oDR["CurrencyID"] != DBNull.Value)
            {
                this.m_iCurrencyID = Convert.ToInt32(oDR["CurrencyID"]);
            }
            if (oDR["CurrencyName"] != DBNull.Value)
            {
                this.m_sCurrencyName = oDR["CurrencyName"].ToString();
            }
            if (oDR["IsOutstanding"] != DBNull.Value)
            {
                this.m_IsOutstanding = Convert.ToBoolean(oDR["IsOutstanding"]);
            }
            // ReservedQuoteID is read only under the FENMERO schema; otherwise it stays the empty
            // GUID, and LoadDealerQuoteInfo then derives the quote from the line items.
            if (m_oDA.SchedulerConfiguration.UseFENMEROSchema && oDR["ReservedQuoteID"] != DBNull.Value)
            {
                this.m_sReservedQuoteID = oDR["ReservedQuoteID"].ToString();
            }

            if (oDR["IsSent"] != DBNull.Value)
            {
                this.m_IsSent = Convert.ToBoolean(oDR["IsSent"]);
            }
            else
            {
                // A database null leaves IsSent unknown (null), whereas a new order starts at
                // false.
                this.m_IsSent = null;
            }

            if (oDR["POMethod"] != DBNull.Value)
            {

                this.m_ePOMethod = (POFaxEmailMethods)(byte)Convert.ToInt32(oDR["POMethod"]);
            }

            // When no parts are supplied they are read from the database, and stock POs are
            // filtered by shipping address, which must already be loaded above.
            if (oArrayList == null)
            {
                if (!this.IsStock)
                {
                    this.m_alPurchasedParts = this.m_oTempDataAccess.GetPurchasedParts(this.m_sPurchaseOrderID);
                }
                else
                {
                    this.m_alPurchasedParts = this.m_oTempDataAccess.GetPurchasedPartsForStockPurchaseOrder(this.m_sPurchaseOrderID, this.m_sShippingAddressID);
                }
            }
            else
            {
                this.m_alPurchasedParts = oArrayList;
            }

            // Landed costs are loaded only when the feature is enabled in the configuration;
            // otherwise the list keeps its previous contents.
            if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                List<PurchasedPart> tmpCombinedPPList = PurchaseLib.CombineIdenticalPurchasedParts(m_alPurchasedParts, this.m_bIsStock, this.m_sPurchaseOrderID);
                this.m_lLandedCosts = m_oLandedCostDataAccess.GetLandedCosts(this.m_sPurchaseOrderID, tmpCombinedPPList);
            }
		}

		private void LoadPurchaseLots()
		{
			// The lots are queried by the current ID, which for a new PO is still the placeholder.
			m_oPurchaseLotList = new PurchaseLotList();
			DataSet dt = m_oDA.GetPurchaseLots(this.m_sPurchaseOrderID);
			
			this.m_oPurchaseLotList.PurchaseLotsData = dt;
		}
		private void LoadPurchaseOrder(string PurchaseOrderID, byte Status)
		{
			DataTable dtblPO = m_oDA.GetPurchaseOrder(PurchaseOrderID.ToString(), Status);
			if(dtblPO.Rows.Count == 1)
			{
				DataRow dr = dtblPO.Rows[0];
				LoadDetail(dr, null);
			}
		}
		#endregion

		/// <summary>
		/// Gets or sets the VendorInvoice Number
		/// </summary>
		public string VendorInvoiceNumber
		{
			get {return m_sVendorInvoiceNumber;}
			set {m_sVendorInvoiceNumber = value;}
		}

		/// <summary>
		/// Gets or sets the PurchaseOrder.IsStock flag
		/// </summary>
		public bool IsStock
		{
			get {return m_bIsStock;}
			set {m_bIsStock = value;}
		}
		/// <summary>
		/// Gets or sets the PurchaseOrder.Status
		/// </summary>
		public PurchasedPartStatusEnum PurchasedPartStatusEnum
		{
			get {return m_ePurchasedPartStatusEnum;}
			set {m_ePurchasedPartStatusEnum = value;}
		}
		/// <summary>
		/// Gets the ID of this object
		/// </summary>
		public string PONumberID
		{
			get {return m_sPurchaseOrderID;}
		}
		/// <summary>
		/// Gets or sets the ID of the Vendor
		/// </summary>
		public string VendorID
		{
			get {return m_sVendorID;}
			set {m_sVendorID = value;}
		}
		/// <summary>
		/// Gets or sets the ID of the Shipping Address
		/// </summary>
		public string ShippingAddressID
		{
			get {return m_sShippingAddressID;}
			set {m_sShippingAddressID = value;}
		}
		/// <summary>
		/// Gets or sets the Shipping Method
		/// </summary>
		public string ShippingMethod
		{
			get {return m_sShippingMethod;}
			set {m_sShippingMethod = value;}
		}

		public string FOBID
		{
			get { return m_sFOBID; }
			set { m_sFOBID = value;}
		}
		public string FOBName
		{
			get {return m_sFOBName;}
			set {m_sFOBName = value;}
		}
		/// <summary>
		/// Gets the PO ID
		/// </summary>
		public string POID
		{
			get {return m_sPOID;}
		}
		/// <summary>
		/// Gets or sets the Expected Date
		/// </summary>
		public DateTime ExpectedDate
		{
            get { return m_dExpectedDate; }
            set { m_dExpectedDate = value; }
		}
		/// <summary>
		/// Gets or sets the PurchaseDate
		/// </summary>
		public DateTime PurchaseDate
		{
            get { return m_dPurchaseDate; }
            set { m_dPurchaseDate = value; }
		}
		/// <summary>
		/// Gets or sets the Shipping Cost
		/// </summary>
		public double ShippingCost
		{
            get { return m_fShippingCost; }
            set { m_fShippingCost = value; }
		}
		/// <summary>
		/// Gets the Purchase Order ID
		/// </summary>
		public int PurchaseOrderID
		{
			get {return m_nPurchaseOrderID;}
		}
		/// <summary>
		/// Gets or sets the ArrayList (parts belonging to the PO)
		/// </summary>
		public ArrayList PurchasedParts
		{
            get { return m_alPurchasedParts; }
            set { m_alPurchasedParts = value; }
		}

        public List<PurchasedPart> PurchasedPartsList
        {
            get 
            {
                // The getter returns a new list, so adding to it does not change the order's
                // parts.
                List<PurchasedPart> ppList = new List<PurchasedPart>();
                foreach (PurchasedPart pp in m_alPurchasedParts)
                {
                    ppList.Add(pp);
                }
                return ppList;
            }
            set 
            {
                // The setter refills the existing ArrayList in place, so m_alPurchasedParts must
                // already exist, and holders of that ArrayList see the new contents.
                this.m_alPurchasedParts.Clear();
                List<PurchasedPart> ppList = value;
                foreach (PurchasedPart pp in ppList)
                {
                    this.m_alPurchasedParts.Add(pp);
                }
            }
        }

		/// <summary>
		/// Gets the PurchaseLots associated with the Purchased items
		/// </summary>
		public PurchaseLotList PurchaseLots
		{
			get {return this.m_oPurchaseLotList;}
		}

		#region ICloneable Members

		/// <summary>
		/// Allows you to copy the object.
		/// </summary>
		/// <returns>A new PurchaseOrder object equal to the object to be copied.</returns>
		public object Clone() 
		{
			// The copy is created without Initialize, so it has no data access objects or purchase
			// lots of its own.
			PurchaseOrder p = new PurchaseOrder();
			p.m_dExpectedDate = this.ExpectedDate;
			p.m_dPurchaseDate = this.PurchaseDate;
			p.m_sFOBID = this.FOBID;
			p.m_sFOBName = this.FOBName;
			p.m_bIsStock = this.IsStock;
			p.m_sPOID = this.POID;
			p.m_sPurchaseOrderID = this.PONumberID;
			p.m_ePurchasedPartStatusEnum = this.PurchasedPartStatusEnum;
			p.m_nPurchaseOrderID = this.PurchaseOrderID;
			p.m_nPurchaseOrderID = this.PurchaseOrderNumber;
			p.m_sShippingAddressID = this.ShippingAddressID;
			p.m_fShippingCost = this.ShippingCost;
			p.m_sShippingMethod = this.ShippingMethod;
			p.m_sVendorID = this.VendorID;
			foreach(PurchasedPart part in PurchasedParts)
			{
				// Each part is copied into a new PurchasedPart built on this order's data access
				// object.
				PurchasedPart temppart = new PurchasedPart(m_oDA);
				temppart.ConversionFactor = part.ConversionFactor;
				temppart.Cost = part.Cost;
				temppart.Description = part.Description;
				temppart.GLAccountNumber = part.GLAccountNumber;
				temppart.ID = part.ID;
				temppart.isFlaggedForDeletion = part.isFlaggedForDeletion;
				temppart.isNewPurchasedPart = part.isNewPurchasedPart;
				temppart.ItemMasterID = part.ItemMasterID;
				temppart.PartID = part.PartID;
				temppart.PartNumber = part.PartNumber;
				temppart.PartSequenceID = part.PartSequenceID;
				temppart.PartSequenceNumber = part.PartSequenceNumber;
				temppart.PONumber = part.PONumber;
				temppart.PreviousQuantityReceived = part.PreviousQuantityReceived;
				temppart.PurchasedPartOrder = part.PurchasedPartOrder;
				temppart.PurchaseOrderID = part.PurchaseOrderID;
				temppart.PurchaseUoM = part.PurchaseUoM;
				temppart.Quantity = part.Quantity;
				temppart.QuantityReceived = part.QuantityReceived;
				temppart.QuantityStock = part.QuantityStock;
				temppart.QuantityStockReceived = part.QuantityStockReceived;
				temppart.SONumber = part.SONumber;
				temppart.Status = part.Status;
				temppart.StockUoM = part.StockUoM;
				temppart.VendorID = part.VendorID;
				temppart.VendorPartNumber = part.VendorPartNumber;
				p.PurchasedParts.Add(temppart);
			}
			return p;
		}

		#endregion

        public void LoadDealerQuoteInfo()
        {
            // Quote details are loaded only in dealer systems; otherwise QuoteInfo is left as it
            // was.
            if (m_oDA.SchedulerConfiguration.DealerSystem)
            {
                string sQuoteID = m_sReservedQuoteID;
                m_oQuoteInfo = new DealerQuoteInfo();

                // If this is a dealer purchase order for line items
                if (m_sReservedQuoteID == Guid.Empty.ToString())
                {
                    List<String> sLineItemIDlist = new List<String>();

                    if (m_alPurchasedParts != null)
                    {
                        foreach (PurchasedPart oPurchasedPart in m_alPurchasedParts)
                        {
                            sLineItemIDlist.Add(oPurchasedPart.LineItemID);
                        }
                    }

                    if (sLineItemIDlist.Count > 0)
                    {
                        sQuoteID = m_oDA.GetQuoteIDForLineItems(sLineItemIDlist);
                    }
                }

                DataTable dtblQuote = m_oDA.GetQuoteInfoForDealerPurchaseOrder(sQuoteID);

                // When no quote row is found, QuoteInfo stays an empty DealerQuoteInfo rather than
                // null.
                if (dtblQuote.Rows.Count > 0)
                {
                    DataRow drQuote = dtblQuote.Rows[0];

                    if (drQuote["QuoteNumber"] != DBNull.Value)
                    {
                        m_oQuoteInfo.QuoteNumber = drQuote["QuoteNumber"].ToString();
                    }

                    if (drQuote["QuoteName"] != DBNull.Value)
                    {
                        m_oQuoteInfo.QuoteName = drQuote["QuoteName"].ToString();
                    }

                    if (drQuote["ProjectName"] != DBNull.Value)
                    {
                        m_oQuoteInfo.ProjectName = drQuote["ProjectName"].ToString();
                    }

                    if (drQuote["ClientName"] != DBNull.Value)
                    {
                        m_oQuoteInfo.ClientName = drQuote["ClientName"].ToString();
                    }

                    if (drQuote["ClientTerms"] != DBNull.Value)
                    {
                        m_oQuoteInfo.ClientTerms = drQuote["ClientTerms"].ToString();
                    }

                    if (drQuote["QuoteHeaderComp"] != DBNull.Value)
                    {
                        // Get the salesperson information from the header fields
                        m_oQuoteInfo.SalesPerson = m_oDA.GetQuoteHeaderFieldValueByXML(TormeVex.Zip.UnZipData(((byte[])drQuote["QuoteHeaderComp"])), "salesperson");
                    }
                }
            }
        }
	}
}
