/*
 * Builds XML data sources for purchase order reports, writes them to disk and returns the path of
 * the written file. The public CreateReportXml overloads choose the folder and file name, wrap one
 * or more per-order fragments in a PurchaseOrderXMLs root, and write the text with a StreamWriter.
 * GenerateReportXml produces each fragment. It reads branch and vendor rows through
 * BaseDataAccess, recalculates shipment discounts and landed costs when those features are on, and
 * writes order, line item, lot and cost data. When a view ID is given, it loads view items for the
 * order's parts so each Item element can carry that view's XML. GenerateReportXmlForReceivedPart
 * writes a flatter per-part list for closed groups, using the same line-number scheme.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.Purchasing;
using System.Xml;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{

    /// <summary>
    /// This class creates the data source that we pass to an arctive report
    /// </summary>
    public class CreatePurchaseOrderXML
    {
        /// <summary>
        /// Pass the list of purchase orders to create the puchase orders xml for the report
        /// </summary>
        /// <param name="POList">List of purchase orders we are going to print</param>
        /// <param name="oDA">The data access</param>
        public static string CreateReportXml(List<PurchaseOrder> POList, BaseDataAccess oDA, string Path, int ReportViewId, IActiveReport report)
        {
            // The fragments are joined as plain strings. Each order's PurchaseOrderXML element is
            // pasted between the root tags exactly as GenerateReportXml returned it, including
            // anything the shared writer settings put at the start of a fragment.
            string poXml = string.Empty;
            poXml += "<PurchaseOrderXMLs>";
            // oRpt stays null for any report that is not a SchedulerActiveReport, and a null oRpt
            // always leads to the GUID-named file in Path below.
            SchedulerActiveReport oRpt = null;
            if (report is SchedulerActiveReport)
            {
                oRpt = ((SchedulerActiveReport)report);
            }
            // Orders are processed in list order, so the report sees them in the same sequence as
            // POList. An empty list still produces and writes an empty root element. Both branches
            // inside the loop make the same call, so the data-source-only setting only affects the
            // file location chosen afterwards.
            for (int i = 0; i < POList.Count; i++)
            {
                PurchaseOrder po = POList[i];
                if (oRpt != null && oRpt.GenerateDataSourceOnly && !string.IsNullOrEmpty(oDA.SchedulerConfiguration.ReportDataSourcePath))
                {
                    poXml += GenerateReportXml(po, oDA, ReportViewId);
                }
                else {
                    poXml += GenerateReportXml(po, oDA, ReportViewId);
                }
            }
            poXml += "</PurchaseOrderXMLs>";
            string file = string.Empty;
            // The data-source-only branch is taken only when ReportDataSourcePath is set, so the
            // file name below is combined with that configured folder rather than with Path.
            if (oRpt != null && oRpt.GenerateDataSourceOnly && !string.IsNullOrEmpty(oDA.SchedulerConfiguration.ReportDataSourcePath))
            {
                // hh is the 12-hour clock and tt the AM/PM marker. A report named POReport written
                // at 2:05:09 in the afternoon gets a name ending in _02-05-09-PM.xml. Two writes
                // of the same report within one second get the same name, and the later one
                // overwrites the earlier.
                string fileName = string.Format("{0}_{1}.xml", oRpt.Name, DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss-tt"));
                // In this overload the configured folder and the report name are used as given;
                // the single-order overload below first passes both through ReportingHelper.
                file = System.IO.Path.Combine(oDA.SchedulerConfiguration.ReportDataSourcePath, fileName);
            }
            else {
                // create Report XML 
                string poFilename = Guid.NewGuid().ToString() + ".xml";
                // A fresh GUID name on every call keeps repeated or concurrent runs from writing
                // to the same file in the caller's folder.
                file = System.IO.Path.Combine(Path, poFilename);
            }
            
            // Passing false for append truncates any existing file of that name, and the text is
            // written with StreamWriter's default UTF-8 encoding.
            StreamWriter streamWriter = new StreamWriter(file, false);
            streamWriter.Write(poXml);
            streamWriter.Flush();
            streamWriter.Close();
            // The caller receives the full path, not the XML text; nothing in this class deletes
            // the file afterwards.
            return file;
        }

        /// <summary>
        /// Pass the purchase order to create the puchase orders xml for the report
        /// </summary>
        /// <param name="po">The purchase oder we are going to print</param>
        /// <param name="oDA">The data access</param>
        /// <remarks>This is called by the CreateReportXml when we are passed in a list of purchase orders. This is also called from Grid Views on the PO Post</remarks>
        public static string CreateReportXml(PurchaseOrder po, BaseDataAccess oDA, string Path, IActiveReport report)
        {
            // Passing 0 as the view ID makes GenerateReportXml skip all view lookups, so the items
            // carry no view-specific XML.
            return CreateReportXml(po, oDA, Path, 0, report);
        }

        /// <summary>
        /// Pass the purchase order to create the puchase orders xml for the report
        /// </summary>
        /// <param name="po">The purchase oder we are going to print</param>
        /// <param name="oDA">The data access</param>
        /// <remarks>This is called by the CreateReportXml when we are passed in a list of purchase orders. This is also called from Grid Views on the PO Post</remarks>
        public static string CreateReportXml(PurchaseOrder po, BaseDataAccess oDA, string Path, int ViewID, IActiveReport report)
        {
            string xml = string.Empty;
            String file = string.Empty;
            // The timer's using scope covers both the XML generation and the file write, and it is
            // disposed even if either one throws.
            using (new ViewPerformanceTimer("CreateReportXml", "Finished creating purchase order XML"))
            {
                SchedulerActiveReport oRpt = null;
                if ((report) is SchedulerActiveReport)
                {
                    oRpt = ((SchedulerActiveReport)report);
                }
                // This is the same three-part test as in the list overload: a
                // SchedulerActiveReport flagged to generate only a data source, plus a non-empty
                // configured folder. If any part fails, the code falls through to a GUID file in
                // Path.
                if (oRpt != null && oRpt.GenerateDataSourceOnly && !string.IsNullOrEmpty(oDA.SchedulerConfiguration.ReportDataSourcePath))
                {
                    // The single fragment is wrapped in the same PurchaseOrderXMLs root as in the
                    // list overload, so a report reads one order or many through the same
                    // structure.
                    xml = "<PurchaseOrderXMLs>" + GenerateReportXml(po, oDA, ViewID) + "</PurchaseOrderXMLs>";
                    string fileName = string.Format("{0}_{1}.xml", oRpt.Name, DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss-tt"));
                    // The configured folder and the generated name each pass through
                    // ReportingHelper before they are combined, so any characters the helper
                    // removes from a report name never reach Path.Combine.
                    file = System.IO.Path.Combine(ReportingHelper.RemoveInvalidPathChars(oDA.SchedulerConfiguration.ReportDataSourcePath), ReportingHelper.RemoveInvalidFileNameChars(fileName));
                }
                else
                {
                    xml = "<PurchaseOrderXMLs>" + GenerateReportXml(po, oDA, ViewID) + "</PurchaseOrderXMLs>";
                    // create Report XML 
                    string poFilename = Guid.NewGuid().ToString() + ".xml";
                    // Only the caller's folder is cleaned here, because the GUID-based name
                    // contains only hex digits, hyphens and the .xml extension.
                    file = System.IO.Path.Combine(ReportingHelper.RemoveInvalidPathChars(Path), poFilename);
                }
                // This overwrites any file with the same name. The writer is closed inside the
                // timer scope, before the path is returned.
                StreamWriter streamWriter = new StreamWriter(file, false);
                streamWriter.Write(xml);
                streamWriter.Flush();
                streamWriter.Close();
            }
            return file;

        }



        /// <summary>
        /// This clears the filters on the intended view
        /// </summary>
        /// <param name="oView"></param>
        /// <remarks></remarks>
        private static void ClearFilter(IView oView)
        {
            // Every field of the view loses its filters, and the view object passed in is changed
            // in place. GenerateReportXml calls this before cloning, so the clone starts without
            // filters too.
            for (int i = 0; i < oView.Fields.Count; i++)
            {
                oView.Fields[i].Filters.Clear();
            }
        }

        /// <summary>
        /// This is used to simply work with the Purchase Order when only the PO is known and not the view
        /// </summary>
        /// <param name="po"></param>
        /// <param name="oDA"></param>
        /// <param name="ViewID"></param>
        /// <returns></returns>
        private static string GenerateReportXml(PurchaseOrder po, BaseDataAccess oDA, int ViewID)
        {
            // The timer scope wraps the whole fragment build. Its message includes the requested
            // view ID, which is 0 when no view was asked for.
            using (new ViewPerformanceTimer("GenerateReportXML", "Generated the Purchase Order XML for a report using ViewID " + ViewID.ToString()))
            {
                // Starts true and is switched off for good by the first parts group whose
                // PartOrder is 0; the LineNumber logic in the item loop depends on it.
                bool orderByOriginalOrder = true;
                StringBuilder xmlReport = new StringBuilder(); //create an empty string for the XML;
                // The writer targets the StringBuilder, so nothing reaches disk in this method.
                // The settings come from XmlSettingHelper and apply to every element written
                // below.
                XmlWriter xmlWriter = XmlWriter.Create(xmlReport, TormeVex.XmlSettingHelper.GetSettings());
                xmlWriter.WriteStartElement("PurchaseOrderXML");
                //Output branch information
                xmlWriter.WriteStartElement("Branch");
                // The branch is looked up by the order's shipping address ID. When no row comes
                // back, the Branch element is still written but left empty, so the report can
                // always find the element.
                DataTable dataTable = oDA.GetBranch(po.ShippingAddressID);
                if (dataTable.Rows.Count > 0)
                {
                    DataRow row = dataTable.Rows[0];
                    xmlWriter.WriteStartElement("Name");
                    // Name is written without a DBNull check. Convert.ToString turns DBNull into
                    // an empty string, so a null name gives an empty element rather than an error.
                    xmlWriter.WriteString(Convert.ToString(row["Name"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Address1");
                    // Each nullable column gets its start and end tags in every case, so a DBNull
                    // value leaves an empty element such as Address1 instead of leaving it out.
                    if (row["Address1"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["Address1"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Address2");
                    if (row["Address2"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["Address2"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("City");
                    if (row["City"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["City"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("State");
                    if (row["State"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["State"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Zip");
                    if (row["Zip"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["Zip"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("CountryID");
                    if (row["CountryID"] != DBNull.Value)
                    {
                        // The unboxing cast only works if the column holds exactly an int. A value
                        // stored as any other numeric type throws InvalidCastException here rather
                        // than being converted.
                        xmlWriter.WriteString(((int)row["CountryID"]).ToString());
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Phone");
                    if (row["Phone"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["Phone"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Fax");
                    if (row["Fax"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["Fax"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Email");
                    if (row["Email"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["Email"]));
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("IsActive");
                    if (row["IsActive"] != DBNull.Value)
                    {
                        // IsActive may arrive as an int or as another type, such as a bit column
                        // read as bool. The fallback converts that value, so true becomes 1 and
                        // false becomes 0.
                        if (row["IsActive"].GetType() == typeof(int))
                        {
                            xmlWriter.WriteString(((int)row["IsActive"]).ToString());
                        }
                        else {
                            xmlWriter.WriteString((Convert.ToInt32(row["IsActive"])).ToString());
                        }
                    }
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();
                //Output vendor information
                xmlWriter.WriteStartElement("Vendor");
                // The vendor row comes from the order's VendorID. As with the branch, an empty
                // result leaves only an empty Vendor element.
                dataTable = oDA.GetVendor(po.VendorID);
                if (dataTable.Rows.Count > 0)
                {
                    DataRow row = dataTable.Rows[0];
                    xmlWriter.WriteStartElement("ID");
                    // Unlike the branch block, most vendor columns are read without a DBNull check
                    // and rely on the conversion giving an empty string. Every column named here
                    // must exist in the returned table, or the row indexer throws.
                    xmlWriter.WriteString(row["VendorID"].ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Name");
                    xmlWriter.WriteString(Convert.ToString(row["Name"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("ContactName");
                    if (row["ContactName"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(Convert.ToString(row["ContactName"]));
                    }

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Address1");
                    xmlWriter.WriteString(Convert.ToString(row["Address1"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Address2");
                    xmlWriter.WriteString(Convert.ToString(row["Address2"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("City");
                    xmlWriter.WriteString(Convert.ToString(row["City"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("State");
                    xmlWriter.WriteString(Convert.ToString(row["State"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Zip");
                    xmlWriter.WriteString(Convert.ToString(row["Zip"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Country");
                    xmlWriter.WriteString(Convert.ToString(row["Country"]));

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Phone");
                    xmlWriter.WriteString(Convert.ToString(row["Phone"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Fax");
                    xmlWriter.WriteString(Convert.ToString(row["Fax"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VendorNumber");
                    // VendorNumber is the only column whose presence is checked first, so its
                    // element is written empty when the data access layer returns a table without
                    // that column.
                    if (row.Table.Columns.Contains("VendorNumber"))
                    {
                        if (row["VendorNumber"] != DBNull.Value)
                        {
                            xmlWriter.WriteString(Convert.ToString(row["VendorNumber"]));
                        }
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Email");
                    xmlWriter.WriteString(Convert.ToString(row["Email"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VendorTerms");
                    // A DataRow indexer returns DBNull.Value rather than null for a missing value.
                    // Each of these child elements is therefore written whenever the column
                    // exists, and is left empty when its value is DBNull.
                    if (row["VendorTermsCode"] != null)
                    {
                        xmlWriter.WriteStartElement("VendorTermsCode");
                        xmlWriter.WriteString(Convert.ToString(row["VendorTermsCode"]));
                        xmlWriter.WriteEndElement();
                    }
                    if (row["Terms"] != null)
                    {
                        xmlWriter.WriteStartElement("Terms");
                        xmlWriter.WriteString(Convert.ToString(row["Terms"]));
                        xmlWriter.WriteEndElement();
                    }
                    if (row["Abbrev"] != null)
                    {
                        xmlWriter.WriteStartElement("Abbrev");
                        xmlWriter.WriteString(Convert.ToString(row["Abbrev"]));
                        xmlWriter.WriteEndElement();
                    }
                    if (row["DiscountPct"] != null)
                    {
                        xmlWriter.WriteStartElement("DiscountPct");
                        xmlWriter.WriteString(Convert.ToString(row["DiscountPct"]));
                        xmlWriter.WriteEndElement();
                    }
                    if (row["DiscountDay"] != null)
                    {
                        xmlWriter.WriteStartElement("DiscountDay");
                        xmlWriter.WriteString(Convert.ToString(row["DiscountDay"]));
                        xmlWriter.WriteEndElement();
                    }
                    if (row["InvoiceDay"] != null)
                    {
                        xmlWriter.WriteStartElement("InvoiceDay");
                        xmlWriter.WriteString(Convert.ToString(row["InvoiceDay"]));
                        xmlWriter.WriteEndElement();
                    }
                    if (row["Notes"] != null)
                    {
                        xmlWriter.WriteStartElement("Notes");
                        xmlWriter.WriteString(Convert.ToString(row["Notes"]));
                        xmlWriter.WriteEndElement();
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APName");
                    xmlWriter.WriteString(Convert.ToString(row["APName"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APContactName");
                    xmlWriter.WriteString(Convert.ToString(row["APContactName"]));

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APAddress1");
                    xmlWriter.WriteString(Convert.ToString(row["APAddress1"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APAddress2");
                    xmlWriter.WriteString(Convert.ToString(row["APAddress2"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APCity");
                    xmlWriter.WriteString(Convert.ToString(row["APCity"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APState");
                    xmlWriter.WriteString(Convert.ToString(row["APState"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APZip");
                    xmlWriter.WriteString(Convert.ToString(row["APZip"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APCountry");
                    xmlWriter.WriteString(Convert.ToString(row["APCountry"]));

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APPhone");
                    xmlWriter.WriteString(Convert.ToString(row["APPhone"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APFax");
                    xmlWriter.WriteString(Convert.ToString(row["APFax"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("APVendorNumber");
                    xmlWriter.WriteString(Convert.ToString(row["APVendorNumber"]));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("POFaxEmailMethod");
                    // Only the string "0" maps to Fax. Any other value, including DBNull (which
                    // converts to an empty string), is reported as Email.
                    if (Convert.ToString(row["POFaxEmailMethod"]) == "0")
                    {
                        xmlWriter.WriteString("Fax");
                    }
                    else {
                        xmlWriter.WriteString("Email");
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("IntegrationID");
                    xmlWriter.WriteString(Convert.ToString(row["IntegrationID"]));
                    xmlWriter.WriteEndElement();
                    // Foriegn information
                    if (row["CurrencyName"] != null)
                    {
                        // The vendor's currency is written inside Vendor; the order's own currency
                        // is written separately as a top-level Currency element further down.
                        xmlWriter.WriteStartElement("Currency");
                        xmlWriter.WriteString(Convert.ToString(row["CurrencyName"]));
                        xmlWriter.WriteEndElement();
                    }
                }
                xmlWriter.WriteEndElement();
                //Output purchase order attributes
                xmlWriter.WriteStartElement("ExpectedDate");
                // Dates are written with ToShortDateString, so the text follows the current
                // culture's short date pattern, and the report has to read them the same way.
                xmlWriter.WriteString(po.ExpectedDate.ToShortDateString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("PurchaseOrderID");
                // PurchaseOrderID and PurchaseOrderNumber both carry the order number; the
                // database key goes into PurchaseOrderDatabaseID.
                xmlWriter.WriteString(po.PurchaseOrderNumber.ToString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("PurchaseOrderDatabaseID");
                xmlWriter.WriteString(po.PurchaseOrderID.ToString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("PurchaseOrderNumber");
                xmlWriter.WriteString(po.PurchaseOrderNumber.ToString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("ShippingCost");
                // A shipping cost at or below -9999 leaves the element empty. The same threshold
                // decides below whether shipping is added to TotalCost.
                if (po.ShippingCost > Convert.ToDouble(-9999))
                {
                    xmlWriter.WriteString(po.ShippingCost.ToString());
                }
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("ShippingMethod");
                // WriteString escapes characters such as & and <, so free-text fields like
                // ShippingMethod and Comment go out as text content. A null string writes nothing
                // and leaves an empty element.
                xmlWriter.WriteString(po.ShippingMethod);
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("FreeOnBoard");
                xmlWriter.WriteString(po.FreeOnBoardName);
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("POCreatedDate");
                xmlWriter.WriteString(po.PurchaseDate.ToShortDateString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("VendorInvoiceNumber");
                xmlWriter.WriteString(po.VendorInvoiceNumber);
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("Confirmed");
                xmlWriter.WriteString(po.Confirmed.ToString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("Comment");
                xmlWriter.WriteString(po.Comment);
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("HoldDate");
                xmlWriter.WriteString(po.HoldDate.ToShortDateString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("Currency");
                xmlWriter.WriteString(po.CurrencyName);
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("VendorShipment");
                xmlWriter.WriteString(po.VendorShipmentName);
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("AwaitingAcceptance");
                // The element is always present; it stays empty when AwaitingAcceptance is null.
                if (po.AwaitingAcceptance != null)
                {
                    xmlWriter.WriteString(po.AwaitingAcceptance.ToString());
                }

                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("AcceptedReceptionsUserName");
                xmlWriter.WriteString(po.AcceptedReceptionsUserName);
                xmlWriter.WriteEndElement();
                // Shipment-level discounts and landed costs are recalculated only when the order
                // belongs to a vendor shipment and the matching feature is enabled. Whatever these
                // calls set on the order is in place before the LandedCosts and Discounts loops
                // below read it, including the per-group DistributedCosts and
                // DistributedDiscounts.
                if (po.VendorShipmentID != 0)
                {
                    if (oDA.SchedulerConfiguration.VendorDiscounts)
                    {
                        PurchasingClassLibrary.CalculateTotalShipmentDiscountsForPurchaseOrder(po, false, oDA);
                    }
                    if (oDA.SchedulerConfiguration.LandedCosts)
                    {
                        PurchasingClassLibrary.CalculateTotalShipmentLandedCostsForPurchaseOrder(po, false, oDA);
                    }
                }
                //Compute and display total landed costs
                Decimal totalLandedCost = Convert.ToDecimal(0);
                // The loop adds up CalculatedCost across the order's landed costs while writing
                // each one, and the sum feeds both TotalLandedCost and TotalCost. N2 formatting
                // follows the current culture, so 1234.5 can appear as 1,234.50.
                xmlWriter.WriteStartElement("LandedCosts");
                foreach (LandedCost lc in po.LandedCosts)
                {
                    totalLandedCost += lc.CalculatedCost;
                    xmlWriter.WriteStartElement("LandedCost");
                    xmlWriter.WriteElementString("Name", lc.Name);
                    xmlWriter.WriteElementString("Description", lc.Description);
                    xmlWriter.WriteElementString("CostType", lc.CostType.ToString());
                    xmlWriter.WriteElementString("CalculatedCost", lc.CalculatedCost.ToString("N2"));
                    xmlWriter.WriteElementString("TotalShipmentCost", lc.TotalShipmentLandedCost.ToString("N2"));
                    xmlWriter.WriteElementString("Cost", lc.Cost.ToString("N2"));
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();
                xmlWriter.WriteElementString("TotalLandedCost", totalLandedCost.ToString("N2"));
                //output total discounts
                xmlWriter.WriteStartElement("VendorDiscounts");
                foreach (VendorDiscount vd in po.Discounts)
                {
                    xmlWriter.WriteStartElement("VendorDiscount");
                    xmlWriter.WriteElementString("Name", vd.Name);
                    xmlWriter.WriteElementString("Description", vd.Description);
                    xmlWriter.WriteElementString("DiscountType", vd.DiscountType.ToString());
                    // Discount amounts are negated for display: a stored -15 prints as 15.00, and
                    // a stored 15 prints as -15.00.
                    xmlWriter.WriteElementString("CalculatedAmount", (Decimal.MinusOne * vd.CalculatedAmount).ToString("N2"));
                    xmlWriter.WriteElementString("TotalShipmentAmount", (Decimal.MinusOne * vd.TotalShipmentDiscount).ToString("N2"));
                    xmlWriter.WriteElementString("Amount", (Decimal.MinusOne * vd.Amount).ToString("N2"));
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();
                xmlWriter.WriteStartElement("Discount");
                // The order-level discount is written with its stored sign, unlike the negated
                // per-discount amounts above.
                xmlWriter.WriteString((po.TotalDiscount).ToString("N2"));
                xmlWriter.WriteEndElement();
                //Output line item info
                xmlWriter.WriteStartElement("Items");
                double totalPartsCost = 0.0;
                double extendedCost = 0.0;
                int previousLineNumber = 0;
                int lineNumber = 0;
                double extendedCostAfterDisc = Convert.ToDouble(0);
                double priceEach = Convert.ToDouble(0);

                // Parts groups are split into two lookup lists. Normal groups are keyed by PartID
                // and their first purchased part's PartSequenceID. Special-order groups are keyed
                // by ItemMasterID and PurchasedPartsGroupID, and those with ItemMasterID 0 go into
                // neither list. Indexing PurchasedParts[0] requires every group to hold at least
                // one part.
                var normalParts = new List<Tuple<int, int>>();
                var specialParts = new List<Tuple<int, int>>();
                foreach (PurchasedPartsGroup partsGroup in po.PurchasedPartsGroups)
                {
                    if (partsGroup.Type != PurchaseOrderType.SpecialOrder) { 
                        normalParts.Add(new Tuple<int, int>(partsGroup.PartID, partsGroup.PurchasedParts[0].PartSequenceID));
                    }
                    else if (partsGroup.ItemMasterID != 0) {
                        specialParts.Add(new Tuple<int, int>(Convert.ToInt32(partsGroup.ItemMasterID), partsGroup.PurchasedPartsGroupID));
                    }
                }

                IView normalView = null;
                IView specialView = null;
                // A view ID of 0 skips all view work, so normalView stays null and no Item gets
                // view XML.
                if (ViewID != 0)
                {
                    List<int> validTransferTypes = new List<int>();
                    // Every value of PurchaseOrderStatus is passed as a valid transfer type, so
                    // the item lookup is not narrowed by status.
                    foreach (PurchaseOrderStatus status in Enum.GetValues(typeof(TormeVex.Purchasing.PurchaseOrderStatus)))
                    {
                        validTransferTypes.Add((int)status);
                    }

                    // Get the view in question
                    normalView = oDA.GetViewByID(ViewID);
                    // When the requested view cannot be found, the first view of type Report is
                    // used instead.
                    if (normalView == null)
                    {
                        normalView = oDA.GetFirstViewByViewType(ZALDETIA.View.ViewTypes.Report);
                    }
                    if (normalView != null)
                    {
                        // Clear the filters on the view
                        ClearFilter(normalView);
                        // The clone is taken after the filters are cleared, so it also starts with
                        // no filters. Special-order items are loaded into the clone and normal
                        // items into normalView.
                        specialView = normalView.CloneMe();

                        // Each load runs only when at least one key was collected for it.
                        if (normalParts.Count > 0)
                        {
                            oDA.GetSpecialOrderPartViewItems(normalView, validTransferTypes, null, normalParts, po.VendorID, po.ShippingAddressID, true);
                        }

                        if (specialParts.Count > 0)
                        {
                            oDA.GetOrderPartViewItems(specialView, specialParts);
                        }
                    }
                    else {
                        // A message box is shown and generation continues. The fragment is still
                        // produced, only without view data, because normalView stays null.
                        ZALDETIABox.Show("There is no view associated with this report.\r\nPlease setup the report to have a valid view from Paperwork Setup", "Information");
                    }
                }

                // One Item is written per parts group, in the order's own group order, and each
                // Item reads its group's first purchased part.
                foreach (PurchasedPartsGroup cPartsGrp in po.PurchasedPartsGroups)
                {
                    PurchasedPart cPart = cPartsGrp.PurchasedParts[0];
                    xmlWriter.WriteStartElement("Item");
                    xmlWriter.WriteStartElement("Status");
                    xmlWriter.WriteString(cPartsGrp.Status.ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Cost");
                    xmlWriter.WriteString(cPartsGrp.BaseCost.ToString());
                    xmlWriter.WriteEndElement();
                    // Extended cost is base cost times quantity, for example 12.50 × 4 = 50. It
                    // counts toward TotalPartsCost unless the group is
                    // BackOrderedCancelledByVendor, but it is still written for every item.
                    extendedCost = (cPartsGrp.BaseCost) * (cPartsGrp.Quantity);
                    if (cPartsGrp.Status != PurchasedPartStatusEnum.BackOrderedCancelledByVendor)
                    {
                        totalPartsCost += extendedCost;
                    }
                    xmlWriter.WriteStartElement("ExtendedCost");
                    xmlWriter.WriteString(extendedCost.ToString());
                    xmlWriter.WriteEndElement();
                    // The group discount is added, not subtracted, so it has to carry a negative
                    // sign to reduce the cost. For example, 50 + (-5) gives 45.00.
                    extendedCostAfterDisc = extendedCost + Convert.ToDouble(cPartsGrp.Discount);
                    xmlWriter.WriteStartElement("ExtendedCostAfterDisc");
                    xmlWriter.WriteString(extendedCostAfterDisc.ToString("N2"));
                    xmlWriter.WriteEndElement();
                    // The per-unit NetCost then comes out at 45 / 4 = 11.25. A quantity of 0 makes
                    // this double division give infinity or NaN instead of throwing.
                    priceEach = extendedCostAfterDisc / cPartsGrp.Quantity;
                    xmlWriter.WriteStartElement("NetCost");
                    xmlWriter.WriteString(priceEach.ToString("N2"));
                    xmlWriter.WriteEndElement();
                    // Descriptions
                    xmlWriter.WriteStartElement("Description");
                    // Each description source gets its own element, and a null value writes an
                    // empty element.
                    xmlWriter.WriteString(cPartsGrp.Description);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PartInstructionDescription");
                    xmlWriter.WriteString(cPartsGrp.PartInstructionDescription);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PartDescription");
                    xmlWriter.WriteString(cPartsGrp.PartDescription);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PurchaseDescription");
                    xmlWriter.WriteString(cPartsGrp.PurchaseDescription);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("ItemMasterDescription");
                    xmlWriter.WriteString(cPartsGrp.ItemMasterDescription);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VendorPartDescription");
                    xmlWriter.WriteString(cPartsGrp.VendorDescription);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VendorPartNumber");
                    xmlWriter.WriteString(cPartsGrp.VendorPartNumber);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VendorPartExtraField1");
                    xmlWriter.WriteString(cPartsGrp.VendorPartExtraField1);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VendorPartExtraField2");
                    xmlWriter.WriteString(cPartsGrp.VendorPartExtraField2);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PartID");
                    xmlWriter.WriteString(cPartsGrp.PartID.ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PartNumber");
                    xmlWriter.WriteString(cPartsGrp.PartCode);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("GLAccountNumber");
                    xmlWriter.WriteString(cPartsGrp.GLAccountNumber);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Quantity");
                    // Quantities are rounded to two decimals only for display; the unrounded
                    // values are used in the cost sums and in the AllReceived test.
                    xmlWriter.WriteString((Math.Round(cPartsGrp.Quantity, 2)).ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("QuantityReceived");
                    xmlWriter.WriteString(Math.Round(cPartsGrp.PreviousQuantityReceived, 2).ToString());
                    xmlWriter.WriteEndElement();
                    // A group counts as fully received when the previously received quantity meets
                    // or exceeds the ordered quantity. For example, 5 received of 4 ordered gives
                    // True. The flag is written as True or False.
                    bool isFullyReceived = cPartsGrp.PreviousQuantityReceived >= cPartsGrp.Quantity;
                    xmlWriter.WriteStartElement("AllReceived");
                    xmlWriter.WriteString(isFullyReceived.ToString());
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("LineNumber");
                    // Once any group has PartOrder 0, that group and every later group are
                    // renumbered. A PartOrder equal to the previous one increments the counter,
                    // and any other value sets the counter to PartOrder + 1, so PartOrders 0, 0, 5
                    // write 1, 2, 6. Groups before the first 0 write PartOrder unchanged and do
                    // not update previousLineNumber.
                    if (cPartsGrp.PartOrder == 0)
                    {
                        orderByOriginalOrder = false;
                    }
                    if (!orderByOriginalOrder)
                    {
                        if (previousLineNumber == cPartsGrp.PartOrder)
                        {
                            lineNumber += 1;
                        }
                        else {
                            lineNumber = cPartsGrp.PartOrder + 1;
                        }
                        previousLineNumber = cPartsGrp.PartOrder;
                        xmlWriter.WriteString(lineNumber.ToString());
                    }
                    else {
                        xmlWriter.WriteString(cPartsGrp.PartOrder.ToString());
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Comment");
                    xmlWriter.WriteString(cPartsGrp.Comment);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PurchaseUOM");
                    xmlWriter.WriteString(cPartsGrp.PurchaseUoM);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VarianceName");
                    xmlWriter.WriteString(cPartsGrp.VarianceName);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VarianceDescription");
                    xmlWriter.WriteString(cPartsGrp.VarianceDescription);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("VarianceComment");
                    xmlWriter.WriteString(cPartsGrp.VarianceComment);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PromisedDate");
                    xmlWriter.WriteString(cPartsGrp.PromisedDate.ToShortDateString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("ExpectedDate");
                    xmlWriter.WriteString(cPartsGrp.ExpectedDate.ToShortDateString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Rack");
                    xmlWriter.WriteString(cPartsGrp.Rack);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Slot");
                    xmlWriter.WriteString(cPartsGrp.Slot);
                    xmlWriter.WriteEndElement();

                    var groupingKey = cPartsGrp.GroupingKey;
                    xmlWriter.WriteStartElement("POGrouping");
                    // Only the text before the first '|' in GroupingKey is written, so "A|B" gives
                    // "A". A key with no '|' makes IndexOf return -1 and Substring throw
                    // ArgumentOutOfRangeException, so every key must contain one.
                    xmlWriter.WriteString(groupingKey.Substring(0, groupingKey.IndexOf('|')));
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("PurchaseLots");
                    // Lots are filtered by this group's ItemMasterID and PurchasedPartsGroupID,
                    // with 0 passed as the third argument.
                    foreach (PurchaseLot cLot in po.PurchaseLots.FilteredList(cPartsGrp.ItemMasterID, cPartsGrp.PurchasedPartsGroupID, 0))
                    {
                        xmlWriter.WriteStartElement("PurchaseLot");
                        xmlWriter.WriteStartElement("LotNumber");
                        xmlWriter.WriteString(cLot.ID.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("ReceivedQuantity");
                        xmlWriter.WriteString(cLot.ReceivedQuantity.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("ReceivedQuantityChange");
                        xmlWriter.WriteString(cLot.ReceivedQuantityChange.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("StockQuantity");
                        xmlWriter.WriteString(cLot.StockQuantity.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("StockQuantityUsed");
                        xmlWriter.WriteString(cLot.StockQuantityUsed.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("StockQuantityAvailable");
                        xmlWriter.WriteString(cLot.StockQuantityAvailable.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("ReceivedCost");
                        xmlWriter.WriteString(cLot.ReceivedCost.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("ReceivedServiceCost");
                        xmlWriter.WriteString(cLot.ReceivedServiceCost.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("NewAverageCost");
                        xmlWriter.WriteString(cLot.NewAverageCost.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("PreviousAverageCost");
                        xmlWriter.WriteString(cLot.PreviousAverageCost.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("ReceivedDateTime");
                        xmlWriter.WriteString(cLot.ReceivedDateTime.ToString());
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("Location");
                        String strBranchName = string.Empty;
                        // The branch name is fetched with one data access call per lot. Lots with
                        // a BranchID of 0 or less get an empty Location.
                        if (cLot.BranchID > 0)
                        {
                            strBranchName = oDA.GetBranchName(cLot.BranchID);
                        }
                        xmlWriter.WriteString(strBranchName);
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("LastModifiedUsername");
                        xmlWriter.WriteString(cLot.LastModifiedUsername);
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("VendorInvoiceNumber");
                        xmlWriter.WriteString(cLot.VendorInvoiceNumber);
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("DisplayedReceivedUnit");
                        xmlWriter.WriteString(cLot.DisplayedReceivedUnit);
                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteEndElement();
                    }
                    xmlWriter.WriteEndElement();
                    // Output landed cost for this part grp
                    xmlWriter.WriteStartElement("LandedCosts");
                    // For each order-level landed cost, only the share distributed to this group
                    // is written, found by using the group object itself as the key. Costs with no
                    // entry or a zero share are left out. TotalLandedCost comes from the group's
                    // own LandedCost property, not from adding up these shares.
                    foreach (LandedCost lc in po.LandedCosts)
                    {
                        decimal partCost = Convert.ToDecimal(0);
                        if (lc.DistributedCosts.TryGetValue(cPartsGrp, out partCost))
                        {   // if there was a distributed cost....
                            if (partCost != Decimal.Zero)
                            {
                                xmlWriter.WriteStartElement("LandedCost");
                                xmlWriter.WriteElementString("Name", lc.Name);
                                xmlWriter.WriteElementString("Description", lc.Description);
                                xmlWriter.WriteElementString("CostType", lc.CostType.ToString());
                                xmlWriter.WriteElementString("CalculatedCost", partCost.ToString("N2"));
                                xmlWriter.WriteElementString("Cost", lc.Cost.ToString("N2"));
                                xmlWriter.WriteEndElement();
                            }
                        }
                    }
                    xmlWriter.WriteElementString("TotalLandedCost", cPartsGrp.LandedCost.ToString("N2"));
                    xmlWriter.WriteEndElement();
                    // Discounts
                    xmlWriter.WriteStartElement("VendorDiscounts");
                    // Discounts follow the same pattern: only non-zero shares for this group are
                    // written, negated for display, so a share of -2 prints as 2.00.
                    foreach (VendorDiscount vd in po.Discounts)
                    {
                        decimal discAmount = Convert.ToDecimal(0);
                        if (vd.DistributedDiscounts.TryGetValue(cPartsGrp, out discAmount))
                        {
                            if (discAmount != Decimal.Zero)
                            {
                                xmlWriter.WriteStartElement("VendorDiscount");
                                xmlWriter.WriteElementString("Name", vd.Name);
                                xmlWriter.WriteElementString("Description", vd.Description);
                                xmlWriter.WriteElementString("DiscountType", vd.DiscountType.ToString());
                                xmlWriter.WriteElementString("CalculatedAmount", (Decimal.MinusOne * discAmount).ToString("N2"));
                                xmlWriter.WriteElementString("Amount", (Decimal.MinusOne * vd.Amount).ToString("N2"));
                                xmlWriter.WriteEndElement();
                            }
                        }
                    }
                    // The group's discount is negated here, whereas ExtendedCostAfterDisc above
                    // adds it with its stored sign.
                    xmlWriter.WriteElementString("TotalDiscount", (Decimal.MinusOne * cPartsGrp.Discount).ToString("N2"));
                    xmlWriter.WriteEndElement();

                    // View XML is added only when a view was requested and found. Normal groups
                    // match on the part ID text and sequence ID, special-order groups on
                    // PurchasedPartsGroupID and ItemMasterID, and the first match is taken. With
                    // no match, the Item gets no view data.
                    if (ViewID != 0 && normalView != null)
                    {
                        // add the view data for this item
                        ViewItem vi = null;
                        if (cPartsGrp.Type != PurchaseOrderType.SpecialOrder)
                        {
                            foreach (ViewItem vi1 in normalView.ViewItems)
                            {
                                if (vi1.Tag.ID == cPartsGrp.PartID.ToString() && vi1.Tag.SequenceID == cPartsGrp.PurchasedParts[0].PartSequenceID)
                                {
                                    vi = vi1;
                                    break;
                                }
                            }
                        }
                        else {
                            foreach (ViewItem vi1 in specialView.ViewItems)
                            {
                                if (vi1.Tag.PurchasedPartsGroupsID == cPartsGrp.PurchasedPartsGroupID && vi1.Tag.ItemMasterID == cPartsGrp.ItemMasterID)
                                {
                                    vi = vi1;
                                    break;
                                }
                            }

                        }


                        if (vi != null)
                        {
                            // WriteRaw inserts the view item's XML without escaping, so that XML
                            // must be well-formed. normalView's fields are passed for items from
                            // either view.
                            xmlWriter.WriteRaw(vi.GenerateXml(normalView.Fields, oDA.SchedulerConfiguration.ViewTagUseColumnName));
                        }
                    }

                    xmlWriter.WriteEndElement();
                }
                // TotalPartsCost sits inside Items after the last Item. It is written unrounded,
                // in the current culture's default double format.
                xmlWriter.WriteStartElement("TotalPartsCost");
                xmlWriter.WriteString(totalPartsCost.ToString());
                xmlWriter.WriteEndElement();
                xmlWriter.WriteEndElement(); //end of info
                // QuoteInfo is left out entirely when the order has none, unlike most elements in
                // this method, which are written empty.
                if (po.QuoteInfo != null)
                {
                    xmlWriter.WriteStartElement("QuoteInfo");
                    xmlWriter.WriteStartElement("Client");
                    xmlWriter.WriteString(po.QuoteInfo.ClientName);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("ClientTerms");
                    xmlWriter.WriteString(po.QuoteInfo.ClientTerms);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Project");
                    xmlWriter.WriteString(po.QuoteInfo.ProjectName);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("QuoteNumber");
                    xmlWriter.WriteString(po.QuoteInfo.QuoteNumber);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("QuoteName");
                    xmlWriter.WriteString(po.QuoteInfo.QuoteName);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("SalesPerson");
                    xmlWriter.WriteString(po.QuoteInfo.SalesPerson);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteStartElement("TotalCost");
                // Shipping is added only when it is above the -9999 threshold and landed costs are
                // disabled; otherwise only parts, landed cost and discount are summed. With parts
                // 100, shipping 15, landed cost 5 and discount -10, the total is 110 with landed
                // costs off and 95 with them on.
                if (po.ShippingCost > -9999 && !oDA.SchedulerConfiguration.LandedCosts)
                {
                    xmlWriter.WriteString((Math.Round(totalPartsCost + po.ShippingCost + Decimal.ToDouble(totalLandedCost) + Convert.ToDouble(po.TotalDiscount), 2)).ToString());
                }
                else {
                    xmlWriter.WriteString((Math.Round(totalPartsCost + Decimal.ToDouble(totalLandedCost) + Convert.ToDouble(po.TotalDiscount), 2)).ToString());
                }
                xmlWriter.WriteEndElement();

                // The first history entry supplies the timestamp and user name, and nothing is
                // written when the history is empty.
                if (po.History.Count > 0)
                {
                    xmlWriter.WriteStartElement("LastEditedTimestamp");
                    xmlWriter.WriteString(po.History[0].EntryDate.ToString());
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("LastedEditedBy");
                    xmlWriter.WriteString(po.History[0].UserName);
                    xmlWriter.WriteEndElement();
                }

                xmlWriter.WriteEndElement(); // end of Purchase Order XML
                xmlWriter.Flush();
                // Closing the writer flushes any buffered output into the StringBuilder before its
                // text is returned.
                xmlWriter.Close();
                return xmlReport.ToString();
            }
        }

        /// <summary>
        /// This creates the report xml for our received Part in the order where they were received
        /// </summary>
        /// <param name="po"></param>
        /// <remarks></remarks>
        private static string GenerateReportXmlForReceivedPart(PurchaseOrder po)
        {
            // This uses the same LineNumber scheme as GenerateReportXml, but only closed groups
            // pass through it, so the counter only moves across groups that are written.
            bool orderByOriginalOrder = true;
            StringBuilder xmlReport = new StringBuilder(); //create an empty string for the XML;
            XmlWriter xmlWriter = XmlWriter.Create(xmlReport, TormeVex.XmlSettingHelper.GetSettings());

            Double totalPartsCost = 0.0;
            int previousLineNumber = 0;
            int lineNumber = 0;

            // Only Closed groups are written. Each becomes a PurchasedPartXML element with no
            // enclosing root, so the result is a run of sibling elements.
            foreach (PurchasedPartsGroup partsGroup in po.PurchasedPartsGroups)
            {
                if (partsGroup.Status == PurchasedPartStatusEnum.Closed)
                {
                    // The first purchased part's Status, not the group's Status, decides whether
                    // the group's cost is added to totalPartsCost.
                    PurchasedPart @part = partsGroup.PurchasedParts[0];
                    xmlWriter.WriteStartElement("PurchasedPartXML");
                    xmlWriter.WriteStartElement("PurchaseOrderNumber");
                    xmlWriter.WriteString(po.PurchaseOrderNumber.ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PartID");
                    xmlWriter.WriteString(partsGroup.PartID.ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("PartNumber");
                    xmlWriter.WriteString(partsGroup.PartCode);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Status");
                    xmlWriter.WriteString(partsGroup.Status.ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Cost");
                    xmlWriter.WriteString(partsGroup.BaseCost.ToString());
                    xmlWriter.WriteEndElement();
                    if (@part.Status != PurchasedPartStatusEnum.BackOrderedCancelledByVendor)
                    {
                        totalPartsCost += (partsGroup.BaseCost) * (partsGroup.Quantity);
                    }
                    xmlWriter.WriteStartElement("Description");
                    xmlWriter.WriteString(partsGroup.Description);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("Quantity");
                    xmlWriter.WriteString((Math.Round(partsGroup.Quantity, 2)).ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("QuantityReceived");
                    // This writes QuantityReceived, where GenerateReportXml writes
                    // PreviousQuantityReceived.
                    xmlWriter.WriteString((Math.Round(partsGroup.QuantityReceived, 2)).ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("LineNumber");
                    if (partsGroup.PartOrder == 0)
                    {
                        orderByOriginalOrder = false;
                    }
                    if (!orderByOriginalOrder)
                    {
                        if (previousLineNumber == partsGroup.PartOrder)
                        {
                            lineNumber += 1;
                        }
                        else {
                            lineNumber = partsGroup.PartOrder + 1;
                        }
                        previousLineNumber = partsGroup.PartOrder;
                        xmlWriter.WriteString(lineNumber.ToString());
                    }
                    else {
                        xmlWriter.WriteString(partsGroup.PartOrder.ToString());
                    }
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndElement(); //end of PO element
                }
            }
            xmlWriter.Flush();
            xmlWriter.Close();
            return xmlReport.ToString();
        }

    }
}
