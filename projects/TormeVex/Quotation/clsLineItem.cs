using System;
using System.Collections.Generic;
using System.Linq;

namespace TormeVex.Quotation
{
    /// <summary>A line item under a line item master, with the sub-lines under it.</summary>
    public partial class clsLineItem
    {
        public Guid LineItemID { get; set; } = Guid.NewGuid();
        public int Number { get; set; }
        public string Description { get; set; } = string.Empty;
        public string ProductCode { get; set; } = string.Empty;
        public string Room { get; set; } = string.Empty;
        public ConfiguratorTypes ConfiguratorType { get; set; }
        public CanceledStatus Canceled { get; set; }
        public double DealerPrice { get; set; }
        public double CustomerPrice { get; set; }
        /// <summary>The stored extra data's named fields (ExtraDataNative's), or those added since; empty when it has none.</summary>
        public LineItemExtraData ExtraDataClass
        {
            get { return m_oExtraDataClass; }
        }
        public bool Backordered { get; set; }
        public ProductionStatus productionStatus { get; set; }
        public int LeadTime { get; set; }
        public int PurchasingLeadTime { get; set; }
        public clsPOLineItem POLineItem { get; set; }

        /// <summary>The user-defined fields of the line item (index 0 to 11 are used), empty until set.</summary>
        public string[] ExtraFields { get; set; } = Enumerable.Repeat(string.Empty, 12).ToArray();

        /// <summary>The line item's notes XML (notes/note1 .. note6), empty when it has none.</summary>
        public string LINotes { get; set; } = string.Empty;
        public bool OverrideDealerPrice { get; set; }
        public bool OverrideDealerDiscount { get; set; }
        public float Quantity { get; set; }
        public List<LineItemWarranty> Warranties { get; } = new List<LineItemWarranty>();

        public List<clsLineItem> LineItems { get; set; } = new List<clsLineItem>();

        public LineItemSourceType LineItemSourceType { get; set; }
        public bool QuantityCanHaveDecimal { get; set; }
        public Installable Installable { get; set; }

        /// <summary>Whether the line's custom line item control is expanded.</summary>
        public bool CustomLineItemControlVisibility { get; set; }

        public int LineItemOrder { get; set; }
        public int SeqID { get; set; }
        public string IntegrationID { get; set; }
        public bool Deleted { get; set; }
        public bool SpecialOrderUnit { get; set; }
        public DateTime DateInvoiced { get; set; }
        public DateTime DateShipped { get; set; }
        public DateTime ShipDate { get; set; }
        public double DealerExtendedPrice { get; set; }
        public double DealerQuotePrice { get; set; }
        public double CustomerExtendedPrice { get; set; }
        public double CustomerListPrice { get; set; }
        public double CustomerDiscountableAmount { get; set; }
        /// <summary>The price a two-step quote's distributor charges the dealer, per unit and extended.</summary>
        public double TwoStepPrice { get; set; }
        public double TwoStepExtendedPrice { get; set; }
        public double ManufacturerPrice { get; set; }
        public double ManufacturerExtendedPrice { get; set; }
        public double ManufacturerCost { get; set; }
        public double ManufacturerExtendedCost { get; set; }
        public double ListPrice { get; set; }
        public double OriginalDealerPrice { get; set; }
        public double OriginalListPrice { get; set; }
        public double OriginalManufacturerPrice { get; set; }
        public double MarkupPct { get; set; }
        public double MarkupAmt { get; set; }
        public double DealerHandling { get; set; }
        public double DealerMisc { get; set; }
        public double FreightCharge { get; set; }
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public double Tax3 { get; set; }
        public double Tax4 { get; set; }
        public double ManufacturerFreight { get; set; }
        /// <summary>SerializedDrawingPrimes zipped, as the server stores it; null when the line item has no drawing.</summary>
        public byte[] SerializedDrawingPrimesNative
        {
            get { return SerializedDrawingPrimes == null ? null : Zip.ZipData(SerializedDrawingPrimes.ToArray()); }
            set { SerializedDrawingPrimes = value == null ? null : new System.IO.MemoryStream(Zip.UnZipDataByte(value)); }
        }
        private byte[] m_abExtraDataNative;
        private LineItemExtraData m_oExtraDataClass = new LineItemExtraData();

        /// <summary>The line's extra data XML, zipped; setting it reads ExtraDataClass from it.</summary>
        public byte[] ExtraDataNative
        {
            get { return m_abExtraDataNative; }
            set { m_abExtraDataNative = value; m_oExtraDataClass = ReadExtraData(value); }
        }

        /// <summary>
        /// The fields in the first CDATA section of the extra data's extrafields element: each clsnamevalue element's name
        /// and value elements' Value attributes (as WeltaRia.BaseCampDealerIntegration's export reads them); none where it is not XML.
        /// </summary>
        private static LineItemExtraData ReadExtraData(byte[] native)
        {
            LineItemExtraData extraData = new LineItemExtraData();
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            try
            {
                doc.LoadXml(native == null ? "<extradata/>" : Zip.UnZipData(native));
                System.Xml.XmlCDataSection cdata = doc.DocumentElement["extrafields"]?.ChildNodes.OfType<System.Xml.XmlCDataSection>().FirstOrDefault();
                doc.LoadXml(cdata == null ? "<extrafields/>" : cdata.Value);
                foreach (System.Xml.XmlElement field in doc.DocumentElement.SelectNodes("clsnamevalue"))
                    extraData.ExtraFields.Add(new TormeVex.NameValue.clsNameValue(field["name"]?.GetAttribute("Value"), field["value"]?.GetAttribute("Value")));
            }
            catch (System.Xml.XmlException)
            {
            }
            return extraData;
        }
        public ChargeList InstallationCharges { get; set; } = new ChargeList();
        public bool OverrideCustomerPrice { get; set; }

        /// <summary>
        /// A copy of the line item and its sub-lines; each copy gets a new ID unless keepLineItemIDs,
        /// and loses its drawing unless keepDrawingData.
        /// </summary>
        public clsLineItem SmartClone(bool keepLineItemIDs, bool keepDrawingData)
        {
            clsLineItem clone = new clsLineItem();
            foreach (System.Reflection.PropertyInfo property in typeof(clsLineItem).GetProperties())
            {
                if (property.CanRead && property.CanWrite)
                {
                    property.SetValue(clone, property.GetValue(this));
                }
            }
            if (!keepLineItemIDs)
            {
                clone.LineItemID = Guid.NewGuid();
            }
            if (!keepDrawingData)
            {
                clone.SerializedDrawingPrimesNative = null;
            }
            clone.ExtraFields = (string[])ExtraFields.Clone();
            clone.Warranties.AddRange(Warranties);
            clone.LineItems = new List<clsLineItem>();
            foreach (clsLineItem subLine in LineItems)
            {
                clone.LineItems.Add(subLine.SmartClone(keepLineItemIDs, keepDrawingData));
            }
            return clone;
        }
    }
}
