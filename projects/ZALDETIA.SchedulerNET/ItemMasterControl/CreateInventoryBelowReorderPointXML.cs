/*
 * Builds an XML summary of inventory items measured against their reorder points and saves it as a
 * uniquely named file. CreateReportXml passes every filter value and the item list to
 * GenerateReportXml, which writes them through an XmlWriter into an in-memory StringBuilder and
 * returns the text. CreateReportXml then writes that text to a GUID-named .xml file under the
 * given folder and returns the full path. The document has an MRPReport root holding a
 * SearchCriteria block that echoes the passed filter values and an Items block with one Item per
 * list entry, filled from the item's properties and from an expiration-date lookup keyed by item
 * ID. When the list is empty, the root is written with no children.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.IO;
using System.Xml;
using ZALDETIA.InventoryManager;
using TormeVex;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Creates the XML report that shows items below their re-order point.
    /// </summary>
    public class CreateInventoryBelowReorderPointXML
    {
        /// <summary>
        /// Creates the XML report and writes it to a new file in the given folder.
        /// </summary>
        /// <returns>The full path of the written file.</returns>
        public static string CreateReportXml(string groupName, string Category, string ProductCode, string vendorName, string planner, string Class,string Type, InventoryMethods stockType, ushort percentTolerance, bool ShowBelowReorderPoint, bool ShowOrderSoon, string OrderSoonDays, BranchList branches, InventoryRequestTrigger? inventoryRequestTrigger, string description, List<InventoryItem> result, string path, Dictionary<int, DateTime> forecastedExpirationDates)
        {
            // Declared outside the timed block so the generated text is still in scope for the
            // file write that follows.
            string xml = string.Empty;
            // The timed scope covers only XML generation; creating and writing the file happen
            // after the timer is disposed.
            using (new View.ViewPerformanceTimer("CreateReportXml", "Finished creating report XML for item master reorder summary"))
            {
                xml = GenerateReportXml(groupName, Category, ProductCode, vendorName, planner,Class,Type,
                    stockType, percentTolerance, ShowBelowReorderPoint, ShowOrderSoon, OrderSoonDays, branches, inventoryRequestTrigger, description, result, forecastedExpirationDates);
            }
            // A fresh GUID keeps each call from landing on an earlier report's file. For example,
            // a folder of C:\Reports becomes C:\Reports\<guid>.xml, with the separator always
            // added here.
            string filename = Guid.NewGuid().ToString();
            path = path + @"\" + filename + ".xml";

            // The false argument means an existing file at this path would be overwritten rather
            // than appended to. Because the name is new, a new file is normally created.
            using (StreamWriter sw = new StreamWriter(path, false))
            {
                sw.Write(xml);
            }

            // The caller gets the composed full path, not the folder it passed in.
            return path;
        }

        /// <summary>
        /// This method generates the xml reports using XmlWriter object.
        /// </summary>
        /// <returns>The report XML.</returns>
        private static string GenerateReportXml(string groupName, string Category, string ProductCode, string vendorName, string planner,string Class, string Type, 
            InventoryMethods stockType, ushort percentTolerance, bool ShowBelowReorderPoint, bool ShowOrderSoon, string OrderSoonDays, BranchList branches, InventoryRequestTrigger? inventoryRequestTrigger, string description, List<InventoryItem> result, Dictionary<int, DateTime> forecastedExpirationDates)
        {
            StringBuilder outputString = new StringBuilder();
            // Output goes to the StringBuilder, not to a stream, so the whole report is held in
            // memory until it is returned. Formatting options such as indentation come from the
            // shared settings helper.
            XmlWriter writer = XmlWriter.Create(outputString, XmlSettingHelper.GetSettings());

            //Root Element
            writer.WriteStartElement("MRPReport");

            // Search criteria and items are written only when there is at least one item.
            // Otherwise the root is opened and then closed further down with no content.
            if (result.Count > 0)
            {

                //Search Criteria Element
                writer.WriteStartElement("SearchCriteria");
                string branchesString = string.Empty;
                // Joining an empty list would also give an empty string, so this check only skips
                // the Join call. Branches named North and South produce "North,South".
                if (branches.Count > 0)
                {
                    branchesString = string.Join(",", branches.Select(x => x.BranchName));
                }
                // Both this element and the next one carry the same joined branch string.
                writer.WriteStartElement("LocatonName");
                writer.WriteString(branchesString);
                writer.WriteEndElement();

                writer.WriteStartElement("LocationName");
                writer.WriteString(branchesString);
                writer.WriteEndElement();

                writer.WriteStartElement("GroupID");
                // Empty or null group names leave an empty GroupID element, so the element is
                // always present for consumers. The following filters compare only against
                // string.Empty.
                if (!String.IsNullOrEmpty(groupName))
                {
                    writer.WriteString(groupName);
                }
                writer.WriteEndElement();

                writer.WriteStartElement("Category");
                if (Category != string.Empty)
                {
                    writer.WriteString(Category);
                }
                writer.WriteEndElement();

                writer.WriteStartElement("ProductCode");
                if (ProductCode != string.Empty)
                {
                    writer.WriteString(ProductCode);
                }
                writer.WriteEndElement();

                writer.WriteStartElement("VendorName");
                if (vendorName != string.Empty)
                {
                    writer.WriteString(vendorName);
                }
                writer.WriteEndElement();

                writer.WriteStartElement("Planner");
                if (planner != string.Empty)
                {
                    writer.WriteString(planner);
                }
                writer.WriteEndElement();
                writer.WriteStartElement("Class");
                if (Class != string.Empty)
                {
                    writer.WriteString(Class);
                }
                writer.WriteEndElement();


                // Unlike the filters above, Type is written without any emptiness check.
                writer.WriteStartElement("Type");
                writer.WriteString(Type);
                writer.WriteEndElement();



                // The stock type is written by its ToString form.
                writer.WriteStartElement("StockType");
                writer.WriteString(stockType.ToString());
                writer.WriteEndElement();

                // Numbers and booleans are written by ToString. PercentTolerance is a ushort, so
                // it is always a whole number from 0 to 65535, and the booleans appear as True or
                // False.
                writer.WriteStartElement("PercentTolerance");
                writer.WriteString(percentTolerance.ToString());
                writer.WriteEndElement();

                writer.WriteStartElement("FilterBelowReorderPoint");
                writer.WriteString(ShowBelowReorderPoint.ToString());
                writer.WriteEndElement();

                writer.WriteStartElement("FilterOrderSoon");
                writer.WriteString(ShowOrderSoon.ToString());
                writer.WriteEndElement();

                // OrderSoonDays arrives as a string and is written as given.
                writer.WriteStartElement("FilterOrderSoonDays");
                writer.WriteString(OrderSoonDays.ToString());
                writer.WriteEndElement();

                // WriteElementString opens and closes the Description element in one call, in
                // contrast to the start/write/end triplets used for the other elements.
                writer.WriteElementString("Description", description);

                writer.WriteStartElement("KanBanType");
                // A null trigger is reported as "All". Any set value is written by its string
                // conversion.
                if (inventoryRequestTrigger == null)
                {
                    writer.WriteString("All");
                }
                else
                {
                    writer.WriteString(Convert.ToString(inventoryRequestTrigger.Value));
                }
                writer.WriteEndElement();

                // Closes SearchCriteria, which must happen before Items is opened so that the two
                // are siblings under the root.
                writer.WriteEndElement();

                //Items Element
                writer.WriteStartElement("Items");

                // Items are written in list order, and each becomes one Item element with the same
                // fixed sequence of child elements.
                foreach (InventoryItem item in result)
                {
                    //Item Element
                    writer.WriteStartElement("Item");

                    // Group, PartNumber and Description follow the same pattern as the filters:
                    // the text is skipped only when it equals string.Empty, and the element is
                    // still emitted.
                    writer.WriteStartElement("Group");
                    if (item.GroupName != string.Empty)
                    {
                        writer.WriteString(item.GroupName);
                    }
                    writer.WriteEndElement();

                    writer.WriteStartElement("PartNumber");
                    if (item.Code != string.Empty)
                    {
                        writer.WriteString(item.Code);
                    }
                    writer.WriteEndElement();

                    writer.WriteStartElement("Description");
                    if (item.Description != string.Empty)
                    {
                        writer.WriteString(item.Description);
                    }
                    writer.WriteEndElement();

                    // Numeric quantities are written with the parameterless ToString, so their
                    // formatting follows the current culture.
                    writer.WriteStartElement("AvailableQuantity");
                    writer.WriteString(item.AvailableQuantity.ToString());
                    writer.WriteEndElement();


                    writer.WriteStartElement("OnHandQuantity");
                    writer.WriteString(item.OnHandQuantity.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("CommittedQuantity");
                    writer.WriteString(item.CommittedQuantity.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("WIPQuantity");
                    writer.WriteString(item.WIPQuantity.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("OrderedQuantity");
                    writer.WriteString(item.OrderedQuantity.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("ReorderPoint");
                    writer.WriteString(item.ReorderPoint.ToString());
                    writer.WriteEndElement();

                    // FixedReorderPoint is always written as an empty element, with no value taken
                    // from the item.
                    writer.WriteStartElement("FixedReorderPoint");
                    writer.WriteEndElement();

                    writer.WriteStartElement("LeadTime");
                    writer.WriteString(item.PurchaseLeadTime.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("UnitOfStock");
                    writer.WriteString(item.UnitOfStock.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("WasteFactor");
                    writer.WriteString(item.WasteFactor.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("Weight");
                    writer.WriteString(item.Weight.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("ExtraField1");
                    writer.WriteString(item.ExtraField1.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("ExtraField2");
                    writer.WriteString(item.ExtraField2.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("Planner");
                    writer.WriteString(item.Planner.ToString());
                    writer.WriteEndElement();

                    // This value is read from the item; it is not computed here from ReorderPoint
                    // and the other quantities.
                    writer.WriteStartElement("QtyBelowReorderPoint");
                    writer.WriteString(item.QtyBelowReorderPoint.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("UnitOfResell");
                    writer.WriteString(item.UnitOfResell.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("RUOMConversionFactor");
                    writer.WriteString(item.RUOMConversionFactor.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("UnitOfPurchase");
                    writer.WriteString(item.UnitOfPurchase.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("PUOMConversionFactor");
                    writer.WriteString(item.PUOMConversionFactor.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("Length");
                    writer.WriteString(item.Length.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("Volume");
                    writer.WriteString(item.Volume.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("Class");
                    writer.WriteString(item.Class.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("Taxable");
                    writer.WriteString(item.Taxable.ToString());
                    writer.WriteEndElement();
                    writer.WriteStartElement("UsagePerWeek");
                    writer.WriteString(item.UsagePerWeek.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("ForecastedExpirationDate");
                    DateTime forecastedExpiredDate = DateTime.MinValue;
                    // When the item ID is not a key, TryGetValue sets the out value to
                    // default(DateTime), which equals DateTime.MinValue. The check below therefore
                    // treats "not found" and "stored as MinValue" the same way, and both produce
                    // an empty element.
                    forecastedExpirationDates.TryGetValue(item.ItemID, out forecastedExpiredDate);
                    // Found dates are written with ToShortDateString, which uses the current
                    // culture's short date pattern and drops the time of day.
                    if (forecastedExpiredDate != DateTime.MinValue)
                        writer.WriteString(forecastedExpiredDate.ToShortDateString());
                    else
                        writer.WriteString(string.Empty);
                    writer.WriteEndElement();

                    writer.WriteStartElement("SuggestedOrderDate");
                    // DateTime.MinValue marks the absence of a suggested order date and produces
                    // an empty element, matching the handling of the expiration date above.
                    if (item.SuggestedOrderDate != DateTime.MinValue)
                        writer.WriteString(item.SuggestedOrderDate.ToShortDateString());
                    else
                        writer.WriteString("");
                    writer.WriteEndElement();

                    // Closes this Item, so the next iteration opens a sibling rather than a nested
                    // element.
                    writer.WriteEndElement();
                }

                // Closes Items, leaving only the root open.
                writer.WriteEndElement();
            }
            //The root element is closed outside the above if condition so the output is always well-formed.

            writer.WriteEndElement();

            // Flushing pushes any buffered output into the StringBuilder. Reading the builder
            // before this step could return incomplete XML.
            writer.Flush();
            writer.Close();


            // Returns the full report text, which the public method writes to disk.
            return outputString.ToString();
        }

    }
}
