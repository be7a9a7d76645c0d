/*
 * Represents a quote, with its identifying and status values, header, contact, lines, attachments
 * and payments, and turns it into an XML string and back. GetSerialization writes a Quotation
 * element whose attributes hold the fixed IDs, every property ValueProperties finds by reflection,
 * the user tag and the ten extra fields, followed by child elements for the header, special header
 * data, contacts, lines and attachments. LoadSerialization reads the same shape through the same
 * ValueProperties list, so a new property anywhere in the partial class with a public setter and
 * an accepted type travels automatically. Lines and attachments live in get-only lists that
 * loading clears and refills in place.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Xml;

namespace TormeVex.Quotation
{
    /// <summary>A quote: its header, project, lines and attachments.</summary>
    public partial class clsQuotation : IEnumerable
    {
        /// <summary>The configurator preferences saved with the quote.</summary>
        public TormeVex.Preferences.clsPreferencesList ConfiguratorPreferences { get; set; }

        /// <summary>The quote's business segment; -1 for several, 0 for none.</summary>
        public int BusinessSegment { get; set; }

        public Guid QuotationID { get; set; }
        public Guid ClientID { get; set; }
        /// <summary>
        /// -1 until a project is set; GetSerialization always writes this and LoadSerialization
        /// parses it with int.Parse unchecked.
        /// </summary>
        public int ProjectID { get; set; } = -1;
        public string ProjectName { get; set; } = string.Empty;
        public ProjectData ProjectInfo { get; set; } = new ProjectData();

        /// <summary>Who is working on the quote.</summary>
        public PersonalInfoTag PIT { get; set; } = new PersonalInfoTag();

        public string QuotationName { get; set; }
        /// <summary>The quote's number under the name the server's save and load and the local store's reader use: QuoteNumber.</summary>
        public string UserQuoteNumber { get { return QuoteNumber; } set { QuoteNumber = value; } }
        /// <summary>
        /// UserQuoteNumber reads and writes this same field, and both have public string setters,
        /// so the number is written under both attribute names and set twice on load with the same
        /// text.
        /// </summary>
        public string QuoteNumber { get; set; }
        public QuoteStatus Status { get; set; }
        public QuoteLocations Location { get; set; }
        /// <summary>
        /// Its header XML goes into a QuoteHeader child element as escaped text; loading builds a
        /// new header only when that element exists, otherwise the current header stays.
        /// </summary>
        public clsQuoteHeader QuoteHeader { get; set; }
        public int QuoteDataVersion { get; set; }
        public string AdditionalFields { get; set; }
        public string IntegrationID { get; set; }
        public string PONumber { get; set; }
        public string TrackingNumber { get; set; }
        public string XMLAcknowledgement { get; set; }
        public string XMLCertificate { get; set; }
        /// <summary>
        /// Dates are written with XmlConvert in round-trip form (a UTC date keeps its trailing Z)
        /// and read back in the same mode.
        /// </summary>
        public DateTime CreationDate { get; set; }
        public DateTime DateRequested { get; set; }
        public DateTime ExpirationDate { get; set; }
        public DateTime OrderDate { get; set; }
        public DateTime FirstOrderDate { get; set; }
        public DateTime ShipDate { get; set; }
        public DateTime BookDate { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public DateTime EarliestLastRevisionDateFromServer { get; set; }
        /// <summary>
        /// Doubles and floats are written with the R format in invariant culture, so the text does
        /// not depend on the machine's decimal separator.
        /// </summary>
        public double TotalFreightCharges { get; set; }
        public double TotalSalesTax { get; set; }
        public QuoteErrors QuoteError { get; set; }
        public string QuoteErrorMessage { get; set; }
        public QuoteFlags QuoteFlag { get; set; }
        public string QuoteFlagMessage { get; set; }
        public bool WasBooked { get; set; }
        public int WasCertified { get; set; }
        public bool HasLinesThatHaveNotBeenOrdered { get; set; }
        public int ChangeOrderNumber { get; set; }
        public int RevisionNumber { get; set; }
        public QuoteVerificationStatuses QuoteVerificationStatus { get; set; }
        public Guid QuoteVerificationCompletedUserID { get; set; }
        public Guid QuoteVerificationStatusModifiedUserID { get; set; }

        /// <summary>The ten user-defined fields of the quote.</summary>
        public string[] ExtraFields { get; set; } = new string[10];

        /// <summary>How this quote came from its parent.</summary>
        public ChildQuoteTypes ChildType { get; set; }
        /// <summary>The quote's notes XML (notes/note1 .. note6).</summary>
        public string Notes { get; set; }
        public bool Rush { get; set; }
        public Guid ShippingBranchID { get; set; }

        /// <summary>The product groups the quote's client may order (the client's extra field 16).</summary>
        public List<string> BaseProductGroups { get; set; } = new List<string>();

        /// <summary>The product groups that every line of the quote allows, narrowed from BaseProductGroups.</summary>
        public List<string> AssociatedProductGroups { get; set; } = new List<string>();

        /// <summary>The quote's workflow, once one is started.</summary>
        public QuoteWFInfo QuoteWFInfo { get; set; }

        /// <summary>
        /// Get-only, so the list object is never replaced: LoadSerialization clears and refills it,
        /// and other members add, remove and reorder lines in it directly.
        /// </summary>
        public LineItemMasterList LineItemMasters { get; } = new LineItemMasterList();
        /// <summary>
        /// Only each attachment's ID and Name are serialized; loading rebuilds each one as a
        /// QuoteAttachmentBase with those two and QuoteID set to the loaded QuotationID.
        /// </summary>
        public QuoteAttachmentList QuoteAttachments { get; } = new QuoteAttachmentList();
        public QuoteRelationShipList ParentQuotes { get; set; } = new QuoteRelationShipList();
        public QuoteRelationShipList ChildQuotes { get; set; } = new QuoteRelationShipList();
        public CustomerPriceItemList CustomerPriceItems { get; set; } = new CustomerPriceItemList();

        /// <summary>Whether the lines were loaded with the quote.</summary>
        public bool LoadedLineItemMasters { get; private set; }

        /// <summary>
        /// Its setter is private, so this is the only outside way to change the flag; that also
        /// keeps it out of the serialization, which takes only public setters.
        /// </summary>
        public void SetLoadedLineItemMasters(bool loaded)
        {
            LoadedLineItemMasters = loaded;
        }

        public void AddLineItemMaster(clsLineItemMaster oIM)
        {
            LineItemMasters.Add(oIM);
        }

        public int LineItemMasterCount()
        {
            return LineItemMasters.Count;
        }

        /// <summary>The line with this ID, or null when the quote has none.</summary>
        public clsLineItemMaster GetLineItemMaster(Guid lineItemMasterID)
        {
            return LineItemMasters.GetLineItemMaster(lineItemMasterID);
        }

        /// <summary>The quote's lines, in order.</summary>
        public IEnumerator GetEnumerator()
        {
            return LineItemMasters.GetEnumerator();
        }

        /// <summary>&lt;Quotation ...&gt; with the quote's own values, its user and its extra fields (Field1..Field10) as attributes, its header and special header data (a &lt;SpecialHeaderData Name Value&gt; each), its contact and project owner, a &lt;LineItemMaster&gt; per line and an &lt;Attachment&gt; per attachment.</summary>
        public string GetSerialization()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement quote = doc.CreateElement("Quotation");
            doc.AppendChild(quote);
            // These four pass ValueProperties too, so the loop below writes them again with the
            // same value; setting them here puts them first, and LoadSerialization reads them
            // without checking that they exist.
            quote.SetAttribute("QuotationID", QuotationID.ToString());
            quote.SetAttribute("ClientID", ClientID.ToString());
            quote.SetAttribute("ProjectID", ProjectID.ToString());
            quote.SetAttribute("ProjectName", ProjectName);
            foreach (PropertyInfo field in ValueProperties())
            {
                object value = field.GetValue(this, null);
                // A null value, such as an unset string, writes no attribute, and loading then
                // leaves that property as it was on the receiving object.
                if (value != null)
                    quote.SetAttribute(field.Name, value is DateTime ? XmlConvert.ToString((DateTime)value, XmlDateTimeSerializationMode.RoundtripKind)
                        : value is double || value is float ? ((IFormattable)value).ToString("R", CultureInfo.InvariantCulture) : Convert.ToString(value, CultureInfo.InvariantCulture));
            }
            // Only PIT's two IDs are written; loading replaces PIT with a new tag holding just
            // these two.
            quote.SetAttribute("UserID", PIT.gUserID.ToString());
            quote.SetAttribute("MachineID", PIT.gMachineID.ToString());
            // Index 0 is written as Field1 and index 9 as Field10; null entries are skipped and
            // keep the receiver's value on load.
            for (int i = 0; i < ExtraFields.Length; i++)
                if (ExtraFields[i] != null)
                    quote.SetAttribute("Field" + (i + 1), ExtraFields[i]);
            if (QuoteHeader?.QuoteHeaderXML != null)
                quote.AppendChild(doc.CreateElement("QuoteHeader")).InnerText = QuoteHeader.QuoteHeaderXML;
            // One element per dictionary entry, so names are unique; loading clears the dictionary
            // and puts each entry back through SetSpecialHeaderData.
            foreach (KeyValuePair<string, string> data in specialHeaderData)
            {
                XmlElement element = (XmlElement)quote.AppendChild(doc.CreateElement("SpecialHeaderData"));
                element.SetAttribute("Name", data.Key);
                element.SetAttribute("Value", data.Value);
            }
            // The contact's own serialization is nested as escaped inner text, not as child
            // elements; ProjectOwner below is written the same way.
            if (clientinfo != null)
                quote.AppendChild(doc.CreateElement("ClientInfo")).InnerText = clientinfo.GetSerialization();
            if (ProjectOwner != null)
                quote.AppendChild(doc.CreateElement("ProjectOwner")).InnerText = ProjectOwner.GetSerialization();
            foreach (clsLineItemMaster master in LineItemMasters)
            {
                // Each line writes its own element into this document;
                // GetSerialization(List<Guid>, bool) later drops lines by reading these elements'
                // ID attribute.
                quote.AppendChild(master.Write(doc));
            }
            foreach (QuoteAttachmentBase attachment in QuoteAttachments)
            {
                XmlElement element = doc.CreateElement("Attachment");
                element.SetAttribute("ID", attachment.ID.ToString());
                element.SetAttribute("Name", attachment.Name);
                quote.AppendChild(element);
            }
            return doc.OuterXml;
        }

        /// <summary>The quote's own values (texts, numbers, dates, statuses, IDs) that its serialization carries as attributes.</summary>
        private static IEnumerable<PropertyInfo> ValueProperties()
        {
            // GetProperties without binding flags returns public static properties too, so
            // LineNumberSeed and GrossMarginRoundingPrecision pass this filter: they are written
            // as attributes, and loading sets those statics for every quote.
            foreach (PropertyInfo field in typeof(clsQuotation).GetProperties())
            {
                Type type = field.PropertyType;
                // The public setter test drops get-only and privately set properties such as
                // NextLineItemNumber and LoadedLineItemMasters; the type test drops nullables,
                // arrays, lists and classes, so EffectiveDate is not carried.
                if (field.GetSetMethod() != null && field.GetIndexParameters().Length == 0 && (type == typeof(string) || type.IsPrimitive
                    || type.IsEnum || type == typeof(Guid) || type == typeof(DateTime) || type == typeof(decimal)))
                    yield return field;
            }
        }

        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            XmlElement quote = doc.DocumentElement;
            // Required: a missing or malformed QuotationID or ClientID throws from the Guid
            // constructor, and a missing ProjectID throws from int.Parse.
            QuotationID = new Guid(quote.GetAttribute("QuotationID"));
            ClientID = new Guid(quote.GetAttribute("ClientID"));
            ProjectID = int.Parse(quote.GetAttribute("ProjectID"));
            ProjectName = quote.GetAttribute("ProjectName");
            // Only attributes that exist are applied, so a property absent from the XML keeps its
            // current value; other types go through Convert.ChangeType in invariant culture, e.g.
            // "True" to bool or "3" to byte.
            foreach (PropertyInfo field in ValueProperties())
                if (quote.HasAttribute(field.Name))
                {
                    Type type = field.PropertyType;
                    string text = quote.GetAttribute(field.Name);
                    field.SetValue(this, type == typeof(DateTime) ? XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind) : type == typeof(Guid) ? new Guid(text)
                        : type.IsEnum ? Enum.Parse(type, text) : Convert.ChangeType(text, type, CultureInfo.InvariantCulture), null);
                }
            // A present UserID needs a MachineID beside it, because both texts go to the Guid
            // constructor unchecked.
            if (quote.HasAttribute("UserID"))
                PIT = new PersonalInfoTag { gUserID = new Guid(quote.GetAttribute("UserID")), gMachineID = new Guid(quote.GetAttribute("MachineID")) };
            for (int i = 0; i < ExtraFields.Length; i++)
                if (quote.HasAttribute("Field" + (i + 1)))
                    ExtraFields[i] = quote.GetAttribute("Field" + (i + 1));
            // Lines, attachments and special header data are emptied first so the loaded ones
            // replace what the object held; the header and contacts are not reset. With
            // includeLineItemMasters false, SmartClone's copy thus ends with no lines.
            LineItemMasters.Clear();
            QuoteAttachments.Clear();
            specialHeaderData.Clear();
            // Each child is cast to XmlElement, which matches what GetSerialization writes; child
            // names other than the five handled here are ignored.
            foreach (XmlElement child in quote.ChildNodes)
            {
                if (child.Name == "LineItemMaster")
                {
                    clsLineItemMaster master = new clsLineItemMaster();
                    master.Read(child);
                    LineItemMasters.Add(master);
                }
                else if (child.Name == "QuoteHeader")
                {
                    QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = child.InnerText };
                }
                else if (child.Name == "ClientInfo" || child.Name == "ProjectOwner")
                {
                    ClientsStruct contact = new ClientsStruct();
                    contact.LoadSerialization(child.InnerText);
                    if (child.Name == "ClientInfo")
                        clientinfo = contact;
                    else
                        ProjectOwner = contact;
                }
                else if (child.Name == "SpecialHeaderData")
                {
                    SetSpecialHeaderData(child.GetAttribute("Name"), child.GetAttribute("Value"));
                }
                else if (child.Name == "Attachment")
                {
                    QuoteAttachments.Add(new QuoteAttachmentBase { ID = new Guid(child.GetAttribute("ID")), QuoteID = QuotationID, Name = child.GetAttribute("Name") });
                }
            }
        }

        public string ClientIntegrationID { get; set; }
        public string PayTermsCode { get; set; }
        public string DealerPONumber { get; set; }
        public string SalesRepCode { get; set; }
        /// <summary>The quote's contact.</summary>
        public ClientsStruct clientinfo { get; set; } = new ClientsStruct();
        public ClientsStruct ProjectOwner { get; set; } = new ClientsStruct();
        public int ClientTaxCodeID { get; set; }
        public QuoteTypes QuoteType { get; set; }
        public MarkupTypes MarkupType { get; set; }
        public double TwoStepMarginAmtPreference { get; set; }
        public double TwoStepMarginPctPreference { get; set; }
        public byte Custom1Tiny { get; set; }
        public byte Custom2Tiny { get; set; }
        public byte Custom3Tiny { get; set; }
        public byte Custom4Tiny { get; set; }
        public byte Custom5Tiny { get; set; }
        public byte Custom6Tiny { get; set; }
        /// <summary>
        /// Starts empty; CashDepositsTotal returns 0 if it is set to null. It is not serialized.
        /// </summary>
        public QuotePaymentList QuotePayments { get; set; } = new QuotePaymentList();
    }
}
