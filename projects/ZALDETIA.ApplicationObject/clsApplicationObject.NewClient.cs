using System;
using System.Collections.Generic;

namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        /// <summary>Each client's customer list price codes setting as read (written from its caller): ZALDETIA.AdministrativeUI's client form clears it when it saves a client.</summary>
        public Dictionary<Guid, bool> UseCustomerListPriceCodesCache { get; } = new Dictionary<Guid, bool>();
    }
}
