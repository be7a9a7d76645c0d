/*
 * Holds one vendor's data for one item: cost, order limits, lead time, branch, and a unit id plus
 * conversion factor for each limit and for the base cost. Every property passes straight through
 * to its private field, except LeadTimePartInstruction, which is an auto-property. Clone builds a
 * new instance by copying each property in turn. The three static helpers multiply each limit by
 * its conversion factor and return a sentinel first when the part is null or the limit still holds
 * its unset value.
 */
using System;
using TormeVex.Purchasing;

namespace ZALDETIA.InventoryManager
{
	public class VendorPart
	{
		#region Private Variables


		// Declare Common Data
		private int m_iVendorID;
		private int m_iItemID;
		/// <summary>
		/// Starts as string.Empty, while VendorName, Group, Category, ProductCode and both extra
		/// fields start as null.
		/// </summary>
		private string m_sVendorPartNumber = string.Empty;
		private string m_sVendorPartDescription = string.Empty;
		private double m_dCost;
		/// <summary>
		/// double.MaxValue marks an unset maximum, and GetMaximumReorderQuantityUnconverted checks
		/// for exactly this value.
		/// </summary>
		private double m_fMaximumOrderQuantity = double.MaxValue;
		private double m_dMinimumReorderQuantity;
		private double m_dFixedReorderQuantity;
		private bool m_ApplyToAllLocations;
		private int m_iLeadTime;
		/// <summary>
		/// Starts at decimal.MaxValue, so the default imposes no practical cap.
		/// </summary>
		private decimal m_dMaxPurchaseOrderCost = decimal.MaxValue;
		private int m_iBranchID;
		private string m_sBranch = string.Empty;
		/// <summary>
		/// Each unit id stays null until set, and its matching conversion factor stays at 1.
		/// </summary>
		private int? m_iMaximumOrderQuantityUnitID;
		private int? m_iMinimumReorderQuantityUnitID;
		private int? m_iFixedReorderQuantityUnitID;
		/// <summary>
		/// All conversion factors start at 1, so an unset factor leaves a quantity unchanged when
		/// multiplied.
		/// </summary>
		private double m_dMaximumOrderQuantityUnitConvFactor = 1;
		private double m_dMinimumReorderQuantityUnitConvFactor = 1;
		private double m_dFixedReorderQuantityUnitConvFactor = 1;
		private int? m_iBaseCostUnitID;
		private double m_dBaseCostUnitConvFactor = 1;
		private string m_sBaseCostPartInstruction;
		private PurchaseOrderGroupingMethod m_ePOGroupingMethod;
		private string m_sVendorName;
		private string m_sGroup;
		private string m_sCategory;
		private string m_sProductCode;
		private string m_sExtraField1;
		private string m_sExtraField2;


		#region public properties

		/// <summary>
		/// Returns a new instance with every property copied through its setter. Later assignments
		/// to either object do not change the other. Any new field must be added here, or clones
		/// will silently keep that field's default.
		/// </summary>
		public VendorPart Clone()
		{
			return new VendorPart
			{
				ItemID = this.ItemID,
				VendorID = this.VendorID,
				VendorPartNumber = this.VendorPartNumber,
				VendorPartDescription = this.VendorPartDescription,
				Cost = this.Cost,
				VendorName = this.VendorName,
				Group = this.Group,
				Category = this.Category,
				ProductCode = this.ProductCode,
				MaximumOrderQuantity = this.MaximumOrderQuantity,
				MinimumReorderQuantity = this.MinimumReorderQuantity,
				FixedReorderQuantity = this.FixedReorderQuantity,
				ApplyToAllLocations = this.ApplyToAllLocations,
				LeadTime = this.LeadTime,
				LeadTimePartInstruction = this.LeadTimePartInstruction,
				MaxPurchaseOrderCost = this.MaxPurchaseOrderCost,
				BranchID = this.BranchID,
				Branch = this.Branch,
				MaximumOrderQuantityUnitID = this.MaximumOrderQuantityUnitID,
				MinimumReorderQuantityUnitID = this.MinimumReorderQuantityUnitID,
				FixedReorderQuantityUnitID = this.FixedReorderQuantityUnitID,
				BaseCostUnitID = this.BaseCostUnitID,
				MaximumOrderQuantityUnitConversionFactor = this.MaximumOrderQuantityUnitConversionFactor,
				MinimumReorderQuantityUnitConversionFactor = this.MinimumReorderQuantityUnitConversionFactor,
				FixedReorderQuantityUnitConversionFactor = this.FixedReorderQuantityUnitConversionFactor,
				BaseCostUnitConversionFactor = this.BaseCostUnitConversionFactor,
				BaseCostPartInstruction = this.BaseCostPartInstruction,
				PurchaseOrderGroupingMethod = this.PurchaseOrderGroupingMethod,
				ExtraField1 = this.ExtraField1,
				ExtraField2 = this.ExtraField2
			};
		}
		#endregion

