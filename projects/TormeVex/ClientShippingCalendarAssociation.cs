using System.Collections.Generic;
using System;
using System.Xml;
namespace TormeVex
{
    /// <summary>The shipping calendar a client's ship-to address uses for deliveries from a shipping branch.</summary>
    public class ClientShippingCalendarAssociation
    {
        public Guid ClientID { get; set; }
        public Guid ShippingCalendarID { get; set; }
        public Guid ShippingBranchID { get; set; }
        public Guid ClientShipAddressID { get; set; }

        public ClientShippingCalendarAssociation(Guid clientID, Guid shippingCalendarAssociationKey, Guid shipBranchID, Guid clientShipAddressID)
        {
            ClientID = clientID;
            ShippingCalendarID = shippingCalendarAssociationKey;
            ShippingBranchID = shipBranchID;
            ClientShipAddressID = clientShipAddressID;
        }

        /// <summary>One Record element with the four IDs as attributes, as the server's save procedure reads them.</summary>
        public void GetXMLSerialization(XmlWriter writer)
        {
            writer.WriteStartElement("Record");
            writer.WriteAttributeString("ClientID", ClientID.ToString());
            writer.WriteAttributeString("ShippingCalendarID", ShippingCalendarID.ToString());
            writer.WriteAttributeString("ShippingBranchID", ShippingBranchID.ToString());
            writer.WriteAttributeString("ClientShipAddressID", ClientShipAddressID.ToString());
            writer.WriteEndElement();
        }
    }
}
