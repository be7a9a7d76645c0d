/*
 * Static helpers that read and edit a quotation's header XML, read line item extra fields, and
 * narrow a quote's product groups to choose its shipping branch. Each header edit parses the
 * stored XML string, changes one node and writes the whole document back to
 * QuoteHeader.QuoteHeaderXML, so every call starts from the latest saved text.
 * CalculateAssociatedProductGroups drives the product group path: it reads each line item master's
 * ProductGroup extra field through GetLineItemMasterExtraField, narrows the quote's list, then
 * passes the first remaining group to SetQuoteShippingBranchId.
 */
namespace PrineDex
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;
    using ZALDETIA.ApplicationObject;
    using TormeVex;
    using TormeVex.Quotation;

    public class AlvevioShared
    {
        /// <summary>
        /// Index of the client extra field that holds a comma-separated list of product groups,
        /// read by GetProductGroupsForClient.
        /// </summary>
        private const int PRODUCT_GROUP_FIELD = 16;
        public static Boolean HasDeferredScreen(clsLineItem lineItem)
        {
            Boolean ReturnBool = false;

            // Extra field 10 of the line item is compared with the code DS; any other value,
            // including an empty one, gives false.
            string ProductGroup = lineItem.ExtraFields[10].ToString();
            if (!String.IsNullOrEmpty(ProductGroup) && ProductGroup == "DS")
            {
                {
                    ReturnBool = true;
                }
            }
            return ReturnBool;
        }

        /// <summary>
        /// fieldName is appended to the QuoteHeader path, so it may name a nested element. An
        /// existing Value attribute is overwritten and a missing one is created; an empty header
        /// string or an absent element leaves the quote untouched.
        /// </summary>
        public static void UpdateQuoteHeaderFieldValue(clsQuotation oQuote, String fieldName, String newValue)
        {
            XmlDocument doc = new XmlDocument();
            if (!string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
            {
                doc.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
                XmlNode thisNode = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/" + fieldName);
                if (thisNode != null)
                {
                    if (thisNode.Attributes.GetNamedItem("Value") != null)
                    {
                        thisNode.Attributes.GetNamedItem("Value").Value = newValue;
                    }
                    else
                    {
                        XmlAttribute newAtt = doc.CreateAttribute("Value");
                        newAtt.Value = newValue;
                        thisNode.Attributes.Append(newAtt);
                    }

                    // The document is serialized back only after a change, replacing the whole
                    // header string.
                    oQuote.QuoteHeader.QuoteHeaderXML = doc.OuterXml;
                }
            }
        }

        /// <summary>
        /// Returns the named attribute of the node at fieldLocation, or the node's inner text when
        /// namedAttribute is empty; an empty XML string, a missing node or a missing attribute all
        /// give an empty string.
        /// </summary>
        public static String GetXMLFieldValue(String XML, String fieldLocation, String namedAttribute)
        {
            XmlDocument doc = new XmlDocument();
            if (!string.IsNullOrEmpty(XML))
            {
                doc.LoadXml(XML);
                XmlNode thisNode = doc.SelectSingleNode(fieldLocation);
                if (thisNode != null)
                {
                    if (!string.IsNullOrEmpty(namedAttribute))
                    {
                        if (thisNode.Attributes.GetNamedItem(namedAttribute) != null)
                        {
                            return thisNode.Attributes.GetNamedItem(namedAttribute).Value;
                        }
                    }
                    else
                    {
                        return thisNode.InnerText;
                    }
                }
            }
            return String.Empty;
        }

        public static String GetCustomQuoteHeaderFieldValue(String quoteHeaderXML, string fieldName)
        {
            // Custom header fields keep their value as element text, so no attribute name is
            // passed.
            return GetXMLFieldValue(quoteHeaderXML, "QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/" + fieldName, String.Empty);
        }

        public static String GetShippingAddressQuoteHeaderFieldValue(String quoteHeaderXML, string fieldName)
        {
            // Shipping address fields keep their value in a Value attribute rather than in element
            // text.
            return GetXMLFieldValue(quoteHeaderXML, "QuoteHeaderXML/Shipping/ShippingAddress/" + fieldName, "Value");
        }

        public static void UpdateCustomQuoteHeaderFieldValue(clsQuotation oQuote, String fieldName, String newValue)
        {
            XmlDocument doc = new XmlDocument();
            if (!string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
            {
                doc.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
                XmlNode thisNode = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/" + fieldName);
                if (thisNode != null)
                {
                    // Custom fields are written as element text, and a missing element is not
                    // created, so an unknown fieldName changes nothing.
                    thisNode.InnerText = newValue;
                    oQuote.QuoteHeader.QuoteHeaderXML = doc.InnerXml;
                }
            }
        }

        public static List<string> GetProductGroupsForClient(Guid clientID, clsApplicationObject appObject)
        {
            List<string> ReturnBrandsList = new List<string>();
            string brandsAssigned = appObject.DataAccess.GetClientExtraField(clientID, PRODUCT_GROUP_FIELD);
            if (!string.IsNullOrEmpty(brandsAssigned))
            {
                // For a stored value "A,,B " the empty piece is skipped and the result is [A, B].
                string[] brands = brandsAssigned.Split(',');
                foreach (string brand in brands)
                {
                    if (!string.IsNullOrEmpty(brand))
                    {
                        ReturnBrandsList.Add(brand.Trim());
                    }
                }
            }
            return ReturnBrandsList;
        }

        public static Boolean CalculateAssociatedProductGroups(clsQuotation quote, clsApplicationObject appObject)
        {
            Boolean ShippingBranchIDWasChanged = false;

            // The list starts as a copy of BaseProductGroups, so narrowing it never alters the
            // base list.
            quote.AssociatedProductGroups = new List<string>(quote.BaseProductGroups);
            if (quote.LineItemMasters.Count > 0)
            {
                foreach (clsLineItemMaster lim in quote.LineItemMasters)
                {
                    // Deleted masters and masters whose lines are all canceled do not restrict the
                    // groups.
                    if (!lim.Deleted && !lim.AllLinesCanceled)
                    {
                        string productGroup = GetLineItemMasterExtraField(lim, "ProductGroup");
                        if (!String.IsNullOrEmpty(productGroup))
                        {
                            List<string> ProductGroups = productGroup.Split(',').Select(g => g.Trim()).ToList();
                            // A master's ProductGroup list is applied without the emptiness check
                            // below, so a single master can leave the quote with no groups at all.
                            // Names are trimmed after the split, so "A, B" yields "B".
                            quote.AssociatedProductGroups = quote.AssociatedProductGroups.Intersect(ProductGroups).ToList();
                        }
                        // Example: with groups [B, C] and a master allowing [C, D], the quote
                        // keeps [C]; a master allowing only [D] would leave nothing, so the quote
                        // keeps [B, C] and that master is canceled instead.
                        if (lim.AssociatedProductGroups.Count > 0)
                        {
                            // Check to make sure that there will be at least one product group available after intersection
                            if (quote.AssociatedProductGroups.Intersect(lim.AssociatedProductGroups).ToList().Count > 0)
                            {
                                quote.AssociatedProductGroups = quote.AssociatedProductGroups.Intersect(lim.AssociatedProductGroups).ToList();
                            }
                            else
                            {
                                // Intersect will remove all product groups so order cannot be sold. Cancel the LIM
                                lim.StopType = TormeVex.StopTypeEnum.LineCanceled;
                            }
                        }
                    }
                }
            }
            // Intersect keeps the order of the quote's list, so index 0 is the earliest base group
            // that survived; with no groups left the shipping branch is not touched and false is
            // returned.
            if (quote.AssociatedProductGroups.Count > 0)
            {
                ShippingBranchIDWasChanged = SetQuoteShippingBranchId(quote.AssociatedProductGroups[0], quote, false, appObject);
            }
            return ShippingBranchIDWasChanged;
        }

        public static Boolean SetQuoteShippingBranchId(string productGroupName, clsQuotation quote, bool ignoreSecurity, clsApplicationObject appObject)
        {
            Boolean ShippingBranchIDWasChanged = false;
            // Users who pass the OverrideShippingBranchBrandLock check keep their current branch
            // unless ignoreSecurity is true; CalculateAssociatedProductGroups passes false, so the
            // check applies there.
            if (!ignoreSecurity && appObject.User.ValidateSecurity("OverrideShippingBranchBrandLock"))
            {
                return ShippingBranchIDWasChanged;
            }
            List<Guid> shippingBranches = appObject.DataAccess.GetShippingBranchIdsForProductGroup(productGroupName);
            if (shippingBranches.Count > 0)
            {
                // The comparison runs before the assignment so the return value reports whether
                // the branch really changed; only the first branch found for the group is used.
                ShippingBranchIDWasChanged = quote.ShippingBranchID != shippingBranches[0];
                quote.ShippingBranchID = shippingBranches[0];
            }
            return ShippingBranchIDWasChanged;
        }

        public static string GetLineItemMasterExtraField(clsLineItemMaster lim, string key)
        {
            // Returns the trimmed value from the first line item whose extra fields hold the key,
            // or an empty string when none does.
            string ExtraFieldValue = string.Empty;
            foreach (clsLineItem li in lim.LineItems)
            {
                if (li.ExtraDataClass.ExtraFields[key] != null)
                {
                    ExtraFieldValue = li.ExtraDataClass.ExtraFields[key].Value.ToString().Trim();
                    break; // We have our extra field value so exit loop
                }
            }
            return ExtraFieldValue;
        }
    }
}