		#region public variables
		public int VendorID
		{
			get { return m_iVendorID; }
			set { m_iVendorID = value; }
		}
		public int ItemID
		{
			get { return m_iItemID; }
			set { m_iItemID = value; }
		}
		public string VendorPartNumber
		{
			get { return m_sVendorPartNumber; }
			set { m_sVendorPartNumber = value; }
		}
		public string VendorPartDescription
		{
			get { return m_sVendorPartDescription; }
			set { m_sVendorPartDescription = value; }
		}
		public double Cost
		{
			get { return m_dCost; }
			set { m_dCost = value; }
		}
		public string VendorName
		{
			get { return m_sVendorName; }
			set { m_sVendorName = value; }
		}
		public string Group
		{
			get { return m_sGroup; }
			set { m_sGroup = value; }
		}
		public string Category
		{
			get { return m_sCategory; }
			set { m_sCategory = value; }
		}
		public string ProductCode
		{
			get { return m_sProductCode; }
			set { m_sProductCode = value; }
		}
		public double MaximumOrderQuantity
		{
			get { return m_fMaximumOrderQuantity; }
			set { m_fMaximumOrderQuantity = value; }
		}
		public double MinimumReorderQuantity
		{
			get { return m_dMinimumReorderQuantity; }
			set { m_dMinimumReorderQuantity = value; }
		}
		public double FixedReorderQuantity
		{
			get { return m_dFixedReorderQuantity; }
			set { m_dFixedReorderQuantity = value; }
		}
		public int LeadTime
		{
			get { return m_iLeadTime; }
			set { m_iLeadTime = value; }
		}
		/// <summary>
		/// Has no backing field and defaults to null; Clone copies it like the others.
		/// </summary>
		public string LeadTimePartInstruction { get; set; }
		public bool ApplyToAllLocations
		{
			get { return m_ApplyToAllLocations; }
			set { m_ApplyToAllLocations = value; }
		}

		public decimal MaxPurchaseOrderCost
		{
			get
			{
				return m_dMaxPurchaseOrderCost;
			}
			set { m_dMaxPurchaseOrderCost = value; }
		}

		/// <summary>
		/// Vendor Branch Id
		/// </summary>
		public int BranchID
		{
			get
			{
				return m_iBranchID;
			}
			set { m_iBranchID = value; }
		}

		/// <summary>
		/// Vendor Branch Name
		/// </summary>
		public string Branch
		{
			get
			{
				return m_sBranch;
			}
			set { m_sBranch = value; }
		}

		public int? MaximumOrderQuantityUnitID
		{
			get { return m_iMaximumOrderQuantityUnitID; }
			set { m_iMaximumOrderQuantityUnitID = value; }
		}
		public int? MinimumReorderQuantityUnitID
		{
			get { return m_iMinimumReorderQuantityUnitID; }
			set { m_iMinimumReorderQuantityUnitID = value; }
		}
		public int? FixedReorderQuantityUnitID
		{
			get { return m_iFixedReorderQuantityUnitID; }
			set { m_iFixedReorderQuantityUnitID = value; }
		}
		public Double MaximumOrderQuantityUnitConversionFactor
		{
			get { return m_dMaximumOrderQuantityUnitConvFactor; }
			set { m_dMaximumOrderQuantityUnitConvFactor = value; }
		}
		public Double MinimumReorderQuantityUnitConversionFactor
		{
			get { return m_dMinimumReorderQuantityUnitConvFactor; }
			set { m_dMinimumReorderQuantityUnitConvFactor = value; }
		}
		public Double FixedReorderQuantityUnitConversionFactor
		{
			get { return m_dFixedReorderQuantityUnitConvFactor; }
			set { m_dFixedReorderQuantityUnitConvFactor = value; }
		}

		public int? BaseCostUnitID
		{
			get { return m_iBaseCostUnitID;}
			set { m_iBaseCostUnitID = value; }
		}

		public Double BaseCostUnitConversionFactor
		{
			get { return m_dBaseCostUnitConvFactor; }
			set { m_dBaseCostUnitConvFactor = value; }
		}

		public String BaseCostPartInstruction 
		{
			get { return m_sBaseCostPartInstruction; }
			set { m_sBaseCostPartInstruction = value; }
		}

		public PurchaseOrderGroupingMethod PurchaseOrderGroupingMethod
		{
			get { return m_ePOGroupingMethod; }
			set { m_ePOGroupingMethod = value; }
		}


		public string ExtraField1
		{
			get { return m_sExtraField1; }
			set { m_sExtraField1 = value; }
		}

		public string ExtraField2
		{
			get { return m_sExtraField2; }
			set { m_sExtraField2 = value; }
		}
		/// <summary>
		/// Returns double.MaxValue for a null part or an unset maximum, without applying the
		/// factor. Otherwise it returns the maximum times its factor; for example, 10 with factor
		/// 12 gives 120. A factor above 1 applied to double.MaxValue would overflow to infinity, so
		/// the sentinel check must come first.
		/// </summary>
		public static double GetMaximumReorderQuantityUnconverted(VendorPart VendorPart)
		{
			if(VendorPart == null || VendorPart.MaximumOrderQuantity == double.MaxValue)
				return double.MaxValue;
			return VendorPart.MaximumOrderQuantity * VendorPart.MaximumOrderQuantityUnitConversionFactor;
		}
		/// <summary>
		/// Returns 0 for a null part or a zero minimum. Otherwise it returns the minimum times its
		/// factor; for example, 5 with factor 0.5 gives 2.5.
		/// </summary>
		public static double GetMinimumReorderQuantityUnconverted(VendorPart VendorPart)
		{
			if(VendorPart == null || VendorPart.MinimumReorderQuantity == 0)
				return 0;
			return VendorPart.MinimumReorderQuantity * VendorPart.MinimumReorderQuantityUnitConversionFactor;
		}
		/// <summary>
		/// Returns 0 for a null part or a zero fixed quantity. Otherwise it returns the fixed
		/// quantity times its factor; for example, 4 with the default factor 1 stays 4.
		/// </summary>
		public static double GetFixedReorderQuantityUnconverted(VendorPart VendorPart)
		{
			if (VendorPart == null || VendorPart.FixedReorderQuantity == 0)
				return 0;
			return VendorPart.FixedReorderQuantity * VendorPart.FixedReorderQuantityUnitConversionFactor;
		}
		#endregion
		#endregion Private Variables
	}
}
