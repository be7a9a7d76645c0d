using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ClientShippingCalendarAssociation
    {
        public Guid ClientID { get; set; }
        public Guid ShippingCalendarAssociationKey { get; set; }
        public Guid ShipBranchID { get; set; }
        public Guid ClientShipAddressID { get; set; }

        public ClientShippingCalendarAssociation(Guid clientID, Guid shippingCalendarAssociationKey, Guid shipBranchID, Guid clientShipAddressID)
        {
            ClientID = clientID;
            ShippingCalendarAssociationKey = shippingCalendarAssociationKey;
            ShipBranchID = shipBranchID;
            ClientShipAddressID = clientShipAddressID;
        }

    }
}
