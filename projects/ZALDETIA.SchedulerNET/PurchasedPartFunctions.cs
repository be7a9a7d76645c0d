/*
 * Builds purchased-part records for scheduling from part-sequence data and lists an item's
 * vendors. A PurchasedPart is first created with a BaseDataAccess, which sets its schema-dependent
 * ID defaults. It is then filled by Initialize, which queries one part sequence, or by
 * InitializeFromSingleQuery, which reads an already-fetched DataRow. Both paths share
 * InitializeCommon and the same column-to-field mapping, then look up the part's vendor. Callers
 * later read or adjust properties, mark the part with Delete or NewPurchasedPart, and hand it to
 * TempDataAccess save routines. Vendors wraps TempDataAccess to turn an item's vendor rows into
 * Vendor objects.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	#region CLASS PurchasedPart
	
	/// <summary>
	/// Holds one purchased part: identifiers, quantities in purchase and stock units, cost,
	/// descriptions, statuses and flags that save routines read. ID fields are strings so they can
	/// hold either GUID text or "0"-style keys, depending on the FENMERO schema setting.
	/// </summary>
	public class PurchasedPart : ICloneable
	{
		private string m_sPurchaseOrderID; 
		/// <summary>
		/// Database access passed in by the public constructor or InitializeCommon; it stays null
		/// after the private constructor until GetPurchaseOrderInfo supplies one.
		/// </summary>
		private BaseDataAccess m_oDA; 
		private string m_sWorkOrderNumber;
		private string m_sPartSeqID; 
		private string m_sPartID; 
		private string m_sPartNumber; 
		private double m_fQuantity; 
		private string m_sDescr; 
		private double m_fcost; 
		private string m_sSalesOrderNumber; 
		/// <summary>
		/// Status is the purchased part's own status; the load methods reset it to InitialStatus on
		/// each load.
		/// </summary>
		private PurchasedPartStatusEnum m_enuStatus;
		private PurchasedPartStatusEnum m_enuPreviousStatus;
        /// <summary>
        /// Status of the part sequence itself, copied from the row's PartSequenceStatus column by
        /// the load methods.
        /// </summary>
        private PurchasedPartStatusEnum m_enupsStatus;
		/// <summary>
		/// Helper that runs the part-specific queries; every lookup in this class other than the
		/// conversion-factor getter goes through it.
		/// </summary>
		private TempDataAccess m_tda;
		private string m_sVendorID;
		private double m_fDefaultPurchaseConversionFactor;
		private double m_fQuantityReceived;
		private string m_sVendorPartNumber;
		/// <summary>
		/// Set by the VendorPartNumber and Cost setters only when the value actually changes;
		/// nothing in this class clears it once set, and Clone carries it over.
		/// </summary>
		private bool m_bVendorPartNumberOrCostIsDirty = false;
		/// <summary>
		/// Set by Delete or isFlaggedForDeletion; the part is only marked here, and removal is left
		/// to whoever saves it.
		/// </summary>
		private bool m_bDeleteOnSave;
		private double m_iPrevQuantityReceived;//only use for processing... please whatever you do dont count on this
		private int m_iPurchasedPartOrder;
		private string m_sPONumber;
		private string m_sPartSequenceNumber;
		private string m_sItemMasterID;
		/// <summary>
		/// Cache for PartExpectedDate, filled on first read from the part's ID.
		/// </summary>
		private Hashtable m_partExpectedDate;
		private string m_sID;
		private string m_sGLAccountNumber;
		private bool m_bNewPurchasedPart = false;
		private double m_fQuantityStock;
		private double m_fQuantityStockReceived;
		private string m_sPurchaseUoM;
		private string m_sStockUoM;
		private double m_fConversionFactor;
		private string m_sComment;
		private DateTime m_dActualReceivedDate;
		private DateTime m_dLastReceivedDate;
		private string m_sSequence;
		/// <summary>
		/// Cached copy of the configuration's FENMERO flag, taken when a data access object is
		/// attached.
		/// </summary>
		private bool m_bUseFENMEROSchema;
		/// <summary>
		/// 5546:new purchase line item-identifier on purchased parts
		/// </summary>
		private string m_sLineItemID;
		private int m_iPPGID;
		private bool m_UpdateWorkOrderLink = false;
		private PurchaseLotList m_oPurchaseLotList;
		private string m_sVendorDescription;
		private string m_sPartInstructionDescription;
		private string m_sPartDescription;
		private string m_sPurchaseDescription;
		private string m_sItemMasterDescription;
		private string m_sLineItemDescription;
		private string m_sVarianceReasonID;
		private string m_sVarianceComment;
		private string m_sVarianceName;
		private string m_sVarianceDescription;
		/// <summary>
		/// Other parts of the same group; starts as an empty list so callers can add without a null
		/// check.
		/// </summary>
		private List<PurchasedPart> m_oPurchasedPartGroupParts;
		private bool m_isInProperOrder;
		private DateTime m_dtPromisedDate;
		private bool m_bReintegrate;
		/// <summary>
		/// 5.3.2.7 Volume
		/// </summary>
		private double m_fVolume;
		/// <summary>
		/// 5.3.2.8 Weight
		/// </summary>
		private double m_fWeight;
		/// <summary>
		/// 5.3.2.9 Items Category
		/// </summary>
		private string m_sCategory;
		/// <summary>
		/// 5.3.2.10 Items Class
		/// </summary>
		private string m_sClass;
		/// <summary>
		/// 5.3.2.11 Items Group
		/// </summary>
		private string m_sGroup;

		/// <summary>
		/// private constructor for Clone() call
		/// </summary>
		private PurchasedPart() 
		{
			// Sets the same non-FENMERO defaults as the public constructor: GUID-style IDs as
			// Guid.Empty text and text fields as empty strings. It attaches no data access, so
			// m_oDA and m_tda stay null and the FENMERO adjustment is not applied.
			m_sPurchaseOrderID = System.Guid.Empty.ToString();
			m_sWorkOrderNumber = string.Empty; 
			m_sPartSeqID = System.Guid.Empty.ToString();
			m_sPartID = System.Guid.Empty.ToString();
			m_sPartNumber = string.Empty; 
			m_sDescr = string.Empty;
			m_sSalesOrderNumber = string.Empty; 
			m_sVendorID = System.Guid.Empty.ToString();
			m_sVendorPartNumber = string.Empty; 
			m_sItemMasterID = System.Guid.Empty.ToString();
			m_sID = System.Guid.Empty.ToString();
			m_sGLAccountNumber = "";
			m_sPurchaseUoM = "";
			m_sStockUoM = "";
			m_fConversionFactor = 1;
			m_sComment = string.Empty;
			m_sSequence = string.Empty;

			m_sVendorDescription = "";
			m_sPartInstructionDescription = "";
			m_sPartDescription = "";
			m_sPurchaseDescription = "";
			m_sItemMasterDescription = "";
			m_sLineItemDescription = string.Empty;
			m_sVarianceReasonID = System.Guid.Empty.ToString();
			m_sVarianceComment = "";
			m_sVarianceName = "";
			m_sVarianceDescription = "";
			m_oPurchasedPartGroupParts = new List<PurchasedPart>();
			m_bReintegrate = true;
			m_sCategory = "";
			m_sClass = "";
			m_sGroup = "";
		}

		/// <summary>
		/// construct with database. 
		/// </summary>
		public PurchasedPart(BaseDataAccess oDA)
		{
			// Sets the non-FENMERO defaults first, then replaces the ID defaults below if the
			// configuration asks for the FENMERO schema.
			m_sPurchaseOrderID = System.Guid.Empty.ToString();
			m_sWorkOrderNumber = string.Empty; 
			m_sPartSeqID = System.Guid.Empty.ToString();
			m_sPartID = System.Guid.Empty.ToString();
			m_sPartNumber = string.Empty; 
			m_sDescr = string.Empty;
			m_sSalesOrderNumber = string.Empty; 
			m_sVendorID = System.Guid.Empty.ToString();
			m_sVendorPartNumber = string.Empty; 
			m_sItemMasterID = System.Guid.Empty.ToString();
			m_sID = System.Guid.Empty.ToString();
			m_sGLAccountNumber = "";
			m_sPurchaseUoM = "";
			m_sStockUoM = "";
			m_fConversionFactor = 1;
			m_sComment = string.Empty;
			m_sSequence = string.Empty;

			m_sVendorDescription = "";
			m_sPartInstructionDescription = "";
			m_sPartDescription = "";
			m_sPurchaseDescription = "";
			m_sItemMasterDescription = "";
			m_sLineItemDescription = string.Empty;
			m_sVarianceReasonID = System.Guid.Empty.ToString();
			m_sVarianceComment = "";
			m_sVarianceName = "";
			m_sVarianceDescription = "";
			m_oPurchasedPartGroupParts = new List<PurchasedPart>();
			m_bReintegrate = true;
			m_sCategory = "";
			m_sClass = "";
			m_sGroup = "";

			// The data access and its TempDataAccess wrapper are attached here, so a part built
			// this way can call the lookups without calling Initialize.
			m_oDA = oDA;
			m_tda = new TempDataAccess(oDA);
			m_bUseFENMEROSchema = oDA.SchedulerConfiguration.UseFENMEROSchema;
			if(m_bUseFENMEROSchema)
			{
				// Under the FENMERO schema the ID defaults become "0" instead of Guid.Empty text;
				// LineItemID is set after this block and stays Guid.Empty text under both schemas.
				m_sPurchaseOrderID = "0";
				m_sPartSeqID = "0";
				m_sPartID = "0";
				m_sVendorID = "0";
				m_sItemMasterID = "0";
				m_sID = "0";
				m_sVarianceReasonID = "0";
  		}
			
			m_sLineItemID = System.Guid.Empty.ToString();

		}

		public bool Reintegrate
		{
			get
			{
				return m_bReintegrate;
			}
			set
			{
				m_bReintegrate = value;
			}
		}

		public string VarianceName
		{
			get
			{
				return m_sVarianceName;
			}
			set
			{
				m_sVarianceName = value;
			}
		}

		public string VarianceDescription
		{
			get
			{
				return m_sVarianceDescription;
			}
			set
			{
				m_sVarianceDescription = value;
			}
		}

		public string VarianceReasonID
		{
			get
			{
				return m_sVarianceReasonID;
			}
			set
			{
				m_sVarianceReasonID = value;
			}
		}

		public string VarianceComment
		{
			get
			{
				return m_sVarianceComment;
			}
			set
			{
				m_sVarianceComment = value;
			}
		}

		/// <summary>
		/// 5546:new purchase line item
		/// </summary>
		public string LineItemID
		{
			get
			{
				return m_sLineItemID;
			}
			set
			{
				m_sLineItemID = value;
			}
		}
		/// <summary>
		/// get/set the m_iPPGID field
		/// </summary>
		public int PurchasedPartsGroupsID
		{
			get
			{
				return m_iPPGID;
			}
			set
			{
				m_iPPGID = value;
			}
		}

		public string WorkOrderNumber
		{
			get
			{
				return m_sWorkOrderNumber;
			}
			set
			{
				m_sWorkOrderNumber = value;
			}
		}

		public string GLAccountNumber
		{
			get
			{
				return m_sGLAccountNumber;
			}
			set
			{
				m_sGLAccountNumber = value;
			}
		}

		public string PurchaseOrderID
		{
			get
			{
				return m_sPurchaseOrderID;
			}
			set
			{
				m_sPurchaseOrderID = value;
			}
		}

		public string ID
		{
			get
			{
				return m_sID;
			}
			set
			{
				m_sID = value;
			}
		}

		public string VendorPartNumber
		{
			get
			{
				return m_sVendorPartNumber;
			}
			set
			{
				// Comparing before assigning means that setting the same vendor part number again
				// leaves the dirty flag untouched.
				if(this.m_sVendorPartNumber != value)
				{
					m_bVendorPartNumberOrCostIsDirty = true;
				}
				m_sVendorPartNumber = value;
			}
		}

		public Hashtable PartExpectedDate
		{
			get
			{
				// A part made without data access gets a TempDataAccess built with no arguments
				// here, so the expected-date lookup can still run.
				if(m_tda == null)
					m_tda = new TempDataAccess();

				// The lookup runs once and the result is reused. If the lookup returns null, it
				// runs again on the next read, and a value given to the setter replaces the cached
				// one.
				if(m_partExpectedDate == null)
					m_partExpectedDate = m_tda.GetPartExpectedDate(this.ID);

				return m_partExpectedDate;
			}
			set
			{
				m_partExpectedDate = value;
			}
		}


		/// <summary>
		/// 5.1.5.2 Promised Date
		/// </summary>
		public DateTime PartPromisedDate
		{
			get
			{
				return m_dtPromisedDate;
			}
			set
			{
				m_dtPromisedDate = value;
			}
		}


		public PurchasedPartStatusEnum Status
		{
			get
			{
				return m_enuStatus;
			}
			set
			{
				m_enuStatus = value;
			}
		}

		public PurchasedPartStatusEnum PreviousStatus
		{
			get
			{
				return m_enuPreviousStatus;
			}
			set
			{
				m_enuPreviousStatus = value;
			}
		}
		public PurchasedPartStatusEnum PartSequenceStatus
		{
			get
			{
				return m_enupsStatus;
			}
			set
			{
				m_enupsStatus = value;
			}
		}

		public double DefaultPurchaseConversionFactor
		{
			get
			{
				// Queries the database on every read. If the item has a default purchase unit, for
				// example "Box", its factor is looked up by that name in the item's conversion
				// factors (12, say) and stored. If the unit is an empty string, the last stored or
				// set value is returned unchanged.
				string sUnitOfMeasure = m_oDA.GetDefaultPurchaseUnitOfMeasure(m_sItemMasterID); 
				if(sUnitOfMeasure != "")
				{
					m_fDefaultPurchaseConversionFactor = (double)m_oDA.GetUnitOfMeasureConversionFactors(m_sItemMasterID)[sUnitOfMeasure];
				}
				return m_fDefaultPurchaseConversionFactor;
			}
			set
			{
				m_fDefaultPurchaseConversionFactor = value;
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

		public double PreviousQuantityReceived
		{
			get
			{
				return m_iPrevQuantityReceived;
			}
			set
			{
				m_iPrevQuantityReceived = value;
			}
		}

		public string ItemMasterID
		{
			get
			{
				return m_sItemMasterID;
			}
			set
			{
				m_sItemMasterID = value;
			}
		}

		public string PartSequenceID
		{
			get
			{
				return m_sPartSeqID;
			}
			set
			{
				m_sPartSeqID = value;
			}
		}

		public string PartID
		{
			get
			{
				return m_sPartID;
			}
			set
			{
				m_sPartID = value;
			}
		}

		public string PartNumber
		{
			get
			{
				return m_sPartNumber;
			}
			set
			{
				m_sPartNumber = value;
			}
		}
		
		public double Cost
		{
			get
			{
				return m_fcost;
			}
			set
			{
				// Only a real change marks the part dirty; assigning the current cost again leaves
				// the flag as it was.
				if(m_fcost != value)
				{
					m_bVendorPartNumberOrCostIsDirty = true;
				}
				m_fcost = value;
			}
		}

		/// <summary>
		/// Reports whether VendorPartNumber or Cost has changed since construction or since the
		/// source part was cloned.
		/// </summary>
		public bool VendorPartNumberOrCostIsDirty()
		{
			return m_bVendorPartNumberOrCostIsDirty;
		}

		public void Delete()
		{
			// Marking only: the flag is kept until a save routine or isFlaggedForDeletion acts on
			// it.
			m_bDeleteOnSave = true;
		}

		public bool isFlaggedForDeletion
		{
			get
			{
				return m_bDeleteOnSave;
			}
			set
			{
				m_bDeleteOnSave = value;
			}
		}

		public string Description
		{
			get
			{
				return m_sDescr;
			}
			set
			{
				m_sDescr = value;
			}
		}

		public string VendorID
		{
			get
			{
				return m_sVendorID;
			}
			set
			{
				m_sVendorID = value;
			}
		}

		public double Quantity
		{
			get
			{
				return m_fQuantity;
			}
			set
			{
				m_fQuantity = value;
			}
		}

		public void NewPurchasedPart()
		{
			m_bNewPurchasedPart = true;
		}

		public bool isNewPurchasedPart
		{
			get
			{
				return m_bNewPurchasedPart;
			}
			set
			{
				m_bNewPurchasedPart = value;
			}
		}

		public int PurchasedPartOrder
		{
			get
			{
				return m_iPurchasedPartOrder;
			}
			set
			{
				m_iPurchasedPartOrder = value;
			}
		}

		public string SONumber
		{
			get
			{
				return m_sSalesOrderNumber;
			}
			set
			{
				m_sSalesOrderNumber = value;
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

		public string PartSequenceNumber
		{
			get
			{
				return m_sPartSequenceNumber;
			}
			set
			{
				m_sPartSequenceNumber = value;
			}
		}

		public double QuantityStock
		{
			get
			{
				return m_fQuantityStock;
			}
			set
			{
				m_fQuantityStock = value;
			}
		}
		public double QuantityStockReceived
		{
			get
			{
				return m_fQuantityStockReceived;
			}
			set
			{
				m_fQuantityStockReceived = value;
			}
		}
		public string PurchaseUoM
		{
			get
			{
				return m_sPurchaseUoM;
			}
			set
			{
				m_sPurchaseUoM = value;
			}
		}
		public string StockUoM
		{
			get
			{
				return m_sStockUoM;
			}
			set
			{
				m_sStockUoM = value;
			}
		}
		public double ConversionFactor
		{
			get
			{
				return m_fConversionFactor;
			}
			set
			{
				m_fConversionFactor = value;
			}
		}
		public string Comment
		{
			get
			{
				return m_sComment;
			}
			set
			{
				m_sComment = value;
			}
		}
		public DateTime ActualReceivedDate
		{
			get
			{
				return m_dActualReceivedDate;
			}
			set
			{
				m_dActualReceivedDate = value;
			}
		}
		public DateTime LastReceivedDate
		{
			get
			{
				return m_dLastReceivedDate;
			}
			set
			{
				m_dLastReceivedDate = value;
			}
		}
		public string SequenceNumber
		{
			get
			{
				return m_sSequence;
			}
			set
			{
				m_sSequence = value;
			}
		}

		/// <summary>
		/// property with which the PurchasedPart communicates to 
		/// the save routines in TempDataAccess that the part's workorders need updating
		/// </summary>
		public bool UpdateWorkOrderLink
		{
			get
			{
				return this.m_UpdateWorkOrderLink;
			}
			set
			{
				this.m_UpdateWorkOrderLink = value;
			}
		}

		/// <summary>
		/// 5.1.2.3 vendor description
		/// </summary>
		public string VendorDescription
		{
			get
			{
				return this.m_sVendorDescription;
			}
			set
			{
				this.m_sVendorDescription = value;
			}
		}
		/// <summary>
		/// 5.2.2.2 part instruction description
		/// </summary>
		public string PartInstructionDescription
		{
			get
			{
				return this.m_sPartInstructionDescription;
			}
			set
			{
				this.m_sPartInstructionDescription = value;
			}
		}
		/// <summary>
		/// 5.3.2.2 part description
		/// </summary>
		public string PartDescription
		{
			get
			{
				return this.m_sPartDescription;
			}
			set
			{
				this.m_sPartDescription = value;
			}
		}
		/// <summary>
		/// 5.3.2.2 purchase description
		/// </summary>
		public string PurchaseDescription
		{
			get
			{
				return this.m_sPurchaseDescription;
			}
			set
			{
				this.m_sPurchaseDescription = value;
			}
		}
		/// <summary>
		/// 5.3.2.3 item master description
		/// </summary>
		public string ItemMasterDescription
		{
			get
			{
				return this.m_sItemMasterDescription;
			}
			set
			{
				this.m_sItemMasterDescription = value;
			}
		}
		/// <summary>
		/// 5.4.2.3 line item description
		/// </summary>
		public string LineItemDescription
		{
			// Read-only: this value is filled only from the compressed LIDescComp column during a
			// load, or copied by Clone.
			get
			{
				return this.m_sLineItemDescription;
			}
		}

		public List<PurchasedPart> PurchasedPartGroupParts
		{
			get
			{
				return this.m_oPurchasedPartGroupParts;
			}
			set
			{
				this.m_oPurchasedPartGroupParts = value;
			}
		}

		public bool IsInProperOrder
		{
			get
			{
				return this.m_isInProperOrder;
			}
			set
			{
				this.m_isInProperOrder = value;
			}
		}

		/// <summary>
		/// 5.3.2.7 Volume
		/// </summary>
		public double Volume
		{
			get
			{
				return m_fVolume;
			}
			set
			{
				m_fVolume = value;
			}
		}
		/// <summary>
		/// 5.3.2.8 Weight
		/// </summary>
		public double Weight
		{
			get
			{
				return m_fWeight;
			}
			set
			{
				m_fWeight = value;
			}
		}
		/// <summary>
		/// 5.3.2.9 Items Category
		/// </summary>
		public string Category
		{
			get
			{
				return m_sCategory;
			}
			set
			{
				m_sCategory = value;
			}
		}
		/// <summary>
		/// 5.3.2.10 Items Class
		/// </summary>
		public string Class
		{
			get
			{
				return m_sClass;
			}
			set
			{
				m_sClass = value;
			}
		}
		/// <summary>
		/// 5.3.2.11 Items Group
		/// </summary>
		public string Group
		{
			get
			{
				return m_sGroup;
			}
			set
			{
				m_sGroup = value;
			}
		}

		/// <summary>
		/// return a copy of this object
		/// </summary>
		public object Clone()
		{
			// The copy is built with the same data access, so it gets its own TempDataAccess and
			// re-applies the FENMERO ID defaults before the fields below overwrite them.
			PurchasedPart aPart=new PurchasedPart(m_oDA);
			aPart.m_sPurchaseOrderID=this.m_sPurchaseOrderID;
			aPart.m_sWorkOrderNumber=this.m_sWorkOrderNumber;
			aPart.m_sPartSeqID=this.m_sPartSeqID;
			aPart.m_sPartID=this.m_sPartID;
			aPart.m_sPartNumber=this.m_sPartNumber;
			aPart.m_fQuantity=this.m_fQuantity;
			aPart.m_sDescr=this.m_sDescr;
			aPart.m_fcost=this.m_fcost;
			aPart.m_sSalesOrderNumber=this.m_sSalesOrderNumber;
			aPart.m_enuStatus=this.m_enuStatus;
			aPart.m_enupsStatus=this.m_enupsStatus;
			aPart.m_sVendorID=this.m_sVendorID;
			aPart.m_fQuantityReceived=this.m_fQuantityReceived;
			aPart.m_sVendorPartNumber=this.m_sVendorPartNumber;
			aPart.m_bVendorPartNumberOrCostIsDirty=this.m_bVendorPartNumberOrCostIsDirty;
			aPart.m_bDeleteOnSave=this.m_bDeleteOnSave;
			aPart.m_iPrevQuantityReceived=this.m_iPrevQuantityReceived;
			aPart.m_iPurchasedPartOrder=this.m_iPurchasedPartOrder;
			aPart.m_sSalesOrderNumber=this.m_sSalesOrderNumber;
			aPart.m_sPONumber=this.m_sPONumber;
			aPart.m_sPartSequenceNumber=this.m_sPartSequenceNumber;
			aPart.m_sItemMasterID=this.m_sItemMasterID;
			// The expected-date table is assigned by reference, so the copy and the original share
			// one Hashtable rather than holding separate copies.
			aPart.m_partExpectedDate=this.m_partExpectedDate;
			aPart.m_sID=this.m_sID;
			aPart.m_sGLAccountNumber=this.m_sGLAccountNumber;
			aPart.m_bNewPurchasedPart=this.m_bNewPurchasedPart;
			aPart.m_fQuantityStock=this.m_fQuantityStock;
			aPart.m_fQuantityStockReceived=this.m_fQuantityStockReceived;
			aPart.m_sPurchaseUoM=this.m_sPurchaseUoM;
			aPart.m_sStockUoM=this.m_sStockUoM;
			aPart.m_fConversionFactor=this.m_fConversionFactor;
			aPart.m_sComment=this.m_sComment;
			aPart.m_dActualReceivedDate=this.m_dActualReceivedDate;
			aPart.m_dLastReceivedDate=this.m_dLastReceivedDate;
			aPart.m_sSequence=this.m_sSequence;
			aPart.m_sLineItemID=this.m_sLineItemID;
			aPart.m_iPPGID=this.m_iPPGID;
			aPart.m_fDefaultPurchaseConversionFactor=this.m_fDefaultPurchaseConversionFactor;
			aPart.m_sVendorDescription = this.m_sVendorDescription;
			aPart.m_sPartInstructionDescription = this.m_sPartInstructionDescription;
			aPart.m_sPartDescription = this.m_sPartDescription;
			aPart.m_sPurchaseDescription = this.m_sPurchaseDescription;
			aPart.m_sItemMasterDescription = this.m_sItemMasterDescription;
			aPart.m_sLineItemDescription = this.m_sLineItemDescription;
			aPart.m_sVarianceReasonID = this.m_sVarianceReasonID;
			aPart.m_sVarianceComment = this.m_sVarianceComment;
			aPart.m_sVarianceDescription = this.m_sVarianceDescription;
			aPart.m_sVarianceName = this.m_sVarianceName;
			aPart.m_dtPromisedDate = this.m_dtPromisedDate;
			// The group-parts list is also shared by reference: adding to or removing from it
			// through either part affects both.
			aPart.m_oPurchasedPartGroupParts = this.m_oPurchasedPartGroupParts;
			aPart.m_isInProperOrder = this.m_isInProperOrder;
			// The previous status is copied as well.
			aPart.m_enuPreviousStatus = this.m_enuPreviousStatus;
			// The values from here on are set through their properties, which for these fields
			// only store the value.
			aPart.Reintegrate = this.m_bReintegrate;
			
			aPart.Volume=this.m_fVolume;
			aPart.Weight=this.m_fWeight;
			aPart.Category=this.m_sCategory;
			aPart.Class=this.m_sClass;
			aPart.Group=this.m_sGroup;

			return aPart;
		}

		public void Initialize(BaseDataAccess oDA, string PartSequenceID)
		{
			// Order matters: InitializeCommon sets the data access and ID defaults, LoadPart
			// overwrites them from the part sequence, and only then is the vendor looked up by the
			// loaded m_sPartID. If no row is found, the vendor lookup runs with the default part
			// ID ("0" or Guid.Empty text).
			InitializeCommon(oDA);

			// Takes the same steps as Initialize, but reads the given row instead of querying the
			// part sequence, so the row must come from a query that returns the columns
			// LoadPartFromSingleQuery expects.
			LoadPart(PartSequenceID);

			//Get the part's vendor
			m_sVendorID = m_tda.GetPartVendorID( m_sPartID ); 

		}
		public void InitializeFromSingleQuery(BaseDataAccess oDA, DataRow dr)
		{
			InitializeCommon(oDA);

			LoadPartFromSingleQuery(dr);

			//Get the part's vendor
			m_sVendorID = m_tda.GetPartVendorID( m_sPartID ); 

		}
		private void InitializeCommon(BaseDataAccess oDA)
		{
			// Replaces any data access the part already had, along with a newly built
			// TempDataAccess, so re-initializing a part rebinds it.
			m_oDA = oDA;
			m_tda = new TempDataAccess(oDA);
			// Unlike the public constructor, the FENMERO branch here leaves VarianceReasonID as it
			// was.
			m_bUseFENMEROSchema = oDA.SchedulerConfiguration.UseFENMEROSchema;
			if(m_bUseFENMEROSchema)
			{
				// The FENMERO schema keys records by "0"-style values instead of GUID text, so every
				// ID that defaults to Guid.Empty is reset to "0" before any lookup uses it.
				m_sPurchaseOrderID = "0";
				m_sPartSeqID = "0";
				m_sPartID = "0";
				m_sVendorID = "0";
				m_sItemMasterID = "0";
				m_sID = "0";
			}
		}

		private void LoadPart(string PartSequenceID)
		{

			// Only the first returned row is used. An empty result leaves every field as it was,
			// so status, quantity received and ID keep their prior values.
			DataTable oDataTable = m_tda.GetPartSeqInfo(PartSequenceID);
			if(oDataTable.Rows.Count > 0)
			{
				DataRow r = oDataTable.Rows[0];
				DataColumnCollection c = oDataTable.Columns;
				//Get the PartSeqInfo
				if(c.Contains("ItemMasterID") && !r.IsNull("ItemMasterID"))
				{
					m_sItemMasterID = Convert.ToString(r["ItemMasterID"]); 
				}
				if(c.Contains("Cost") && !r.IsNull("Cost"))
				{
					m_fcost = Convert.ToDouble(r["Cost"]); 
				}
				//load all vendor-online stuff
				if(c.Contains("PartInstructionDesc") && !r.IsNull("PartInstructionDesc"))
				{
					// The part instruction description takes precedence. It always overwrites the
					// working description, even when it is an empty string.
					this.m_sPartInstructionDescription = Convert.ToString(r["PartInstructionDesc"]); 
					this.m_sDescr = this.m_sPartInstructionDescription;
				}

				// The next three descriptions only fill the working description while it is still
				// empty. For example, with no instruction text, PartDescription "Hinge" and
				// PurchaseDescription1 "Hinge, steel", the description becomes "Hinge".
				if(c.Contains("PartDescription") && !r.IsNull("PartDescription"))
				{
					this.m_sPartDescription = Convert.ToString(r["PartDescription"]); 
					if (this.m_sDescr.Length == 0)
					{
						this.m_sDescr = this.m_sPartDescription;
					}
				}
				if(c.Contains("PurchaseDescription1") && !r.IsNull("PurchaseDescription1"))
				{
					this.m_sPurchaseDescription = Convert.ToString(r["PurchaseDescription1"]); 
					if (this.m_sDescr.Length == 0)
					{
						this.m_sDescr = this.m_sPurchaseDescription;
					}
				}
				if(c.Contains("Description") && !r.IsNull("Description"))
				{
					this.m_sItemMasterDescription = Convert.ToString(r["Description"]); 
					if (this.m_sDescr.Length == 0)
					{
						this.m_sDescr = this.m_sItemMasterDescription;
					}
				}
				//5.4 LineItem description
				if(c.Contains("LIDescComp") && !r.IsNull("LIDescComp"))
				{
					// The line-item description is stored compressed and is unzipped here. It
					// overrides whatever description was picked above.
					this.m_sLineItemDescription = TormeVex.Zip.UnZipData((byte[])r["LIDescComp"]);
					this.m_sDescr = this.m_sLineItemDescription;
				}

				if(c.Contains("VendorPartNumber") && !r.IsNull("VendorPartNumber"))
				{
					m_sVendorPartNumber = Convert.ToString(r["VendorPartNumber"]); 
				}
				//GLAccountNumber column doesnt exist in fenmero db.
				if(!m_oDA.SchedulerConfiguration.UseFENMEROSchema)
				{
					// The configuration is read again through m_oDA here, rather than from the
					// cached m_bUseFENMEROSchema flag.
					if(c.Contains("GLAccountNumber") && !r.IsNull("GLAccountNumber"))
					{
						m_sGLAccountNumber = Convert.ToString(r["GLAccountNumber"]); 
					}
				}

				// Unlike most columns, a missing or null QuoteNumber or SequenceNumber resets the
				// field to empty instead of keeping the old value.
				if(c.Contains("QuoteNumber") && !r.IsNull("QuoteNumber"))
				{
					m_sSalesOrderNumber = Convert.ToString(r["QuoteNumber"]); 
				}
				else
				{
					m_sSalesOrderNumber = string.Empty;
				}
				if(c.Contains("SequenceNumber") && !r.IsNull("SequenceNumber"))
				{
					m_sPartSequenceNumber = Convert.ToString(r["SequenceNumber"]); 
				}
				else
				{
					m_sPartSequenceNumber = string.Empty; 
				}

				// A fresh GUID is made on every load outside FENMERO, so loading the same part
				// sequence twice gives two different IDs.
				if(!m_bUseFENMEROSchema)//under fenmero the id is the ponumber
				{
					m_sID = System.Guid.NewGuid().ToString();
				}
				// The part ID read here is what Initialize later passes to the vendor lookup.
				if(c.Contains("PartID") && !r.IsNull("PartID"))
				{
					m_sPartID = Convert.ToString(r["PartID"]); 
				}
				if(c.Contains("Code") && !r.IsNull("Code"))
				{
					m_sPartNumber = Convert.ToString(r["Code"]); 
				}
				if(c.Contains("PartValue") && !r.IsNull("PartValue"))
				{
					m_fQuantity = Convert.ToDouble(r["PartValue"]); 
				}

				if(c.Contains("LineItemID") && !r.IsNull("LineItemID"))
				{
					m_sLineItemID = Convert.ToString(r["LineItemID"]);
				}

				if(c.Contains("PartSequenceID") && !r.IsNull("PartSequenceID"))
				{
					m_sPartSeqID = Convert.ToString(r["PartSequenceID"]); 
				}

				if(c.Contains("WorkOrderNumberBase") && !r.IsNull("WorkOrderNumberBase"))
				{
					m_sWorkOrderNumber = Convert.ToString(r["WorkOrderNumberBase"]); 
				}

				// The compressed comment column is only used when the configuration says
				// purchased-part comments come from the line item. Otherwise m_sComment keeps its
				// current value.
				if(m_oDA.SchedulerConfiguration.SetPurchasedPartCommentAsLineItemComment)
				{
					if(c.Contains("RoomComp") && !r.IsNull("RoomComp"))
					{
						m_sComment = TormeVex.Zip.UnZipData((byte[])r["RoomComp"]); 
					}
				}

				//5.3.2.7 Volume
				if(c.Contains("Volume") && !r.IsNull("Volume"))
				{
					m_fVolume = Convert.ToDouble(r["Volume"]); 
				}

				// 5.3.2.8 Weight
				if(c.Contains("Weight") && !r.IsNull("Weight"))
				{
					m_fWeight = Convert.ToDouble(r["Weight"]); 
				}

				//5.3.2.9 Items Category
				if(c.Contains("Category") && !r.IsNull("Category"))
				{
					m_sCategory = r["Category"].ToString(); 
				}

				//5.3.2.10 Items Class
				if(c.Contains("Class") && !r.IsNull("Class"))
				{
					m_sClass = r["Class"].ToString(); 
				}

				//5.3.2.11 Items Group
				if(c.Contains("GroupName") && !r.IsNull("GroupName"))
				{
					m_sGroup = r["GroupName"].ToString(); 
				}

				// Every successful load restarts receiving: the quantity received becomes 0 and
				// the part's own status becomes InitialStatus.
				m_fQuantityReceived = 0;
				m_enuStatus = PurchasedPartStatusEnum.InitialStatus;
				// Unlike the other columns, PartSequenceStatus is read without a presence or null
				// check, so the row must carry an integer-convertible value for it.
				m_enupsStatus = (PurchasedPartStatusEnum)Convert.ToInt32(r["PartSequenceStatus"]);
			}

		}

		private void LoadPartFromSingleQuery(DataRow r)
		{
			// Applies the same column mapping and precedence rules as LoadPart to a single row
			// supplied by the caller. A change to either method's mapping must be made in both to
			// keep the two load paths consistent.
			DataColumnCollection c = r.Table.Columns;
			//Get the PartSeqInfo
			if(c.Contains("ItemMasterID") && !r.IsNull("ItemMasterID"))
			{
				m_sItemMasterID = Convert.ToString(r["ItemMasterID"]); 
			}
			if(c.Contains("Cost") && !r.IsNull("Cost"))
			{
				m_fcost = Convert.ToDouble(r["Cost"]); 
			}
			//load all vendor-online stuff
			if(c.Contains("PartInstructionDesc") && !r.IsNull("PartInstructionDesc"))
			{
				this.m_sPartInstructionDescription = Convert.ToString(r["PartInstructionDesc"]); 
				// As in LoadPart, the instruction description always wins over the part, purchase
				// and item-master descriptions, which only fill an empty value.
				this.m_sDescr = this.m_sPartInstructionDescription;
			}

			if(c.Contains("PartDescription") && !r.IsNull("PartDescription"))
			{
				this.m_sPartDescription = Convert.ToString(r["PartDescription"]); 
				if (this.m_sDescr.Length == 0)
				{
					this.m_sDescr = this.m_sPartDescription;
				}
			}
			if(c.Contains("PurchaseDescription1") && !r.IsNull("PurchaseDescription1"))
			{
				this.m_sPurchaseDescription = Convert.ToString(r["PurchaseDescription1"]); 
				if (this.m_sDescr.Length == 0)
				{
					this.m_sDescr = this.m_sPurchaseDescription;
				}
			}
			if(c.Contains("Description") && !r.IsNull("Description"))
			{
				this.m_sItemMasterDescription = Convert.ToString(r["Description"]); 
				if (this.m_sDescr.Length == 0)
				{
					this.m_sDescr = this.m_sItemMasterDescription;
				}
			}
			if(c.Contains("LIDescComp") && !r.IsNull("LIDescComp"))
			{
				// The unzipped line-item description replaces any description chosen above.
				this.m_sLineItemDescription = TormeVex.Zip.UnZipData((byte[])r["LIDescComp"]);
				this.m_sDescr = this.m_sLineItemDescription;
			}

			if(c.Contains("VendorPartNumber") && !r.IsNull("VendorPartNumber"))
			{
				m_sVendorPartNumber = Convert.ToString(r["VendorPartNumber"]); 
			}
			//GLAccountNumber column doesnt exist in fenmero db.
			if(!m_oDA.SchedulerConfiguration.UseFENMEROSchema)
			{
				if(c.Contains("GLAccountNumber") && !r.IsNull("GLAccountNumber"))
				{
					m_sGLAccountNumber = Convert.ToString(r["GLAccountNumber"]); 
				}
			}

			if(c.Contains("QuoteNumber") && !r.IsNull("QuoteNumber"))
			{
				m_sSalesOrderNumber = Convert.ToString(r["QuoteNumber"]); 
			}
			else
			{
				// A missing quote number clears the sales order number, so a reused object does
				// not keep a previous part's value.
				m_sSalesOrderNumber = string.Empty;
			}
			if(c.Contains("SequenceNumber") && !r.IsNull("SequenceNumber"))
			{
				m_sPartSequenceNumber = Convert.ToString(r["SequenceNumber"]); 
			}
			else
			{
				m_sPartSequenceNumber = string.Empty; 
			}

			// A fresh GUID is made on every load outside FENMERO, so loading the same part sequence
			// twice gives two different IDs.
			if(!m_bUseFENMEROSchema)//under fenmero the id is the ponumber
			{
				m_sID = System.Guid.NewGuid().ToString();
			}
			if(c.Contains("PartID") && !r.IsNull("PartID"))
			{
				m_sPartID = Convert.ToString(r["PartID"]); 
			}
			if(c.Contains("Code") && !r.IsNull("Code"))
			{
				m_sPartNumber = Convert.ToString(r["Code"]); 
			}
			if(c.Contains("PartValue") && !r.IsNull("PartValue"))
			{
				m_fQuantity = Convert.ToDouble(r["PartValue"]); 
			}

			if(c.Contains("LineItemID") && !r.IsNull("LineItemID"))
			{
				m_sLineItemID = Convert.ToString(r["LineItemID"]);
			}

			if(c.Contains("PartSequenceID") && !r.IsNull("PartSequenceID"))
			{
				m_sPartSeqID = Convert.ToString(r["PartSequenceID"]); 
			}

			if(c.Contains("WorkOrderNumberBase") && !r.IsNull("WorkOrderNumberBase"))
			{
				m_sWorkOrderNumber = Convert.ToString(r["WorkOrderNumberBase"]); 
			}

			if(m_oDA.SchedulerConfiguration.SetPurchasedPartCommentAsLineItemComment)
			{
				if(c.Contains("RoomComp") && !r.IsNull("RoomComp"))
				{
					m_sComment = TormeVex.Zip.UnZipData((byte[])r["RoomComp"]); 
				}
			}

			//5.3.2.7 Volume
			if(c.Contains("Volume") && !r.IsNull("Volume"))
			{
				m_fVolume = Convert.ToDouble(r["Volume"]); 
			}

			// 5.3.2.8 Weight
			if(c.Contains("Weight") && !r.IsNull("Weight"))
			{
				m_fWeight = Convert.ToDouble(r["Weight"]); 
			}

			//5.3.2.9 Items Category
			if(c.Contains("Category") && !r.IsNull("Category"))
			{
				m_sCategory = r["Category"].ToString(); 
			}

			//5.3.2.10 Items Class
			if(c.Contains("Class") && !r.IsNull("Class"))
			{
				m_sClass = r["Class"].ToString(); 
			}

			//5.3.2.11 Items Group
			if(c.Contains("GroupName") && !r.IsNull("GroupName"))
			{
				m_sGroup = r["GroupName"].ToString(); 
			}

			m_fQuantityReceived = 0;
			m_enuStatus = PurchasedPartStatusEnum.InitialStatus;
			// The row's PartSequenceStatus column is required here too, because no presence or
			// null check guards this read.
			m_enupsStatus = (PurchasedPartStatusEnum)Convert.ToInt32(r["PartSequenceStatus"]);
		}

		public void GetPurchaseOrderInfo(BaseDataAccess oDA, string partSequenceID, out DataTable dataTableResult)
		{
			// The given data access is used only if the part has none yet. An already-attached one
			// is kept, and so is its TempDataAccess.
			if(this.m_oDA == null)
			{
				this.m_oDA = oDA;
			}
			if(this.m_tda == null)
			{
				this.m_tda = new TempDataAccess(this.m_oDA);
			}
			DataTable dt;
			// The query result is handed back through the out parameter unchanged; the part's own
			// fields are not updated from it.
			dt = m_tda.GetPurchaseOrderInfo(partSequenceID);
			dataTableResult = dt;
		}
	}//end of class PurchasedPart
	#endregion CLASS PurchasedPart

    /// <summary>
    /// class to contain vendors and associated last cost and part numbers
    /// </summary>
    public class Vendors
    {
        /// <summary>
        /// Passed to each Vendor built from a row, so the vendors share this data access.
        /// </summary>
        BaseDataAccess m_oDA;
        TempDataAccess m_tda;
        /// <summary>
        /// The TempDataAccess is built once here and reused for every GetVendors call.
        /// </summary>
        public Vendors(BaseDataAccess oDA)
        {
            m_oDA = oDA;
            m_tda = new TempDataAccess(m_oDA);
        }
        /// <summary>
        /// get the vendors of this item and return them as a list.
        /// </summary>
        public List<Vendor> GetVendors(string ItemID)
        {
            // Builds one Vendor per returned row, in the order the query returns them; an item
            // with no vendor rows gives an empty list rather than null.
            DataTable oDataTable = m_tda.GetVendors(ItemID);
            List<Vendor> vendors = new List<Vendor>();
            for (int i = 0; i < oDataTable.Rows.Count; i++)
            {
                Vendor v = new Vendor(m_oDA, oDataTable.Rows[i]);
                vendors.Add(v);
            }
            return vendors;
        }
    }
}//end of namespace
