/*
 * Builds report XML for purchase orders and writes it to a file with a new, unique name. The
 * public CreateReportXml overloads place one fragment per order inside a PurchaseOrderXMLs
 * element, and CreateReportXmlForPurchasedPart does the same inside PurchasedPartXMLs; each
 * returns the full path of the file it wrote. GenerateReportXml reads branch and vendor rows
 * through the data-access object, merges identical purchased parts with
 * PurchaseLib.CombineIdenticalPurchasedParts, computes line numbers and totals, and can append a
 * configured view's XML to each item. GenerateReportXmlForReceivedPart writes only received parts
 * and does not merge them. The class keeps no fields, so each call depends only on its arguments
 * and on what the data-access object returns.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Purchasing;
using ZALDETIA.View;
using System.Data;
using System.Xml;
using System.IO;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Has no fields, so the methods can be called in any order, and each file written does not
    /// depend on earlier calls.
    /// </summary>
    public class CreatePurchaseOrderXML
    {
        #region"Public Methods"
        //This function will create an xml file from a list of PO objects
        public static string CreateReportXml(System.Collections.ArrayList POList,
                                            BaseDataAccess oDA,
                                            string Path,
                                            string ReportViewId)
        {
            // The document is built by string concatenation, so each fragment from
            // GenerateReportXml is copied in as is between the wrapper tags; an empty list gives a
            // file that holds only the two tags.
            string sXml = string.Empty;
            sXml += "<PurchaseOrderXMLs>";
            PurchaseOrder oPO;

            for (int i = 0; i < POList.Count; i++)
            {
                // Each entry must be a PurchaseOrder; any other type throws InvalidCastException
                // before any file is written.
                oPO = (PurchaseOrder)POList[i];
                sXml += GenerateReportXml(oPO,oDA,ReportViewId);
            }

            sXml += "</PurchaseOrderXMLs>";
			// A new GUID on each call keeps file names unique, so repeated reports in the same
			// folder do not replace each other.
			string name = System.Guid.NewGuid().ToString();
            string fullpath = Path + @"\" + name + ".xml";
			// Passing false for append means an existing file of that name would be replaced; the
			// writer is closed before the path is returned, so the caller can open the file at
			// once.
			System.IO.StreamWriter sw = new System.IO.StreamWriter(fullpath,false);
			sw.Write(sXml);
			sw.Flush();
			sw.Close();
			sw=null;
			return fullpath;
        }
        public static string CreateReportXml(PurchaseOrder po, BaseDataAccess oDA, string Path)
        {
            // An empty view id still passes the view test in GenerateReportXml under either schema
            // setting, because an empty string equals neither "0" nor the empty GUID text, so a
            // view lookup is attempted for every item.
            return CreateReportXml(po, oDA, Path, string.Empty);
        }
		public static string CreateReportXml(PurchaseOrder po, BaseDataAccess oDA, string Path, string ViewID)
		{
            // Uses the same file steps as the list overload, with exactly one PurchaseOrderXML
            // fragment inside the wrapper.
            string sXml = "<PurchaseOrderXMLs>" + GenerateReportXml(po, oDA, ViewID) + "</PurchaseOrderXMLs>";
			string name = System.Guid.NewGuid().ToString();
			string fullpath = Path + @"\" + name + ".xml";
			System.IO.StreamWriter sw = new System.IO.StreamWriter(fullpath,false);
			sw.Write(sXml);
			sw.Flush();
			sw.Close();
			sw=null;
			return fullpath;
		}
        #endregion

        #region "Private Methods"
        /// <summary>
        /// Empties the filter list of every field in the view, so filters left from an earlier use
        /// do not narrow the items that the next fill call loads; it runs each time before the view
        /// is filled for an item.
        /// </summary>
        private static void ClearFilter(IView oView)
        {
            for (int i = 0; i < oView.Fields.Count; i++)
            {
                ViewField field = (ViewField)oView.Fields[i];
                field.Filters.Clear();
            }
        }
        /// <summary>
        /// Writes one PurchaseOrderXML element for the order into a string buffer and returns it as
        /// text. The sections come in this order: Branch, Vendor, the order header fields, Items
        /// with TotalPartsCost, optional QuoteInfo, then TotalCost. Elements are opened and closed
        /// in strict pairs; a missing WriteEndElement would move every later element under the
        /// wrong parent.
        /// </summary>
        private static string GenerateReportXml(PurchaseOrder po, BaseDataAccess oDA, string ViewID)
        {
            // Starts true and turns false for good at the first item whose PurchasedPartOrder is
            // zero; from then on, line numbers are recomputed instead of copied, for that item and
            // every later one.
            bool badOrder = true;

            StringBuilder sb = new StringBuilder();
			// The writer settings come from a shared helper, so the exact formatting of the
			// returned fragment depends on it.
			XmlWriter w = XmlWriter.Create(sb, CommonLibrary.XmlSettingHelper.GetSettings());
            w.WriteStartElement("PurchaseOrderXML");
            //Just putting in the Branch Info 
            w.WriteStartElement("Branch");
            // The branch is looked up by the order's shipping address id. Only the first row is
            // used, and when there are no rows the Branch element is written empty.
            DataTable dtBranch = oDA.GetBranch(po.ShippingAddressID);
            if (dtBranch.Rows.Count > 0)
            {
                DataRow drForBranch;
                drForBranch = dtBranch.Rows[0];
                w.WriteStartElement("Name");
                // Convert.ToString turns DBNull into an empty string, so Name needs no separate
                // null check.
                w.WriteString(Convert.ToString(drForBranch["Name"]));
                w.WriteEndElement();
                w.WriteStartElement("Address1");
                // The other branch columns are checked against DBNull, so a database null gives an
                // empty element.
                if (drForBranch["Address1"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["Address1"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("Address2");
                if (drForBranch["Address2"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["Address2"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("City");
                if (drForBranch["City"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["City"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("State");
                if (drForBranch["State"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["State"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("Zip");
                if (drForBranch["Zip"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["Zip"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("CountryID");
                if (drForBranch["CountryID"] != DBNull.Value)
                {
                    // Unboxing to int requires the column to hold an Int32; a column of any other
                    // numeric type throws InvalidCastException here.
                    w.WriteString((((int)drForBranch["CountryID"]).ToString()));
                }
                w.WriteEndElement();
                w.WriteStartElement("Phone");
                if (drForBranch["Phone"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["Phone"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("Fax");
                if (drForBranch["Fax"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["Fax"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("Email");
                if (drForBranch["Email"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForBranch["Email"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("IsActive");
                if (drForBranch["IsActive"] != DBNull.Value)
                {
                    // IsActive may arrive as an Int32 or as another type such as a Boolean; the
                    // second branch converts it, so true is written as 1 and false as 0.
                    if( drForBranch["IsActive"].GetType()== typeof(Int32))
                        w.WriteString(((int)drForBranch["IsActive"]).ToString());
                    else
                        w.WriteString( Convert.ToInt32(drForBranch["IsActive"]).ToString());
                }
                w.WriteEndElement();

                
            }
            w.WriteEndElement();

            //Vendor information is here
            w.WriteStartElement("Vendor");
            // Vendor data comes from the first row found for the order's vendor id; when there are
            // no rows the Vendor element stays empty and none of the child elements below are
            // written.
            DataTable dtVendor = oDA.GetVendor(po.VendorID);
            DataRow drForVendor;
            if (dtVendor.Rows.Count > 0)
            {
                drForVendor = dtVendor.Rows[0];
                w.WriteStartElement("ID");
                w.WriteString(drForVendor["VendorID"].ToString());
                w.WriteEndElement();
                w.WriteStartElement("Name");
                w.WriteString(Convert.ToString(drForVendor["Name"]));
                w.WriteEndElement();
                w.WriteStartElement("ContactName");
                if (drForVendor["ContactName"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForVendor["ContactName"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("Address1");
                // Vendor address, phone and AP columns are written without DBNull checks;
                // Convert.ToString gives an empty string for DBNull, so a null still yields an
                // empty element. Each named column must exist in the table, or the DataRow indexer
                // throws ArgumentException.
                w.WriteString(Convert.ToString(drForVendor["Address1"]));
                w.WriteEndElement();
                w.WriteStartElement("Address2");
                w.WriteString(Convert.ToString(drForVendor["Address2"]));
                w.WriteEndElement();
                w.WriteStartElement("City");
                w.WriteString(Convert.ToString(drForVendor["City"]));
                w.WriteEndElement();
                w.WriteStartElement("State");
                w.WriteString(Convert.ToString(drForVendor["State"]));
                w.WriteEndElement();
                w.WriteStartElement("Zip");
                w.WriteString(Convert.ToString(drForVendor["Zip"]));
                w.WriteEndElement();
                w.WriteStartElement("Phone");
                w.WriteString(Convert.ToString(drForVendor["Phone"]));
                w.WriteEndElement();
                w.WriteStartElement("Fax");
                w.WriteString(Convert.ToString(drForVendor["Fax"]));
                w.WriteEndElement();
                w.WriteStartElement("VendorNumber");
                // VendorNumber is the only vendor column checked for existence first, so a table
                // without it still produces the element, left empty.
                if (drForVendor.Table.Columns.Contains("VendorNumber") && drForVendor["VendorNumber"] != DBNull.Value)
                {
                    w.WriteString(Convert.ToString(drForVendor["VendorNumber"]));
                }
                w.WriteEndElement();
                w.WriteStartElement("Email");
                w.WriteString(Convert.ToString(drForVendor["Email"]));
                w.WriteEndElement();
                w.WriteStartElement("VendorTerms");
                if (drForVendor["VendorTermsCode"] != null)
                {
                    w.WriteStartElement("VendorTermsCode");
                    w.WriteString(Convert.ToString(drForVendor["VendorTermsCode"]));
                    w.WriteEndElement();
                }
                if (drForVendor["Terms"] != null)
                {
                    w.WriteStartElement("Terms");
                    w.WriteString(Convert.ToString(drForVendor["Terms"]));
                    w.WriteEndElement();
                }
                if (drForVendor["Abbrev"] != null)
                {
                    w.WriteStartElement("Abbrev");
                    w.WriteString(Convert.ToString(drForVendor["Abbrev"]));
                    w.WriteEndElement();
                }
                if (drForVendor["DiscountPct"] != null)
                {
                    w.WriteStartElement("DiscountPct");
                    w.WriteString(Convert.ToString(drForVendor["DiscountPct"]));
                    w.WriteEndElement();
                }
                if (drForVendor["DiscountDay"] != null)
                {
                    w.WriteStartElement("DiscountDay");
                    w.WriteString(Convert.ToString(drForVendor["DiscountDay"]));
                    w.WriteEndElement();
                }
                if (drForVendor["InvoiceDay"] != null)
                {
                    w.WriteStartElement("InvoiceDay");
                    w.WriteString(Convert.ToString(drForVendor["InvoiceDay"]));
                    w.WriteEndElement();
                }
                if (drForVendor["Notes"] != null)
                {
                    w.WriteStartElement("Notes");
                    w.WriteString(Convert.ToString(drForVendor["Notes"]));
                    w.WriteEndElement();
                }
                w.WriteEndElement();
                w.WriteStartElement("APName");
                w.WriteString(Convert.ToString(drForVendor["APName"]));
                w.WriteEndElement();
                w.WriteStartElement("APContactName");
                w.WriteString(Convert.ToString(drForVendor["APContactName"]));
                w.WriteEndElement();
                w.WriteStartElement("APAddress1");
                w.WriteString(Convert.ToString(drForVendor["APAddress1"]));
                w.WriteEndElement();
                w.WriteStartElement("APAddress2");
                w.WriteString(Convert.ToString(drForVendor["APAddress2"]));
                w.WriteEndElement();
                w.WriteStartElement("APCity");
                w.WriteString(Convert.ToString(drForVendor["APCity"]));
                w.WriteEndElement();
                w.WriteStartElement("APState");
                w.WriteString(Convert.ToString(drForVendor["APState"]));
                w.WriteEndElement();
                w.WriteStartElement("APZip");
                w.WriteString(Convert.ToString(drForVendor["APZip"]));
                w.WriteEndElement();
                w.WriteStartElement("APPhone");
                w.WriteString(Convert.ToString(drForVendor["APPhone"]));
                w.WriteEndElement();
                w.WriteStartElement("APFax");
                w.WriteString(Convert.ToString(drForVendor["APFax"]));
                w.WriteEndElement();
                w.WriteStartElement("APVendorNumber");
                w.WriteString(Convert.ToString(drForVendor["APVendorNumber"]));
                w.WriteEndElement();
                w.WriteStartElement("POFaxEmailMethod");
                // Any value other than the text "0" selects Email. This includes a DBNull column,
                // which Convert.ToString turns into an empty string.
                if (Convert.ToString(drForVendor["POFaxEmailMethod"]) == "0")
                    w.WriteString("Fax");
                else
                    w.WriteString("Email");
                w.WriteEndElement();
                w.WriteStartElement("IntegrationID");
                w.WriteString(Convert.ToString(drForVendor["IntegrationID"]));
                w.WriteEndElement();

                if (drForVendor["CurrencyName"] != null)
                {
                    w.WriteStartElement("Currency");
                    w.WriteString(Convert.ToString(drForVendor["CurrencyName"]));
                    w.WriteEndElement();
                }

                
            }
            w.WriteEndElement();
            w.WriteStartElement("ExpectedDate");
            // ToShortDateString here, and the numeric ToString calls in this method, follow the
            // current thread culture, so the same order can give different date and number text on
            // machines with different settings.
            w.WriteString(po.ExpectedDate.ToShortDateString());
            w.WriteEndElement();

            //Create a string for the PurchaseOrderID
            w.WriteStartElement("PurchaseOrderID");
            // Written through ToString, so the id appears in its default text form.
            w.WriteString(po.PurchaseOrderID.ToString());
            w.WriteEndElement();

            w.WriteStartElement("ShippingCost");
            // A shipping cost of -9999 or lower leaves ShippingCost empty; the same threshold
            // decides below whether shipping is added to TotalCost.
            if (po.ShippingCost > -9999)
            {
                w.WriteString(po.ShippingCost.ToString());
            }
            w.WriteEndElement();

            w.WriteStartElement("ShippingMethod");
            w.WriteString(po.ShippingMethod);
            w.WriteEndElement();

            w.WriteStartElement("FreeOnBoard");
            w.WriteString(po.FOBName);
            w.WriteEndElement();

            w.WriteStartElement("POCreatedDate");
            w.WriteString(po.PurchaseDate.ToShortDateString());
            w.WriteEndElement();

            w.WriteStartElement("VendorInvoiceNumber");
            w.WriteString(po.VendorInvoiceNumber);
            w.WriteEndElement();

            // Put in the comments too
            w.WriteStartElement("Comment");
            w.WriteString(po.Comment);
            w.WriteEndElement();

            w.WriteStartElement("HoldDate");
            // Hold date should never be null
            w.WriteString(po.HoldDate.ToShortDateString());
            w.WriteEndElement();

            w.WriteStartElement("Currency");
            // This is the order's own currency, written separately from the Currency child inside
            // Vendor.
            w.WriteString(po.CurrencyName);
            w.WriteEndElement();

            w.WriteStartElement("IsSent");
            // Boolean.ToString gives "True" or "False", as it does for AllReceived below.
            w.WriteString(po.IsSent.ToString());
            w.WriteEndElement();

            w.WriteStartElement("Items");
            double totalPrice = 0;
            double itemTotalCost = 0;
           int currentLineNumber=0;
            int lineNumberDelta=0;

            // Items come from the merged list. Parts with the same part number, the same cancelled
            // state, the same trimmed description and the same line item id become one entry,
            // whose Quantity and QuantityReceived are sums. This overload passes isStock false and
            // an empty PO id, so orders are renumbered 1, 2, 3 only when no part has a
            // PurchasedPartOrder above zero, and the result is sorted ascending by that order.
            List<PurchasedPart> alPPs=PurchaseLib.CombineIdenticalPurchasedParts(po.PurchasedParts);
            foreach (PurchasedPart pPurchasedPart in alPPs)
            {
                w.WriteStartElement("Item");
                w.WriteStartElement("Status");
                w.WriteString(pPurchasedPart.Status.ToString());
                w.WriteEndElement();
                w.WriteStartElement("Cost");
                w.WriteString(pPurchasedPart.Cost.ToString());
                w.WriteEndElement();

                // Extended cost is computed for every item, cancelled ones included, but only
                // non-cancelled items are added to the running total. Example: 2 at 5.0 open and 1
                // at 3.0 cancelled give ExtendedCost values of 10 and 3, and a TotalPartsCost of
                // 10.
                itemTotalCost = pPurchasedPart.Cost * pPurchasedPart.Quantity;
                
                if (pPurchasedPart.Status != PurchasedPartStatusEnum.Cancelled)
                {
                    totalPrice += itemTotalCost;
                }
                
                w.WriteStartElement("ExtendedCost");
                w.WriteString(itemTotalCost.ToString());
                w.WriteEndElement();
                w.WriteStartElement("Description");
                //if the status is receive then we need to use the description that was stored
                w.WriteString(pPurchasedPart.Description);
                w.WriteEndElement();
                w.WriteStartElement("PartInstructionDescription");
                w.WriteString(pPurchasedPart.PartInstructionDescription);
                w.WriteEndElement();
                w.WriteStartElement("PartDescription");
                w.WriteString(pPurchasedPart.PartDescription);
                w.WriteEndElement();
                w.WriteStartElement("PurchaseDescription");
                w.WriteString(pPurchasedPart.PurchaseDescription);
                w.WriteEndElement();
                w.WriteStartElement("ItemMasterDescription");
                w.WriteString(pPurchasedPart.ItemMasterDescription);
                w.WriteEndElement();
                w.WriteStartElement("VendorPartDescription");
                w.WriteString(pPurchasedPart.VendorDescription);
                w.WriteEndElement();

                w.WriteStartElement("VendorPartNumber");
                w.WriteString(pPurchasedPart.VendorPartNumber);
                w.WriteEndElement();

                w.WriteStartElement("PartID");
                w.WriteString(pPurchasedPart.PartID.ToString());
                w.WriteEndElement();
                w.WriteStartElement("PartNumber");
                w.WriteString(pPurchasedPart.PartNumber);
                w.WriteEndElement();
                w.WriteStartElement("GLAccountNumber");
                w.WriteString(pPurchasedPart.GLAccountNumber);
                w.WriteEndElement();
                w.WriteStartElement("Quantity");
                w.WriteString(pPurchasedPart.Quantity.ToString());
                w.WriteEndElement();
                w.WriteStartElement("QuantityReceived");
                w.WriteString(pPurchasedPart.QuantityReceived.ToString());
                w.WriteEndElement();
                // Uses the merged sums, so 3 received of 5 ordered writes False, and receiving
                // more than was ordered still writes True.
                bool allReceived = (pPurchasedPart.QuantityReceived >= pPurchasedPart.Quantity);
                w.WriteStartElement("AllReceived");
                w.WriteString(allReceived.ToString());
                w.WriteEndElement();

                w.WriteStartElement("LineNumber");
                // While badOrder is true, the stored order is copied as is. Once a zero order has
                // been seen, each item gets its order plus one, and an item that repeats the
                // previous order gets one more than the last number written. Example: orders 0, 1,
                // 2 are written as 1, 2, 3; orders 0, 0 become 1, 2; orders 1, 2, 3 with no zero
                // are written unchanged.
                if(pPurchasedPart.PurchasedPartOrder ==0)
                {
                    badOrder=false;
                }

                if(!badOrder)
                {
                    if(currentLineNumber==pPurchasedPart.PurchasedPartOrder)
                    {
                        lineNumberDelta++;
                    }
                    else
                    {
                        // Convert.ToInt16 on the order's text limits this path to the Int16 range;
                        // a larger order throws OverflowException.
                        lineNumberDelta=Convert.ToInt16(pPurchasedPart.PurchasedPartOrder.ToString())+1;
                    }
                    currentLineNumber=pPurchasedPart.PurchasedPartOrder;

                    w.WriteString(lineNumberDelta.ToString());
                }
                else
                {
                    w.WriteString(pPurchasedPart.PurchasedPartOrder.ToString());
                }
                w.WriteEndElement();
                
                // Start of Comment
                w.WriteStartElement("Comment");
                w.WriteString(pPurchasedPart.Comment);
                w.WriteEndElement();

                ///////////////////////////////////////////////
                // Purchase UOM
                ///////////////////////////////////////////////
                w.WriteStartElement("PurchaseUOM");
                w.WriteString(pPurchasedPart.PurchaseUoM);
                w.WriteEndElement();

                ///////////////////////////////////////////////
                // Variance
                ///////////////////////////////////////////////
                w.WriteStartElement("VarianceName");
                w.WriteString(pPurchasedPart.VarianceName);
                w.WriteEndElement();
                w.WriteStartElement("VarianceDescription");
                w.WriteString(pPurchasedPart.VarianceDescription);
                w.WriteEndElement();
                w.WriteStartElement("VarianceComment");
                w.WriteString(pPurchasedPart.VarianceComment);
                w.WriteEndElement();

                ///////////////////////////////////////////////
                // Promised Date
                ///////////////////////////////////////////////
                w.WriteStartElement("PromisedDate");
                w.WriteString(pPurchasedPart.PartPromisedDate.ToShortDateString());
                w.WriteEndElement();

                // lets get the view now
                if (((oDA.SchedulerConfiguration.UseFENMEROSchema) && (ViewID != "0"))
                    || (oDA.SchedulerConfiguration.UseFENMEROSchema == false && ViewID != System.Guid.Empty.ToString()))
                {
                    ArrayList arrayListOfFilters = new ArrayList();
                    // Every value of PurchaseOrderStatus is collected, so the special-order fill
                    // below receives the full set of statuses as its filter list.
                    foreach (PurchaseOrderStatus purchaseOrderStatus in Enum.GetValues(typeof(PurchaseOrderStatus)))
                    {
                        arrayListOfFilters.Add(purchaseOrderStatus);
                    }

                    IView oView = oDA.GetView(ViewID.ToString());
                    // An id that finds no view falls back to the first view of type Others, if one
                    // exists.
                    if (oView == null) 
                    {
                        ArrayList alViews = oDA.GetAllViews(ViewTypes.Others);
                        if (alViews != null && alViews.Count > 0)
                            oView = (IView)alViews[0];
                    }

                    if (oView != null)
                    {
                        ClearFilter(oView);
                        //This is done on purpose. normally a scheduler order might be well as stock order
                        //but this is different
                        if (po.IsStock == false)
                        {
                            // For non-stock orders, items are loaded by part id and part sequence
                            // id together with the order's vendor.
                            oDA.GetSpecialOrderPartViewItems(oView, arrayListOfFilters, null, pPurchasedPart.PartID, pPurchasedPart.PartSequenceID, po.VendorID);
                        }
                        else
                        {
                            Guid defaultObjectId = Guid.Empty;
                            // Stock orders use the part id unless it is the empty GUID text or
                            // "0"; otherwise they use the item master id, under the same test.
                            // When both are unset, no fill call is made for this item.
                            if (pPurchasedPart.PartID != defaultObjectId.ToString() && pPurchasedPart.PartID != "0")
                            {
                                oDA.GetOrderPartViewItems(oView, pPurchasedPart.PartID, po.VendorID);
                            }
                            else if (pPurchasedPart.ItemMasterID != defaultObjectId.ToString() && pPurchasedPart.ItemMasterID !="0")
                            {
                                oDA.GetOrderPartViewItems(oView, pPurchasedPart.ItemMasterID, po.VendorID);
                            }
                        }

                        if(oView.ViewItems.Count>0)
                        {
                            // Only the first view item is used. Its XML is inserted with WriteRaw,
                            // so it goes into the Item element unescaped and is not checked by the
                            // writer.
                            w.WriteRaw(oView.ViewItems[0].GenerateXml(oView.Fields));
                        }
                    }
                    else
                    {
                        // The message is shown from inside the item loop, so an order with several
                        // items shows it once for each item.
                        ZALDETIABox.Show("There is no view associated with this report.\r\nPlease setup the report to have a valid view from Paperwork Setup", "Information");
                    }
                }

                // Closes the Item element, so the view XML above ends up as its last child.
                w.WriteEndElement();
            }
            w.WriteStartElement("TotalPartsCost");
            w.WriteString(totalPrice.ToString());
            w.WriteEndElement();
            // Closes Items, so TotalPartsCost is the last child of Items rather than a sibling of
            // it.
            w.WriteEndElement();

            //Add quote info if this is from quoted parts
            if(po.QuoteInfo!=null)
            {
                // QuoteInfo is written only when the order carries quote data; otherwise the
                // element is absent rather than empty.
                w.WriteStartElement("QuoteInfo");
                w.WriteStartElement("Client");
                w.WriteString(po.QuoteInfo.ClientName);
                w.WriteEndElement();
                w.WriteStartElement("ClientTerms");
                w.WriteString(po.QuoteInfo.ClientTerms);
                w.WriteEndElement();
                w.WriteStartElement("Project");
                w.WriteString(po.QuoteInfo.ProjectName);
                w.WriteEndElement();
                w.WriteStartElement("QuoteNumber");
                w.WriteString(po.QuoteInfo.QuoteNumber);
                w.WriteEndElement();
                w.WriteStartElement("QuoteName");
                w.WriteString(po.QuoteInfo.QuoteName);
                w.WriteEndElement();
                w.WriteStartElement("SalesPerson");
                w.WriteString(po.QuoteInfo.SalesPerson);
                w.WriteEndElement();
                w.WriteEndElement();
            }

            // TotalCost adds shipping only under the same threshold as ShippingCost. Example:
            // parts totalling 10 with shipping of 4.5 give 14.5; with shipping of -9999 the result
            // is 10.
            if (po.ShippingCost>-9999)
            {
                w.WriteStartElement("TotalCost");
                w.WriteString((totalPrice + po.ShippingCost).ToString());
                w.WriteEndElement();
            }
            else
            {
                w.WriteStartElement("TotalCost");
                w.WriteString(totalPrice.ToString());
                w.WriteEndElement();
            }

            w.WriteEndElement();
            w.Flush();
            // Closing the writer flushes it into the StringBuilder, so the fragment is complete
            // only after this call.
            w.Close();
            return sb.ToString();
        }

        // This function will create an xml file from a list of Purchased Part objects
        // This is used in Received Tab
        public static string CreateReportXmlForPurchasedPart(System.Collections.ArrayList POList,
                                            BaseDataAccess oDA,
                                            string Path,
                                            string ReportViewId)
        {
            // Follows the list overload of CreateReportXml but wraps received-part fragments in
            // PurchasedPartXMLs; the same rules on casting, file naming and the returned path
            // apply.
            string sXml = string.Empty;
            sXml += "<PurchasedPartXMLs>";
            PurchaseOrder oPO;

            for (int i = 0; i < POList.Count; i++)
            {
                oPO = (PurchaseOrder)POList[i];
                // Each order adds zero or more PurchasedPartXML elements, because only its
                // received parts are written.
                sXml += GenerateReportXmlForReceivedPart(oPO, oDA, ReportViewId);
            }

            sXml += "</PurchasedPartXMLs>";
            string name = System.Guid.NewGuid().ToString();
            string fullpath = Path + @"\" + name + ".xml";
            System.IO.StreamWriter sw = new System.IO.StreamWriter(fullpath, false);
            sw.Write(sXml);
            sw.Flush();
            sw.Close();
            sw = null;
            return fullpath;
        }

        /// <summary>
        /// Writes one PurchasedPartXML element for each purchased part whose status is Received, in
        /// the order of po.PurchasedParts, with no merging or sorting. Several top-level elements
        /// can go to one writer here, so this relies on the shared settings allowing fragment-level
        /// output.
        /// </summary>
        private static string GenerateReportXmlForReceivedPart(PurchaseOrder po, BaseDataAccess oDA, string ViewID)
        {
            // only the purchased parts that have been received are written
            StringBuilder sb = new StringBuilder();
            XmlWriter w = XmlWriter.Create(sb, CommonLibrary.XmlSettingHelper.GetSettings());
            double itemTotalCost = 0;
            int currentLineNumber = 0;
            int lineNumberDelta = 0;
            bool badOrder = true;
            
            foreach (PurchasedPart pPurchasedPart in po.PurchasedParts)
            {
                if (pPurchasedPart.Status == PurchasedPartStatusEnum.Received)
                {
                    w.WriteStartElement("PurchasedPartXML");
                    w.WriteStartElement("PurchaseOrderNumber");
                    // PurchaseOrderNumber is repeated in each element, so every received line in
                    // the combined file can be traced back to its order.
                    w.WriteString(po.PurchaseOrderNumber.ToString());
                    w.WriteEndElement();

                    w.WriteStartElement("PartID");
                    w.WriteString(pPurchasedPart.PartID.ToString());
                    w.WriteEndElement();
                    w.WriteStartElement("PartNumber");
                    w.WriteString(pPurchasedPart.PartNumber);
                    w.WriteEndElement();
                    w.WriteStartElement("Status");
                    w.WriteString(pPurchasedPart.Status.ToString());
                    w.WriteEndElement();
                    w.WriteStartElement("Cost");
                    w.WriteString(pPurchasedPart.Cost.ToString());
                    w.WriteEndElement();

                    if (pPurchasedPart.Status != PurchasedPartStatusEnum.Cancelled)
                    {
                        itemTotalCost += pPurchasedPart.Cost  * pPurchasedPart.Quantity;
                    }

                    w.WriteStartElement("Description");
                    //if the status is receive then we need to use the description that was stored
                    w.WriteString(pPurchasedPart.Description);
                    w.WriteEndElement();

                    w.WriteStartElement("Quantity");
                    w.WriteString(pPurchasedPart.Quantity.ToString());
                    w.WriteEndElement();
                    w.WriteStartElement("QuantityReceived");
                    w.WriteString(pPurchasedPart.QuantityReceived.ToString());
                    w.WriteEndElement();

                    //Writing all the line number here for the Report to display which are all other with a line number
                    w.WriteStartElement("LineNumber");
                    // Uses the same line-number rule as GenerateReportXml, applied to the
                    // unmerged, unsorted received parts; the state starts fresh for each order.
                    // Example: received parts with orders 0 and 1 are written as 1 and 2.
                    if (pPurchasedPart.PurchasedPartOrder == 0)
                    {
                        badOrder = false;
                    }

                    if (!badOrder)
                    {
                        if (currentLineNumber == pPurchasedPart.PurchasedPartOrder)
                        {
                            lineNumberDelta++;
                        }
                        else
                        {
                            lineNumberDelta = Convert.ToInt16(pPurchasedPart.PurchasedPartOrder.ToString()) + 1;
                        }
                        currentLineNumber = pPurchasedPart.PurchasedPartOrder;

                        w.WriteString(lineNumberDelta.ToString());
                    }
                    else
                    {
                        w.WriteString(pPurchasedPart.PurchasedPartOrder.ToString());
                    }
                    
                    w.WriteEndElement();
                    // Closes this part's PurchasedPartXML element, so the next received part
                    // starts a new top-level element.
                    w.WriteEndElement();
                }
            }
            
            w.Flush();
            w.Close();
            return sb.ToString();
        }
        #endregion
    }
}
