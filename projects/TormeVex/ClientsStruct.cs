using System;

namespace TormeVex
{
    /// <summary>A contact: shipping and billing details, preferences and account.</summary>
    public partial class ClientsStruct
    {
        public Guid ClientID;
        public string IntegrationID;
        public string ShipName, ShipFirstName, ShipLastName, ShipEmail, ShipAddr1, ShipAddr2, ShipCity, ShipCounty, ShipZip, ShipState, ShipCountry, ShipPhone, ShipFax, ShipCustomerInfo, ShipPaymentTerm;
        public float ShipDiscount;
        public BrandDiscountList ShipBrandDiscounts = new BrandDiscountList();
        public string BillName, BillAddr1, BillAddr2, BillCity, BillCounty, BillZip, BillState, BillCountry, BillPhone, BillFax, BillCustomerInfo;
        public bool BillingSameAsShipping;
        public bool HavePreferences;
        public string DisclaimerPreference;
        public string Lot;
        public int CustAccountID;
        /// <summary>The job the quote is for, as the signatures on its documents name it.</summary>
        public string JobName;

        /// <summary>The name, phone and e-mail shown for the contact.</summary>
        public string ContactName, ContactPhone, ContactEmail;

        /// <summary>Fills the contact's shown details from its shipping details.</summary>
        public void ShippingToContact()
        {
            string fullName = ((ShipFirstName ?? "") + " " + (ShipLastName ?? "")).Trim();
            ContactName = fullName.Length > 0 ? fullName : ShipName;
            ContactPhone = ShipPhone;
            ContactEmail = ShipEmail;
        }

        /// <summary>
        /// The contact as XML: a ClientsStruct element with an attribute per field that is set, and a
        /// BrandDiscounts child as BrandDiscountList.LoadSerialization reads it.
        /// </summary>
        public string GetSerialization()
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            System.Xml.XmlElement root = doc.CreateElement("ClientsStruct");
            doc.AppendChild(root);
            foreach (System.Reflection.MemberInfo member in SerializedMembers())
            {
                object value = member is System.Reflection.FieldInfo field ? field.GetValue(this) : ((System.Reflection.PropertyInfo)member).GetValue(this, null);
                if (value != null)
                {
                    root.SetAttribute(member.Name, Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
                }
            }
            System.Xml.XmlElement discounts = doc.CreateElement("BrandDiscounts");
            root.AppendChild(discounts);
            foreach (System.Collections.Generic.KeyValuePair<string, float> discount in ShipBrandDiscounts)
            {
                System.Xml.XmlElement element = doc.CreateElement("BrandDiscount");
                element.SetAttribute("Brand", discount.Key);
                element.SetAttribute("Discount", discount.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
                discounts.AppendChild(element);
            }
            return doc.OuterXml;
        }

        /// <summary>The fields and read-write properties of a simple type (text, numbers, flags, Guids, dates, enums) the XML holds.</summary>
        private System.Collections.Generic.IEnumerable<System.Reflection.MemberInfo> SerializedMembers()
        {
            foreach (System.Reflection.MemberInfo member in GetType().GetMembers())
            {
                Type type = member is System.Reflection.FieldInfo field ? field.FieldType
                    : member is System.Reflection.PropertyInfo property && property.CanWrite && property.GetIndexParameters().Length == 0 ? property.PropertyType : null;
                if (type != null && (type == typeof(Guid) || (typeof(IConvertible).IsAssignableFrom(type) && type != typeof(object))))
                    yield return member;
            }
        }
    }
}
