using System;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The hooks the configurator bridge (ZALDETIA.CallOldParadigm's CallConfigurator) raises.</summary>
    public abstract partial class AProgrammingPoints
    {
        /// <summary>Lets the customer choose the date discounts are priced at; by default the quote's own.</summary>
        public virtual DateTime GetDiscountEffectiveDate(GetDiscountEffectiveDateParams parameters)
        {
            return parameters.Quote.GetDiscountEffectiveDate();
        }

        /// <summary>Lets the customer change a PK vendor client's discounts; by default they stay.</summary>
        public virtual GetCustomDiscountsParameters GetCustomDiscounts(GetCustomDiscountsParameters parameters)
        {
            return parameters;
        }

        /// <summary>Lets the customer skip loading the image overlays; by default they are loaded.</summary>
        public virtual bool SkipLoadingImageOverlayRepository(SkipLoadingImageOverlayRepositoryParam parameters)
        {
            return false;
        }

        /// <summary>Lets the customer map the client to a PK vendor's client; by default the database's mapping stands.</summary>
        public virtual CustomPKVendorClientMappingOutputParameters UpdatePKVendorClientMapping(CustomPKVendorClientMappingInputParameters parameters)
        {
            return new CustomPKVendorClientMappingOutputParameters();
        }
    }
}
