using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using TormeVex.Brands;
using TormeVex.NameValue;

namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        private readonly Dictionary<string, string> specialHeaderData = new Dictionary<string, string>();

        /// <summary>The step between the numbers of consecutive lines.</summary>
        public static int LineNumberSeed { get; set; } = 10;

        /// <summary>The number the next line item (unit) gets: one past the highest of the quote's line items, 1 with none (as ZALDETIA.CallOldParadigm and WeltaRia.Client read it).</summary>
        public int NextLineItemNumber
        {
            get { return LineItemMasters.Select(master => master.GreatestMinorNumber).DefaultIfEmpty(0).Max() + 1; }
        }

        /// <summary>The brands lines of this quote may be made of; null for all (as the configurator reads it).</summary>
        public List<int> BrandsAllowed { get; set; }

        /// <summary>The shipping address the quote ships to.</summary>
        public ClientShippingInfo ShippingInfo { get; set; }

        /// <summary>The discounts added to the quote by name.</summary>
        public clsNamefValueList AdditionalDiscounts { get; set; } = new clsNamefValueList();

        public void SetSpecialHeaderData(string name, string value)
        {
            specialHeaderData[name] = value;
        }

        public int GetSpecialHeaderDataInt(string name)
        {
            int value;
            return specialHeaderData.TryGetValue(name, out string text) && int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : 0;
        }

        public bool GetSpecialHeaderDataBool(string name)
        {
            bool value;
            return specialHeaderData.TryGetValue(name, out string text) && bool.TryParse(text, out value) && value;
        }

        public DateTime GetSpecialHeaderDataDate(string name)
        {
            DateTime value;
            return specialHeaderData.TryGetValue(name, out string text) && DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, out value) ? value : DateTime.MinValue;
        }

        /// <summary>The date discounts are priced at: the quote's effective date, else today.</summary>
        public DateTime GetDiscountEffectiveDate()
        {
            return EffectiveDate ?? DateTime.Today;
        }

        /// <summary>The totals before discount, summed over the lines' items.</summary>
        public void ComputeAggregateValues()
        {
            List<clsLineItem> items = LineItemMasters.SelectMany(master => master.LineItems).ToList();
            TotalDealerPriceWithoutDiscount = items.Sum(item => item.DealerPrice);
            TotalCustomerPriceWithoutDiscount = items.Sum(item => item.CustomerPrice);
        }

        /// <summary>
        /// The promotions the other lines of the quote already use, by the PK vendor backend name of
        /// each line's brand (String.Empty: the base pricing), as ZALDETIA.CallOldParadigm hands them to the configurator,
        /// so that it counts them when it applies promotions to the line being configured.
        /// </summary>
        public Dictionary<string, AppliedPromotionList> BuildTotalPromotionInformationForConfigurator(CPBrandList availableBrands, Guid lineItemMasterID)
        {
            Dictionary<string, AppliedPromotionList> promotions = new Dictionary<string, AppliedPromotionList>();
            foreach (clsLineItemMaster master in LineItemMasters.Where(master => master.LineItemMasterID != lineItemMasterID))
            {
                CPBrand brand = availableBrands?.Find(b => b.BrandID == master.BrandID);
                string key = brand == null || string.IsNullOrEmpty(brand.PKVendorBackendName) ? string.Empty : brand.PKVendorBackendName;
                foreach (AppliedPromotion promotion in master.GetAllAppliedPromotions())
                {
                    if (!promotions.ContainsKey(key))
                        promotions[key] = new AppliedPromotionList();
                    promotions[key].Add(promotion);
                }
            }
            return promotions;
        }

        /// <summary>
        /// A copy of the quote through its serialization, with or without its lines, that keeps the
        /// quote's own values (texts, numbers, dates, statuses, IDs), its extra fields, its header and
        /// its preferences as copies of their own, and no other object of the quote. The quote's and
        /// the lines' IDs stay (keepIDs is not read: the callers without lines need the quote's ID).
        /// </summary>
        public clsQuotation SmartClone(bool includeLineItemMasters, bool keepIDs)
        {
            clsQuotation copy = new clsQuotation();
            foreach (System.Reflection.PropertyInfo field in typeof(clsQuotation).GetProperties())
                if (field.GetSetMethod() != null && (field.PropertyType == typeof(string) || field.PropertyType.IsValueType))
                    field.SetValue(copy, field.GetValue(this, null), null);
            copy.ExtraFields = (string[])ExtraFields?.Clone();
            copy.QuoteHeader.QuoteHeaderXML = QuoteHeader?.QuoteHeaderXML;
            copy.ConfiguratorPreferences = ConfiguratorPreferences?.CloneMe(true);
            copy.LoadSerialization(GetSerialization(includeLineItemMasters));
            return copy;
        }
    }
}
