using System;
using TormeVex.Quotation;

namespace ZALDETIA.IDataAccess
{
    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>The line item master of that ID, loaded whole (the test harness's form of LoadLineItemMaster).</summary>
        public clsLineItemMaster LoadLineItemMaster(Guid lineItemMasterID)
        {
            clsLineItemMaster lineItemMaster = new clsLineItemMaster { LineItemMasterID = lineItemMasterID };
            LoadLineItemMaster(ref lineItemMaster);
            return lineItemMaster;
        }
    }
}
