/*
 * Holds one line item of the standard quote, written and read with StandardQuote's XmlSerializer.
 * Prices are doubles, dates are non-nullable DateTime values, and the drawing and extra data are
 * byte arrays. ExtraDataXML is computed from ExtraDataNative on each read and never stored. Every
 * list property starts empty. ChildLineItems nests further StandardLineItem objects under this
 * one, so the line items of a master form a tree.
 */
using System;
using TormeVex;

namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>A line item of the standard quote, with its child line items.</summary>
    public class StandardLineItem
    {
        /// <summary>The extra fields the server data access adds for the dealer.</summary>
        public AdditionalFieldList AdditionalFields { get; set; } = new AdditionalFieldList();

        public Guid LineItemID { get; set; }
        public int LineNumber { get; set; }
        public int LineItemOrder { get; set; }
        public int SeqID { get; set; }
        public int ConfiguratorType { get; set; }
        public string Description { get; set; }
        public string IntegrationID { get; set; }
        public string Room { get; set; }
        public string ProductCode { get; set; }
        public bool Canceled { get; set; }
        public bool Deleted { get; set; }
        public bool SpecialOrderUnit { get; set; }
        /// <summary>
        /// DateTime is a value type, so an unset date here and in the two below stays
        /// DateTime.MinValue, not null.
        /// </summary>
        public DateTime DateInvoiced { get; set; }
        public DateTime DateShipped { get; set; }
        public DateTime ShipDate { get; set; }
        public double Quantity { get; set; }
        public double DealerPrice { get; set; }
        public double DealerExtendedPrice { get; set; }
        public double DealerQuotePrice { get; set; }
        public double CustomerPrice { get; set; }
        public double CustomerExtendedPrice { get; set; }
        public double CustomerListPrice { get; set; }
        public double CustomerDiscountableAmount { get; set; }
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
        /// <summary>
        /// XmlSerializer writes byte arrays as base64 text, so this array and ExtraDataNative
        /// travel inside the quote's XML.
        /// </summary>
        public byte[] SerializedDrawingPrimesNative { get; set; }
        /// <summary>The line's extra data, zipped.</summary>
        public byte[] ExtraDataNative { get; set; }

        /// <summary>The line's extra data XML, unzipped from ExtraDataNative.</summary>
        public string ExtraDataXML
        {
            // Unzips on every read with no caching, so each access repeats the work. Because the
            // property only has a getter, XmlSerializer leaves it out, and ExtraDataNative is the
            // only serialized form of the extra data.
            get { return Zip.UnZipData(ExtraDataNative); }
        }

        /// <summary>
        /// These lists start empty, so a new line item can be added to without a null check, unless
        /// a caller sets one to null.
        /// </summary>
        public AdditionalFieldList LineItemCustomFields { get; set; } = new AdditionalFieldList();
        public AdditionalFieldList LineItemExtraDataFields { get; set; } = new AdditionalFieldList();
        public StandardInstallationChargeList InstallationCharges { get; set; } = new StandardInstallationChargeList();
        public LineItemOptionsDatumList LineItemOptions { get; set; } = new LineItemOptionsDatumList();
        /// <summary>
        /// Each child is a full StandardLineItem with its own ChildLineItems, so the nesting goes
        /// as deep as the data does.
        /// </summary>
        public StandardLineItemList ChildLineItems { get; set; } = new StandardLineItemList();
    }
}
