using System;
using System.Data;
using System.Data.Common;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// What the customer's programming points (CydeTro) ask of the local store. It keeps the clients'
    /// names; billing addresses, discounts, shipping methods, zones, branches, ship addresses and
    /// sales people are kept on the server.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The client as the local store has it (ID and name); an empty one, as the server gives it, when it has none with that ID.</summary>
        public Clients GetClientBilling(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT ClientName FROM Clients WHERE ClientID = @ClientID", connection, new object[] { "@ClientID", ClientID }))
                {
                    object value = command.ExecuteScalar();
                    if (value == null)
                        return new Clients();
                    return new Clients { ClientID = ClientID, ClientName = value == DBNull.Value ? string.Empty : value.ToString() };
                }
            }
        }

        /// <summary>Client discounts are kept on the server: none here.</summary>
        public DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate)
        {
            return new DiscountInfoList();
        }

        /// <summary>Discounts are kept on the server: none here.</summary>
        public DiscountsList GetAllDiscounts()
        {
            return new DiscountsList();
        }

        /// <summary>Shipping methods are kept on the server: none here.</summary>
        public ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer)
        {
            return new ShippingMethodList();
        }

        /// <summary>Sales people are kept on the server: none here.</summary>
        public SalesRepList GetSalesPeople(Guid? ClientID)
        {
            return new SalesRepList();
        }

        /// <summary>Shipping branches are kept on the server: none here.</summary>
        public ShippingBranchList GetShippingBranches()
        {
            return new ShippingBranchList();
        }

        /// <summary>Shipping zones are kept on the server: none here.</summary>
        public ShippingZoneList GetShippingZoneList()
        {
            return new ShippingZoneList();
        }

        /// <summary>Ship addresses are kept on the server: the local store's answer has no table.</summary>
        public DataSet GetShippingAddressByID(Guid ShippingAddressID)
        {
            return new DataSet();
        }
    }
}
