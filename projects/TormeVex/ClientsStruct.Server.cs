/*
 * Adds server-side properties to ClientsStruct and reads back the XML that its GetSerialization
 * writes. LoadSerialization walks the same members that SerializedMembers yields, so a property
 * added here joins the XML in both directions only when it is writable and of a simple type; the
 * List properties are never written or read. A member without an attribute keeps its current
 * value, so loading into a used instance keeps old values wherever the XML is silent.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ClientsStruct
    {
        /// <summary>Reads what GetSerialization wrote: an attribute per member, and the BrandDiscounts child.</summary>
        public void LoadSerialization(string xml)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            // Throws XmlException on text that is not well-formed, before any member has changed.
            doc.LoadXml(xml);
            // The root element's name is not checked.
            System.Xml.XmlElement root = doc.DocumentElement;
            foreach (System.Reflection.MemberInfo member in SerializedMembers())
            {
                // GetSerialization leaves out members that were null, so such members keep
                // whatever they held here.
                if (!root.HasAttribute(member.Name))
                    continue;
                string text = root.GetAttribute(member.Name);
                // SerializedMembers yields only fields and properties, so the cast in the else
                // branch always holds.
                Type type = member is System.Reflection.FieldInfo field ? field.FieldType : ((System.Reflection.PropertyInfo)member).PropertyType;
                // Guid is not IConvertible and needs its own parse; enums read back the name that
                // Convert.ToString wrote; the rest use the invariant culture as the writer did, so
                // "1.5" reads as 1.5 even where the comma is the decimal sign. Bad text throws
                // here, leaving the members before it already set.
                object value = type == typeof(Guid) ? new Guid(text) : type.IsEnum ? Enum.Parse(type, text)
                    : Convert.ChangeType(text, type, System.Globalization.CultureInfo.InvariantCulture);
                if (member is System.Reflection.FieldInfo writable)
                    writable.SetValue(this, value);
                else
                    ((System.Reflection.PropertyInfo)member).SetValue(this, value, null);
            }
            // Only a direct child named BrandDiscounts is read; when it is missing,
            // ShipBrandDiscounts keeps its current entries.
            System.Xml.XmlNode discounts = root.SelectSingleNode("BrandDiscounts");
            if (discounts != null)
                ShipBrandDiscounts.LoadSerialization(discounts.OuterXml);
        }

        /// <summary>
        /// Starts empty, while CustomerListPriceCodes starts null.
        /// </summary>
        public NameValue.DiscountCodeList DiscountCodes { get; set; } = new NameValue.DiscountCodeList();
        public NameValue.DiscountCodeList CustomerListPriceCodes { get; set; }
        /// <summary>
        /// A List is not IConvertible, so this never goes into the XML.
        /// </summary>
        public List<TormeVex.Preferences.clsPreferences> ConfiguratorPreferences { get; set; } = new List<TormeVex.Preferences.clsPreferences>();
        public string ShipMobilePhone { get; set; }
        public string BillMobilePhone { get; set; }
        public string BillEmail { get; set; }
        public string JobAddress { get; set; }
        public string JobAddress2 { get; set; }
        public string JobCity { get; set; }
        public string JobState { get; set; }
        public string JobZip { get; set; }
        public string JobPhone { get; set; }
        public string JobMobilePhone { get; set; }
        public string JobEmail { get; set; }
        public string JobName2 { get; set; }
        public string JobBusinessPhone { get; set; }
        public string JobBusinessPhone2 { get; set; }
        public string JobMobilePhone2 { get; set; }
        public string JobFax { get; set; }
        public string ShipSalutation { get; set; }
        public string GenName { get; set; }
        public string GenPhone { get; set; }
        public string GenAddress { get; set; }
        public string GenCity { get; set; }
        public string GenState { get; set; }
        public string GenZip { get; set; }

        /// <summary>
        /// Starts empty and, being a List, stays out of the XML.
        /// </summary>
        public List<Guid> ClientIDs { get; set; } = new List<Guid>();
        public string Comment { get; set; }
        public float MarginPctPreference { get; set; }
        public float MarginAmtPreference { get; set; }
        public double Tax1Preference { get; set; }
        public double Tax2Preference { get; set; }
        public float FreightPctPreference { get; set; }
        public float FreightAmtPreference { get; set; }
        public float LaborAmtPreference { get; set; }
        public float LaborPctPreference { get; set; }
        public bool LaborTaxablePreference { get; set; }
        public bool FreightTaxablePreference { get; set; }
        public Quotation.MarkupTypes MarkupType { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public bool CreditHold { get; set; }
        public int ClientDisclaimerID { get; set; }
        public string ShipPhoneCountryCode { get; set; }
        public int ShipPhoneAreaCode { get; set; }
        public int ShipPhoneNumber { get; set; }
        public string ShipPhoneExtension { get; set; }
        public string ShipFaxCountryCode { get; set; }
        public int ShipFaxAreaCode { get; set; }
        public int ShipFaxNumber { get; set; }
        public string ShipFaxExtension { get; set; }
        public string BillPhoneCountryCode { get; set; }
        public int BillPhoneAreaCode { get; set; }
        public int BillPhoneNumber { get; set; }
        public string BillPhoneExtension { get; set; }
        public string BillFaxCountryCode { get; set; }
        public int BillFaxAreaCode { get; set; }
        public int BillFaxNumber { get; set; }
        public string BillFaxExtension { get; set; }
        public StatusTypes Status { get; set; }
        public string ContactExtraField1 { get; set; }
        public string ContactExtraField2 { get; set; }
        public string ContactExtraField3 { get; set; }
        public bool HaveShippingName { get; set; }
    }
}
