/*
 * Holds one inventory item's master data, costs, unit conversions and stock quantities, and
 * derives display strings and purchasing figures from them. The constructor sets up defaults that
 * the derived members rely on: decimal.MinValue for the temporary cost, conversion factors of 1.0,
 * a MaximumOrderQuantity of Double.MaxValue and empty collections. Purchasing is a two-step path.
 * GetSuggestedPurchaseQuantity finds the shortfall against the reorder level, and
 * AdjustSuggestedPurchaseQuantityForVendorRestrictions then fits that figure to the minimum,
 * maximum and multiple rules. Copies come from CloneWithOutQuantities, which CloneWithQuantities
 * extends with the stock counts and which Clone calls.
 */
using System;
using System.Collections.Generic;


namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Summary description for InventoryItem.
	/// </summary>
	public class InventoryItem : ICloneable
	{
		public int ItemID { get; set; }
        public string Code { get; set; }
        public string Notes { get; set; }
        public string Category { get; set; }
        public string ExtraField1 { get; set; }
        public string ExtraField2 { get; set; }
        public double Length { get; set; }
        public double WasteFactor { get; set; }
        public double Weight { get; set; }
        public double Volume { get; set; }
        public string Description { get; set; }
        public string BinLocation { get; set; }
        public int ItemType { get; set; }
        public double MaterialCost { get; set; }
        public double Cost { get; set; }
        public double PurchaseCost { get; set; }
        public double PreparationCost { get; set; }
        public CostMethods CostMethod { get; set; }
        /// <summary>
        /// The constructor sets this to decimal.MinValue to mark that no temporary cost is set, and
        /// CostingNoLotTemporaryCostForJournal reports that case as "none".
        /// </summary>
        public decimal CostingNoLotTemporaryCost { get; set; }
        public string CostingNoLotTemporaryCostForJournal
        {
            get
            {
                // Any other value, including zero, is printed in the current culture's number
                // format.
                if (this.CostingNoLotTemporaryCost != decimal.MinValue)
                    return this.CostingNoLotTemporaryCost.ToString();
                else return("none");
            }
        }
	    /// <summary>
	    /// Stays at DateTime.MinValue unless assigned, and the journal property below treats that
	    /// value as no cutoff date.
	    /// </summary>
	    public DateTime CostingCutoffDate { get; set; }
        public string CostingCutoffDateForJournal
        {
            get
            {
                if (this.CostingCutoffDate != DateTime.MinValue)
                    return this.CostingCutoffDate.ToString("d");
                else
                    return ("none");
            }
        }
        public string UnitOfStock { get; set; }
        public string UnitOfPurchase { get; set; }
        public string UnitOfResell { get; set; }
        /// <summary>
        /// Both factors start at 1.0, so an item without conversion data converts one to one.
        /// </summary>
        public double RUOMConversionFactor { get; set; }
        public double PUOMConversionFactor { get; set; }
	    public double OnHandQuantity { get; set; }
        /// <summary>
        /// The "0.####" format shows at most four decimals and drops trailing zeros, so 2.50000
        /// becomes "2.5" and 3 becomes "3". This overload uses the current culture.
        /// </summary>
        public string OnHandQuantityDisplayString()
        {
            return this.OnHandQuantity.ToString("0.####");
        }
        /// <summary>
        /// Uses the same format with the caller's provider, for example to force a period as the
        /// decimal separator whatever the thread culture is.
        /// </summary>
        public string OnHandQuantityDisplayString(System.IFormatProvider format)
        {
            return this.OnHandQuantity.ToString("0.####", format);
        }
        public double AllocatedQuantity { get; set; }
        public double OrderedQuantity { get; set; }
        public double CalculatedSafetyStock { get; set; }
        public double QtyBelowReorderPoint { get; set; }
        public double ReorderPoint { get; set; }
        /// <summary>
        /// Floor that AdjustSuggestedPurchaseQuantityForVendorRestrictions raises smaller positive
        /// suggestions to.
        /// </summary>
        public double MinimumReorderQuantity { get; set; }
        public double MaximumOnHandQuantity { get; set; }
        public double CommittedQuantity { get; set; }
        public double WIPQuantity { get; set; }
        public string WIPQuantityDisplayString()
        {
            return this.WIPQuantity.ToString("0.####");
        }
        public string WIPQuantityDisplayString(System.IFormatProvider format)
        {
            return this.WIPQuantity.ToString("0.####", format);
        }
        public double ReceivedQuantity { get; set; }
        /// <summary>
        /// Defaults to Double.MaxValue, and the adjustment method treats a value of zero or less as
        /// no cap.
        /// </summary>
        public double MaximumOrderQuantity { get; set; }
        public double UsagePerWeek { get; set; }
        public SalesTaxTypes SalesTax { get; set; }
        public PurchaseTaxTypes PurchaseTax { get; set; }
        public bool Taxable { get; set; }
        public List<Container> Containers { get; set; }
        public double TypicalLotQuantity { get; set; }
        public double PurchaseLeadTime { get; set; }
        public int GroupID { get; set; }
        public string GroupName { get; set; }
        public bool Perpetual { get; set; }
        public bool Resell { get; set; }
        public bool Purchase { get; set; }
        public bool SpecialOrder { get; set; }
        public bool Manufactured { get; set; }
        public double ResellPrice { get; set; }
        public int ResellLeadTime { get; set; }
        public bool AllowDecimalInResellQty { get; set; }
        public bool HasOwner { get; set; }
        public string OwnerName { get; set; }
        public string PurchaseDescription1 { get; set; }
        public string PurchaseDescription2 { get; set; }
        public string GLAccountNumber { get; set; }
        public string Planner { get; set; }
        public string Class { get; set; }
        public int DaysToExpired { get; set; }
        public InventoryMethods InventoryMethod { get; set; }
        public string MultilevelBOM { get; set; }
        public string UnitDrawing { get; set; }
        public List<VendorPart> VendorParts { get; set; }
        public bool Internal { get; set; }
        public ManufacturedType ItemManufacturedType { get; set; }

        public bool IsDeleted { get; set; }

        /// <summary>
        /// A stored value set from outside, not derived from the other quantities, unlike
        /// EffectiveAvailableQuantityDisplayString.
        /// </summary>
        public double AvailableQuantity { get; set; }
        public string AvailableQuantityDisplayString()
        {
            return this.AvailableQuantity.ToString("0.####");
        }
        /// <summary>
        /// Computes on hand minus committed minus WIP at call time, the same free stock that the
        /// non-horizon branch of GetSuggestedPurchaseQuantity uses. For example, 60 - 20 - 5 gives
        /// "35", and the result can be negative.
        /// </summary>
        public string EffectiveAvailableQuantityDisplayString()
        {
            return (this.OnHandQuantity - this.CommittedQuantity - this.WIPQuantity).ToString("0.####");
        }

        public string AvailableQuantityDisplayString(System.IFormatProvider format)
        {
            return this.AvailableQuantity.ToString("0.####", format);
        }

	    public double WeeksOnHand
        {
            get
            {
                // Returns -1 when usage per week is zero or negative, which also keeps the
                // division below from dividing by zero.
                int weeksOnHand = -1;
                if(this.UsagePerWeek > 0)
                {
                    // Math.Round with no mode rounds halves to the even number, so 25 on hand at
                    // 10 per week gives 2.5 and then 2, while 35 at 10 per week gives 4. The
                    // integer result is returned as a double.
                    weeksOnHand = (int)(Math.Round((this.OnHandQuantity / this.UsagePerWeek), 0));
                }
                return weeksOnHand;
            }
        }
        public double DollarsOnHand
        {
            get
            {
                // Uses Cost, not MaterialCost or PurchaseCost, so 12 on hand at 2.5 gives 30.
                return this.OnHandQuantity * this.Cost;
            }
        }
		
	    public ItemLocationList ItemLocations { get; set; }
        public int InternalRequisitionType { get; set; }
	    public int SelectedItemLocation { get; set; }
        public string ItemMasterDescription { get; set; }

	    public DateTime SuggestedOrderDate { get; set; }

        public double PurchaseOrderQty { get; set; }

        public string PurchaseOrderUOM { get; set; }

        public bool PurchaseOrderQtyIsValidated { get; set; }

	    /// <summary>
	    /// The multiple that AdjustSuggestedPurchaseQuantityForVendorRestrictions rounds up to, and
	    /// a value of zero or less turns that rounding off.
	    /// </summary>
	    public double FixedReorderPoint { get; set; }

	    public int BrandID { get; set; }

	    public bool AutoGenerated { get; set; }

	    public string VendorPartNumber { get; set; }
        public Dictionary<string, double> UnitsOfMeasure { get; set; }

        public string DiscountID { get; set; }

        public int BoneyardUnitConfigurationHashesID {get; set;}
        public bool Boneyard { get; set; }

        /// <summary>
        /// Strings start empty rather than null, so display and comparison code can use them
        /// without null checks, and the collections start empty for the same reason.
        /// </summary>
        public InventoryItem()
		{
            DiscountID = string.Empty;
			Code = string.Empty;			
			Category = string.Empty;
			Description = string.Empty;
			GroupName = string.Empty;
			Notes = string.Empty;
			BinLocation = string.Empty;
			ExtraField1 = string.Empty;
			ExtraField2 = string.Empty;
            UnitOfStock = string.Empty;
            UnitOfResell = string.Empty;
            UnitOfPurchase = string.Empty;
            ItemMasterDescription = string.Empty;				
			OwnerName = string.Empty;			
			PurchaseDescription1 = string.Empty;			
			PurchaseDescription2 = string.Empty;			
			GLAccountNumber = string.Empty;
			Planner = string.Empty;
			Class = string.Empty;
            UnitDrawing = string.Empty;
            CostingNoLotTemporaryCost = decimal.MinValue;
            RUOMConversionFactor = 1.0;
            PUOMConversionFactor = 1.0;
			MaximumOrderQuantity = Double.MaxValue;

			ItemLocations = new ItemLocationList();

			Containers = new List<Container>();

			VendorParts = new List<VendorPart>();
            ItemManufacturedType = ManufacturedType.None;
            UnitsOfMeasure = new Dictionary<string, double>();
		}

        #region ICloneable Members

        /// <summary>
        /// The ICloneable copy includes the quantities and copied item locations.
        /// </summary>
        public object Clone()
        {
            return this.CloneWithQuantities();
        }

        #endregion

        /// <summary>
        /// Builds the new item through the constructor, so any property not listed in this
        /// initializer keeps its constructor value in the copy. VendorParts becomes a new empty
        /// list, and CalculatedSafetyStock, the Horizon quantities, VendorID and VendorName stay at
        /// their defaults. Containers is the same list object as the source's, so adding to it
        /// through one item shows in both, while UnitsOfMeasure starts as a new empty dictionary.
        /// Stock quantities other than QtyBelowReorderPoint are left at zero.
        /// </summary>
        public object CloneWithOutQuantities()
		{
            return new InventoryItem() 
            {
                ItemID = this.ItemID,
                Code = this.Code,
                Category = this.Category,
                Description = this.Description,
                ItemType = this.ItemType,          
                Cost = this.Cost,
                MaterialCost = this.MaterialCost,
                PurchaseCost = this.PurchaseCost,
                PreparationCost = this.PreparationCost,
                CostMethod  = this.CostMethod,
                CostingCutoffDate = this.CostingCutoffDate,
                CostingNoLotTemporaryCost = this.CostingNoLotTemporaryCost,
                UnitOfStock = this.UnitOfStock,
                UnitOfResell  = this.UnitOfResell,
                UnitOfPurchase = this.UnitOfPurchase,
                RUOMConversionFactor  = this.RUOMConversionFactor,
                PUOMConversionFactor  = this.PUOMConversionFactor,
                ReorderPoint = this.ReorderPoint,
                MaximumOrderQuantity = this.MaximumOrderQuantity,
                MinimumReorderQuantity = this.MinimumReorderQuantity,
                QtyBelowReorderPoint = this.QtyBelowReorderPoint,
                SalesTax = this.SalesTax,
                PurchaseTax = this.PurchaseTax,
                TypicalLotQuantity = this.TypicalLotQuantity,
                PurchaseLeadTime = this.PurchaseLeadTime,
                GroupID  = this.GroupID,
                GroupName = this.GroupName,
                Perpetual = this.Perpetual,
                Resell = this.Resell,
                Purchase  = this.Purchase,
                SpecialOrder = this.SpecialOrder,
                Manufactured = this.Manufactured,
                UsagePerWeek = this.UsagePerWeek,
                Notes = this.Notes,
                BinLocation = this.BinLocation,
                ResellPrice = this.ResellPrice,
                ResellLeadTime = this.ResellLeadTime,
                AllowDecimalInResellQty = this.AllowDecimalInResellQty,
                ExtraField1 = this.ExtraField1,
                ExtraField2 = this.ExtraField2,
                Length = this.Length,
                WasteFactor = this.WasteFactor,
                Weight = this.Weight,
                Volume = this.Volume,
                ItemLocations = this.ItemLocations.CloneMeWithoutQuantities(),
                HasOwner = this.HasOwner,
                OwnerName  = this.OwnerName,
                PurchaseDescription1 = this.PurchaseDescription1,
                PurchaseDescription2  = this.PurchaseDescription2,
                GLAccountNumber  = this.GLAccountNumber,
                Planner = this.Planner,
                Class  = this.Class,
                Taxable = this.Taxable,
                Containers = this.Containers,
                UnitDrawing = this.UnitDrawing,
                Internal = this.Internal,
                MultilevelBOM = this.MultilevelBOM,
                InventoryMethod = this.InventoryMethod,
                ItemManufacturedType = this.ItemManufacturedType,
                IsDeleted = this.IsDeleted,
                SelectedItemLocation = this.SelectedItemLocation ,
                FixedReorderPoint = this.FixedReorderPoint ,
                ItemMasterDescription = this.ItemMasterDescription,
                SuggestedOrderDate = this.SuggestedOrderDate ,
                PurchaseOrderUOM = this.PurchaseOrderUOM ,
                UnitsOfMeasure = new Dictionary<string, double>(),
                AutoGenerated = this.AutoGenerated,
                DiscountID = this.DiscountID,
                BoneyardUnitConfigurationHashesID  = this.BoneyardUnitConfigurationHashesID,
                Boneyard = this.Boneyard,
                LotStockDepletionType = this.LotStockDepletionType,
                ObsoleteDate = this.ObsoleteDate,
                ReplacementItemMasterID = this.ReplacementItemMasterID,
                IncludeInOrderEntryForecasting = this.IncludeInOrderEntryForecasting,
                OrderEntryForecastingBufferDays  = this.OrderEntryForecastingBufferDays,
                InternalRequisitionType  = this.InternalRequisitionType,
                CountMaxTolerance = this.CountMaxTolerance,
                CountMinTolerance = this.CountMinTolerance,
                CombineIntReqWOs = this.CombineIntReqWOs,
 
            };

		}

        public object CloneWithQuantities()
        {
            // Starts from the quantity-free copy so the two clone methods share one field list,
            // and a property added to that initializer reaches both.
            InventoryItem iItem = (InventoryItem)this.CloneWithOutQuantities();
            // Replaces the location list from the quantity-free copy with the one from
            // CloneMeWithQuantities.
            iItem.ItemLocations = this.ItemLocations.CloneMeWithQuantities();

            // Only these eight quantity fields are added, so CalculatedSafetyStock and the Horizon
            // quantities are still not copied.
            iItem.OnHandQuantity = this.OnHandQuantity;

            iItem.OrderedQuantity = this.OrderedQuantity;
            iItem.AvailableQuantity = this.AvailableQuantity;
            iItem.CommittedQuantity = this.CommittedQuantity;
            iItem.WIPQuantity = this.WIPQuantity;
            iItem.ReceivedQuantity = this.ReceivedQuantity;
            iItem.AllocatedQuantity = this.AllocatedQuantity;
            iItem.PurchaseOrderQty = this.PurchaseOrderQty;

            return iItem;
        }


        public string VendorName { get; set; }

        public int VendorID { get; set; }
        public LotStockDepletionType LotStockDepletionType { get; set; }
        public bool IsLotControlled
        {
            get
            {
                // Any depletion type other than None counts as lot controlled.
                return (this.LotStockDepletionType != LotStockDepletionType.None);
            }
        }

        public decimal CountMinTolerance { get; set; }       
        public decimal CountMaxTolerance { get; set; }

        public DateTime ObsoleteDate { get; set; }
        public int ReplacementItemMasterID { get; set; }

        public int SourceItemMasterID { get; set; }

        public bool IncludeInOrderEntryForecasting { get; set; }
        public short OrderEntryForecastingBufferDays { get; set; }
        public bool CombineIntReqWOs { get; set; }

        /// <summary>
        /// These Horizon values take the place of the committed, WIP and ordered quantities when
        /// GetSuggestedPurchaseQuantity is called with useHorizon set.
        /// </summary>
        public double HorizonAvailableQuantity { get; set; }
        public double HorizonCommittedQuantity { get; set; }
        public double HorizonWIPQuantity { get; set; }
        public double HorizonOrderedQuantity { get; set; }
        /// <summary>
        /// Returns how much must be bought to bring free stock plus incoming orders up to the
        /// reorder level. The result is never negative and is rounded to four decimals.
        /// </summary>
        public double GetSuggestedPurchaseQuantity(bool UseCalculatedSafetyStock, bool useHorizon)
        {
            double reorderPointQuantity = 0;
            double suggestedPurchaseQuantity;

            // The calculated safety stock replaces ReorderPoint only when it is requested and
            // positive, and a zero or negative value falls back to ReorderPoint.
            if (UseCalculatedSafetyStock && this.CalculatedSafetyStock > 0)
            {
                reorderPointQuantity = this.CalculatedSafetyStock;
            }
            else
            {
                reorderPointQuantity = this.ReorderPoint;
            }

            if (useHorizon)
            {
                suggestedPurchaseQuantity = reorderPointQuantity - (this.OnHandQuantity - this.HorizonCommittedQuantity - this.HorizonWIPQuantity) - this.HorizonOrderedQuantity;
            }
            else
            {
                // Free stock is on hand minus committed minus WIP, and open orders count as
                // incoming. For example, a reorder point of 100, 60 on hand, 20 committed, 5 in
                // WIP and 10 ordered gives 100 - 35 - 10 = 55.
                suggestedPurchaseQuantity = reorderPointQuantity - (this.OnHandQuantity - this.CommittedQuantity - this.WIPQuantity) - this.OrderedQuantity;
            }
            
            // A surplus, such as a reorder point of 30 against 35 free, returns 0 instead of a
            // negative amount. This check runs before the rounding.
            if (suggestedPurchaseQuantity < 0)
                return 0;

            // Rounds away floating-point noise, so 54.99999999 becomes 55.
            suggestedPurchaseQuantity = Math.Round(suggestedPurchaseQuantity, 4);
            return suggestedPurchaseQuantity;
        }


	    /// <summary>
	    /// Takes the result of GetSuggestedPurchaseQuantity and applies the item's minimum, maximum
	    /// and fixed-multiple rules to it.
	    /// </summary>
	    public double AdjustSuggestedPurchaseQuantityForVendorRestrictions(double quantity)
	    {
			// A zero or negative suggestion returns 0, so the minimum is never forced onto an item
			// that needs nothing.
			if (quantity <= 0)
				return 0;

			// Only one of the two bounds is applied here, and a quantity raised to the minimum is
			// not then compared with the maximum.
			if (quantity < this.MinimumReorderQuantity)
				quantity = this.MinimumReorderQuantity;
			else if (quantity > this.MaximumOrderQuantity && this.MaximumOrderQuantity > 0)
				quantity = this.MaximumOrderQuantity;

			//Extra increment (quantity rounded up to nearest multiple of fixed reorder quantity)
			//should not be added to quantity if it crosses maximum order quantity.
			double remainder = quantity % this.FixedReorderPoint;
			// When FixedReorderPoint is zero, the double remainder is NaN, which fails the
			// comparison, so no rounding happens. For example, 55 with a multiple of 25 leaves a
			// remainder of 5, so 20 is added to give 75, and with a maximum of 70 one multiple is
			// taken back, giving 50.
			if (remainder > 0 && this.FixedReorderPoint > 0)
			{
				quantity = quantity + (this.FixedReorderPoint - remainder);

				//Makes sure that quantity is less than MaximumOrderQuantity.
				if (quantity > this.MaximumOrderQuantity && this.MaximumOrderQuantity > 0)
					quantity = quantity - this.FixedReorderPoint;
			}
			return quantity;
	    }


    }
}
