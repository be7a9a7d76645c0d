using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The discounts a PK vendor's client gets, which the customer may change (GetCustomDiscounts).</summary>
    public class GetCustomDiscountsParameters : BaseQuoteProgrammingPointParams
    {
        public GetCustomDiscountsParameters(clsQuotation quote, clsApplicationObject appObject, clsUser user, DiscountInfoList discounts, DateTime effectiveDate)
            : base(appObject, quote)
        {
            User = user;
            Discounts = discounts;
            EffectiveDate = effectiveDate;
        }

        public clsUser User { get; private set; }

        public DiscountInfoList Discounts { get; set; }

        public DateTime EffectiveDate { get; private set; }
    }

    /// <summary>The quote for which the customer may skip loading the product tree's image overlays.</summary>
    public class SkipLoadingImageOverlayRepositoryParam
    {
        public SkipLoadingImageOverlayRepositoryParam(clsQuotation quote)
        {
            Quote = quote;
        }

        public clsQuotation Quote { get; private set; }
    }

    /// <summary>The client and ship address a PK vendor's client is looked up for.</summary>
    public class CustomPKVendorClientMappingInputParameters : BaseQuoteProgrammingPointParams
    {
        public CustomPKVendorClientMappingInputParameters(clsQuotation quote, clsApplicationObject appObject, PKVendor pkVendor, Guid clientID, Guid clientShipID)
            : base(appObject, quote)
        {
            PKVendor = pkVendor;
            ClientID = clientID;
            ClientShipID = clientShipID;
        }

        public PKVendor PKVendor { get; private set; }

        public Guid ClientID { get; private set; }

        public Guid ClientShipID { get; private set; }
    }

    /// <summary>The PK vendor's client and ship address the customer maps to; Guid.Empty leaves the database's mapping.</summary>
    public class CustomPKVendorClientMappingOutputParameters
    {
        public Guid MappedClientID { get; set; }

        public Guid MappedShipID { get; set; }
    }
}
