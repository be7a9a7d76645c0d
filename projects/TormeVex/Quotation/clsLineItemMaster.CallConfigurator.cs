using System;

namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>Numbers the line from the given start, and keeps that as its original number.</summary>
        public void InitializeBaseNumber(int startNumber)
        {
            Number = startNumber;
            OrigNumber = startNumber;
        }

        /// <summary>The brand an update to the latest PK is made for: the line's own.</summary>
        public int GetBrandIDForUpdates()
        {
            return BrandID;
        }

        /// <summary>The configurator version an update starts from: the line's own.</summary>
        public Guid GetConfiguratorVersionForUpdates()
        {
            return ConfiguratorVersion;
        }

        /// <summary>Whether the line was assessed but has no configuration of its own yet.</summary>
        public bool HasAssessmentWithoutConfiguration()
        {
            return TouchQuote != null && TouchQuote.HasAssessmentUnitConfiguration() && string.IsNullOrEmpty(UnitConfiguration);
        }

        /// <summary>Whether the manufacturer locked the price of any of its line items.</summary>
        public bool HasManufacturerPriceLock()
        {
            return GetAllLineItems().Exists(item => item.ManufacturerPricingLocked);
        }

        /// <summary>The promotions applied to its line items, at every level.</summary>
        public AppliedPromotionList GetAllAppliedPromotions()
        {
            AppliedPromotionList promotions = new AppliedPromotionList();
            foreach (clsLineItem item in GetAllLineItems())
            {
                if (item.AppliedPromotions != null)
                    promotions.AddRange(item.AppliedPromotions);
            }
            return promotions;
        }

        /// <summary>Keeps the line's ID as its original before it is rebuilt.</summary>
        public void SetOriginalID()
        {
            OriginalLineItemMasterID = LineItemMasterID;
        }

        /// <summary>
        /// Copies the service data of the same line items from another copy of this line, by number: ZALDETIA.CallOldParadigm's
        /// re-pricing on the latest PK gives the copy new line item IDs and keeps its numbers.
        /// </summary>
        public void SyncServiceData(clsLineItemMaster source)
        {
            foreach (clsLineItem item in GetAllLineItems())
            {
                clsLineItem other = source.GetAllLineItems().Find(candidate => candidate.Number == item.Number);
                if (other == null)
                    continue;
                item.CanHaveServiceCharge = other.CanHaveServiceCharge;
                item.ServiceCharge = other.ServiceCharge;
                item.CustomerListPriceService = other.CustomerListPriceService;
                item.LockOutServiceFlag = other.LockOutServiceFlag;
            }
        }
    }
}
