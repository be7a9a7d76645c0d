using System;
using System.Collections.Generic;
using System.Data;
using TormeVex;

namespace ZALDETIA.IDataAccess
{
    /// <summary>What the customer's programming points (GarvaFen) ask of the quote store: a client's shipping and integration ID, shipping branches, setup charges and discount dates.</summary>
    public partial interface IDataAccess
    {
        DataSet GetClientShipping(Guid ClientID);
        string GetClientIntegrationID(Guid ClientID);
        /// <summary>The client's name (ValmeVo's bid sheet units step hands it to the PK library).</summary>
        string GetClientName(Guid ClientID);
        ShippingBranch GetShippingBranch(Guid ID);
        CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted);
        Dictionary<string, List<ClientDiscountEffectiveDate>> GetClientDiscountEffectiveDates(Guid clientId);
    }
}
