/*
 * Holds one ship-to address of a client, with its tax rates, price adjustment factor, shipping
 * zone and route details, shipping branch and method, and contacts. Only ExtraFields is
 * initialized. Guids start as Guid.Empty, numbers as 0 and ClientContacts as null.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class ClientShipData
    {
        /// <summary>The ship address's extra fields 1 to 25 (index 0 to 24).</summary>
        public string[] ExtraFields { get; set; } = new string[25];
        /// <summary>
        /// A double that defaults to 0 on a new instance, so an unset factor is 0 rather than 1.
        /// </summary>
        public double PriceAdjustmentFactor { get; set; }

        public Guid ID { get; set; }
        public Guid ClientID { get; set; }
        public string County { get; set; }
        public string Name { get; set; }
        public string Address1 { get; set; }
        public string Address2 { get; set; }
        public string Address3 { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public string Country { get; set; }
        public string Phone { get; set; }
        public string MobilePhone { get; set; }
        public string Fax { get; set; }
        /// <summary>
        /// Tax rates are doubles, as in ClientData.
        /// </summary>
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public string IntegrationID { get; set; }
        public string ExtraData { get; set; }
        public string Comment { get; set; }
        public string ShipZone { get; set; }
        /// <summary>
        /// An int lead time with no unit stated here; it defaults to 0.
        /// </summary>
        public int ShipLeadTime { get; set; }
        public string RouteCode { get; set; }
        public string DropNumber { get; set; }
        public Guid ShippingBranchID { get; set; }
        public Guid ShippingMethodID { get; set; }
        public int ClientTaxCodeID { get; set; }
        public bool TwoStep { get; set; }
        public string Email { get; set; }
        /// <summary>
        /// Null on a new instance; assign a ClientContactList before adding contacts.
        /// </summary>
        public ClientContactList ClientContacts { get; set; }

    }
}
