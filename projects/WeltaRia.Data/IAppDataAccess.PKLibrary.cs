using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>
    /// What the PK library's descriptions and pricing read through the application's data access, and both
    /// LocalDataAccess and RemoteDataAccess hold.
    /// </summary>
    public partial interface IAppDataAccess
    {
        /// <summary>Every record of an attribute group in effect at the data access's date.</summary>
        IReadOnlyList<FullAttributeRecord> GetAttributeRecords(int groupId);

        /// <summary>The records of an attribute group whose first key is attr1.</summary>
        IReadOnlyList<FullAttributeRecord> LookupAttributesByAttr1(int groupId, string attr1);

        /// <summary>The manufacturer's base lead time, in days.</summary>
        int GetBaseLeadTime();

        /// <summary>A dimension price table's price for the size, its rounding tried in the order roundFirst gives (the pricing scripts' DimensionalLookup).</summary>
        float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, RoundFirst roundFirst, int priceBook);
    }
}
