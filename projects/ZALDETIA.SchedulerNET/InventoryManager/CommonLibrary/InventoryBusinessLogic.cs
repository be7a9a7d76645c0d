/*
 * Turns a list of inventory items into a suspended quote with one line item master per item,
 * writes each line's IDs back to the internal requisition part, records an inventory transaction
 * for each line, and then locks the quote and sets it to pending. It also writes an item master to
 * a label XML string. CreateQuoteTransaction makes sure the application object has remote data
 * access before it adds the quote, and it calls ReplaceLineItemID to put each new line item ID
 * into that item's BOM XML. GetItemMasterLabelXml writes the flat item fields first, then
 * WriteItemLocationsXml, which nests WriteSubLocationsXml inside each location, and then
 * WriteVendorPartsXml.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Data;
using System.Linq;
using System.Text;
using System.Xml;

namespace ZALDETIA.InventoryManager.CommonLibrary
{
    /// <summary>
    /// Holds only static methods and keeps no state, so every call depends only on its arguments
    /// and the data access objects passed in.
    /// </summary>
    public class InventoryBusinessLogic
    {
        /// <summary>
        /// Returns the new quote's ID, or Guid.Empty as soon as an item's converted quantity is
        /// zero or less. Items ahead of that item have already been saved by then, and the quote
        /// itself was added before the loop. All per-item updates and the final status change go
        /// through one connection.
        /// </summary>
        public static Guid CreateQuoteTransaction(SchedulerNET.BaseDataAccess oDataAccess, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject, List<InventoryItem> oArrayList, string IRNumber, DateTime dtPlanCompletionDate, int branchID, int internalRequisitionID)
        {
            // The configuration IDs are turned into strings here and turned back into Guids
            // further down with new Guid, which throws FormatException unless the text is in a
            // Guid format.
            string clientID = oDataAccess.SchedulerConfiguration.ClientID.ToString();
            string configuratorID = oDataAccess.SchedulerConfiguration.ConfiguratorID.ToString();
            string configuratorVersion = oDataAccess.SchedulerConfiguration.ConfiguratorVersion.ToString();
            int pkVersion = oDataAccess.SchedulerConfiguration.PKVersion;

            TormeVex.Quotation.clsQuotation oQuote = new TormeVex.Quotation.clsQuotation();
            TormeVex.Quotation.clsQuoteHeader oQuoteHeader = new TormeVex.Quotation.clsQuoteHeader();
            // The header starts with empty XML. Only the quote-level fields below are filled in.
            oQuoteHeader.QuoteHeaderXML = "";
            oQuote.QuotationID = Guid.NewGuid();
            // Formatting to the short date string and parsing it back drops the time of day. For
            // example, 14:30 today becomes 00:00 today. The round trip uses the current culture
            // for both steps.
            oQuote.CreationDate = DateTime.Parse(DateTime.Now.ToShortDateString());
            oQuote.OrderDate = DateTime.Parse(DateTime.Now.ToShortDateString());
            // The expiration date is midnight of the next day, one calendar day after the creation
            // date.
            oQuote.ExpirationDate = DateTime.Parse(DateTime.Now.AddDays(1.0).ToShortDateString());
            oQuote.DateRequested = DateTime.Parse(DateTime.Now.ToShortDateString());

            var oPIT = new TormeVex.Quotation.PersonalInfoTag();
            oPIT.gUserID = oAppObject.User.UserID;
            oPIT.gMachineID = oAppObject.User.MachineID;

            oQuote.PIT = oPIT;
            oQuote.QuotationName = "InternalReq";
            oQuote.QuoteHeader = oQuoteHeader;
            oQuote.UserQuoteNumber = IRNumber;
            oQuote.DealerPONumber = IRNumber;
            oQuote.Status = TormeVex.Quotation.QuoteStatus.Suspended;
            // The quote is tied to the configured client. A client ID that is not in a Guid format
            // throws here, before anything is saved.
            oQuote.ClientID = new Guid(clientID);		//Client this quote belongs to
            // The empty ArrayList becomes an empty string array, so ExtraFields is an empty array
            // rather than null.
            ArrayList extraFieldsCollection = new ArrayList();

            oQuote.ExtraFields = (string[])extraFieldsCollection.ToArray(typeof(string));
            oQuote.ProjectName = "InternalRequisition";

            //Create RemoteDataAccess
            if (oAppObject.RemoteDataAccessSQL == null)
            {
                // Remote data access has to exist before AddQuote, AddSmartLineItemMaster and
                // LockQuoteExclusive are called on it below.
                oAppObject.CreateRemoteDataAccessSQL(true);
            }
            // The ship-date buffer is passed negated. A DateTime.MinValue result counts as no
            // usable date, and the ship date on the quote and on every line is then left unset.
            var planCompletionDate = oDataAccess.SafeSubtractDate(dtPlanCompletionDate, -1 * oDataAccess.SchedulerConfiguration.ShipDateBufferDays, 0);
            if (planCompletionDate != DateTime.MinValue)
            {
                oQuote.ShipDate = planCompletionDate;
            }
            // The quote is stored before any line item, because each line item master is saved
            // against this QuotationID.
            oAppObject.RemoteDataAccessSQL.AddQuote(oQuote);

            //Add Line Item
            int count = 1;
            // This one connection serves the requisition update, the inventory transaction for
            // every item and the final pending-status update. The using block disposes it on the
            // early return as well.
            using (var conn = oDataAccess.GetFENMEROConn())
            {
                for (int i = 0; i < oArrayList.Count; i++)
                {
                    InventoryItem oItem = (InventoryItem)oArrayList[i];
                    double orderQty = oItem.OrderedQuantity;
                    // When the item has units of measure, the first value is used as a conversion
                    // factor and the result is rounded up. For example, 2.5 ordered with a factor
                    // of 3 gives 7.5, which becomes 8. With no units the quantity stays as ordered
                    // and is not rounded.
                    if (oItem.UnitsOfMeasure.Any())
                    {
                        double conversionFactor = oItem.UnitsOfMeasure.Values.First();
                        orderQty = orderQty * conversionFactor;
                        orderQty = Math.Ceiling(orderQty);
                    }

                    // Line items hold float quantities, so the rounded double is narrowed here and
                    // the check below runs on the narrowed value.
                    float orderedQty = (float)orderQty;
                    if (orderedQty <= 0)
                    {
                        return Guid.Empty;
                    }
                    TormeVex.Quotation.clsLineItemMaster oLineMaster = new TormeVex.Quotation.clsLineItemMaster();
                    // Master numbers go 100, 200, 300 for the first, second and third item,
                    // because count starts at 1 and goes up only after a master is saved.
                    oLineMaster.Number = count * 100;
                    oLineMaster.UnitConfiguration = oItem.MultilevelBOM;
                    oLineMaster.Description = oItem.Description;
                    oLineMaster.LineItemMasterID = Guid.NewGuid();
                    oLineMaster.LineItemMasterName = oItem.Code;
                    oLineMaster.Quantity = orderedQty;
                    // The configurator IDs are parsed from their strings again for every item. All
                    // masters carry the same configurator and product knowledge version.
                    oLineMaster.ConfiguratorID = new Guid(configuratorID);
                    oLineMaster.ConfiguratorVersion = new Guid(configuratorVersion);
                    oLineMaster.ProductKnowledgeVer = pkVersion;

                    TormeVex.Quotation.clsLineItem oLine = new TormeVex.Quotation.clsLineItem();
                    // Each master gets exactly one line item, numbered 1, with the same quantity
                    // and description as the master.
                    oLine.ConfiguratorType = TormeVex.ConfiguratorTypes.CSharp;
                    oLine.Description = oItem.Description;
                    oLine.LineItemID = Guid.NewGuid();
                    oLine.LineItemQuantity = orderedQty;
                    oLine.Quantity = orderedQty;
                    oLine.ProductCode = oItem.Code;
                    oLine.Number = 1;
                    if (planCompletionDate != DateTime.MinValue)
                    {
                        oLine.ShipDate = planCompletionDate;
                    }

                    // The BOM is rewritten only when it has content. It has to happen after
                    // LineItemID is assigned, so that the BOM refers to the line created here.
                    if (oLineMaster.UnitConfiguration != null && oLineMaster.UnitConfiguration.Length > 0)
                    {
                        oLineMaster.UnitConfiguration = ReplaceLineItemID(oLineMaster.UnitConfiguration, oLine.LineItemID);
                    }

                    // The line is attached to the master before the master is saved, so that it is
                    // saved together with the master.
                    oLineMaster.AddLineItem(oLine);

                    oAppObject.RemoteDataAccessSQL.AddSmartLineItemMaster(oQuote.QuotationID, oLineMaster, Guid.Empty, false, null, null, null);

                    count++;

                    // The new line item ID and master ID are written back to the requisition part
                    // on the shared connection. This ties the part to its place on the quote.
                    oDataAccess.UpdateInternalRequisitionPartLineItemID(IRNumber, oItem, oLine.LineItemID, oLineMaster.LineItemMasterID, conn);

                    // Every quantity passed to the transaction is zero except on-ordered, which
                    // carries the ordered quantity. With the 2.5 × 3 example above, the
                    // transaction gets 8 on order and 0 for the rest.
                    double quantityToRemoveFromRes = 0;
                    double onHandQty = 0;
                    double availableQty = 0;
                    double committedQty = 0;
                    double WIPQty = 0;
                    double onOrderedQty = orderedQty;
                    double scrapQty = 0;

                    // The transaction carries the line and master IDs, the user, the
                    // InternalRequisition document type and the requisition ID, so that it can be
                    // traced back to this quote line.
                    oDataAccess.UpdateItemLocationAndInventoryTransaction(oItem.ItemID, branchID, quantityToRemoveFromRes, onHandQty, availableQty, committedQty, WIPQty, onOrderedQty, scrapQty, string.Format("Ordering internal requisition"), null, null, null, null, oLine.LineItemID, oLineMaster.LineItemMasterID, null, null, null,
                        oAppObject.User.UserID, null, InventoryTransactionDocType.InternalRequisition, TransactionSources.InventoryManager, conn, internalRequisitionId: internalRequisitionID);
                }
                // The quote is locked only after every line has been added, and only then is its
                // status moved from suspended to pending on the shared connection. The early
                // return skips both steps.
                oAppObject.RemoteDataAccessSQL.LockQuoteExclusive(oQuote.QuotationID, Guid.Empty);
                oDataAccess.UpdateQuoteStatusToPending(oQuote.QuotationID.ToString(), conn);
            }
            return oQuote.QuotationID;
        }

        /// <summary>
        /// Parses the BOM XML, finds the LineItemBOMs element directly under the root, and sets the
        /// first attribute of that element's first child to the line item ID. The code relies on
        /// that attribute being first. Malformed XML throws. If there is no LineItemBOMs element,
        /// or it has no child, the document is written back out with its content unchanged.
        /// </summary>
        private static string ReplaceLineItemID(string multiLevelBOM, Guid lineItemID)
        {
            var xmlDoc = new XmlDocument();
            // With the resolver set to null, LoadXml does not fetch external DTDs or entities that
            // the BOM text refers to.
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(multiLevelBOM);
            // The path has no slash prefix, so SelectSingleNode matches only a direct child of the
            // root and not deeper elements.
            var lineItemBoms = xmlDoc.DocumentElement.SelectSingleNode("LineItemBOMs");
            if (lineItemBoms != null)
            {
                var lineItemBom = lineItemBoms.FirstChild;
                if (lineItemBom != null)
                {
                    // For example, if the first child looks like <LineItemBOM ID="…">, its first
                    // attribute gets the new Guid in the default "D" format.
                    lineItemBom.Attributes[0].Value = lineItemID.ToString();
                }
            }
            // OuterXml reserializes the whole document, so whitespace and formatting may differ
            // from the input even when nothing was replaced.
            return xmlDoc.OuterXml;
        }

        /// <summary>
        /// Writes one ItemMaster root element with a fixed order of child elements. Several element
        /// names differ from the property they come from: Location comes from BinLocation,
        /// Purchased from Purchase, LeadTime from PurchaseLeadTime, MinReorderPoint from
        /// QtyBelowReorderPoint, and AllowDecimal from AllowDecimalInResellQty. Anything that reads
        /// this XML depends on those names. Numbers and dates are written with ToString under the
        /// current culture.
        /// </summary>
        public static string GetItemMasterLabelXml(InventoryItem itemMaster, List<SchedulerNET.SubLocationForItem> sublocations)
        {
            var result = new StringBuilder();
            // The writer appends into the StringBuilder using the shared settings helper, so
            // declaration and indentation follow those settings.
            using (var xmlWriter = XmlWriter.Create(result, TormeVex.XmlSettingHelper.GetSettings()))
            {
                xmlWriter.WriteStartElement("ItemMaster");
                xmlWriter.WriteStartElement("Group");
                // XmlWriter writes a null string as an empty text node, so a null text field gives
                // an empty element rather than an exception.
                xmlWriter.WriteString(itemMaster.GroupName);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ItemID");
                xmlWriter.WriteString(itemMaster.ItemID.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Code");
                xmlWriter.WriteString(itemMaster.Code);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Category");
                xmlWriter.WriteString(itemMaster.Category);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Description");
                xmlWriter.WriteString(itemMaster.Description);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("PurchaseDescription1");
                xmlWriter.WriteString(itemMaster.PurchaseDescription1);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("PurchaseDescription2");
                xmlWriter.WriteString(itemMaster.PurchaseDescription2);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ItemMasterDescription");
                xmlWriter.WriteString(itemMaster.ItemMasterDescription);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ItemType");
                xmlWriter.WriteString(itemMaster.ItemType.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Location");
                xmlWriter.WriteString(itemMaster.BinLocation);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Cost");
                xmlWriter.WriteString(itemMaster.Cost.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("CostMethod");
                xmlWriter.WriteString(itemMaster.CostMethod.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Resell");
                xmlWriter.WriteString(itemMaster.Resell.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ResellPrice");
                xmlWriter.WriteString(itemMaster.ResellPrice.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ResellLeadTime");
                xmlWriter.WriteString(itemMaster.ResellLeadTime.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("AllowDecimal");
                xmlWriter.WriteString(itemMaster.AllowDecimalInResellQty.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Manufactured");
                xmlWriter.WriteString(itemMaster.Manufactured.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Purchased");
                xmlWriter.WriteString(itemMaster.Purchase.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SpecialOrder");
                xmlWriter.WriteString(itemMaster.SpecialOrder.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("InventoryMethod");
                xmlWriter.WriteString(itemMaster.InventoryMethod.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Perpetual");
                xmlWriter.WriteString(itemMaster.Perpetual.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("HasOwner");
                xmlWriter.WriteString(itemMaster.HasOwner.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Owner");
                xmlWriter.WriteString(itemMaster.OwnerName);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("MultilevelBOM");
                // The multilevel BOM XML is written as escaped text inside its element, not as
                // nested markup.
                xmlWriter.WriteString(itemMaster.MultilevelBOM);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("LeadTime");
                xmlWriter.WriteString(itemMaster.PurchaseLeadTime.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("UnitOfStock");
                xmlWriter.WriteString(itemMaster.UnitOfStock);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("WasteFactor");
                xmlWriter.WriteString(itemMaster.WasteFactor.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Weight");
                xmlWriter.WriteString(itemMaster.Weight.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ExtraField1");
                xmlWriter.WriteString(itemMaster.ExtraField1);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ExtraField2");
                xmlWriter.WriteString(itemMaster.ExtraField2);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Planner");
                xmlWriter.WriteString(itemMaster.Planner);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("MinReorderPoint");
                xmlWriter.WriteString(itemMaster.QtyBelowReorderPoint.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("UnitOfResell");
                xmlWriter.WriteString(itemMaster.UnitOfResell);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ResellConversionFactor");
                xmlWriter.WriteString(itemMaster.RUOMConversionFactor.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("UnitOfPurchase");
                xmlWriter.WriteString(itemMaster.UnitOfPurchase);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("PurchaseConversionFactor");
                xmlWriter.WriteString(itemMaster.PUOMConversionFactor.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Length");
                xmlWriter.WriteString(itemMaster.Length.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Volume");
                xmlWriter.WriteString(itemMaster.Volume.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Class");
                xmlWriter.WriteString(itemMaster.Class);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Taxable");
                xmlWriter.WriteString(itemMaster.Taxable.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SuggestedOrderDate");
                // DateTime.MinValue marks an unset suggested order date. The element is still
                // written, but it is empty. A set date uses the short date format without a time.
                if (itemMaster.SuggestedOrderDate == DateTime.MinValue)
                {
                    xmlWriter.WriteString("");
                }
                else
                {
                    xmlWriter.WriteString(itemMaster.SuggestedOrderDate.ToShortDateString());
                }
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("LotStockDepletionType");
                xmlWriter.WriteString(itemMaster.LotStockDepletionType.ToString());
                xmlWriter.WriteEndElement();
                // Unlike SuggestedOrderDate, this optional element and the three after it are left
                // out entirely when unset. ObsoleteDate and CostingCutoffDate use the full
                // ToString, so they include the time.
                if (itemMaster.ObsoleteDate != DateTime.MinValue)
                {
                    xmlWriter.WriteStartElement("ObsoleteDate");
                    xmlWriter.WriteString(itemMaster.ObsoleteDate.ToString());
                    xmlWriter.WriteEndElement();
                }

                // Only a positive ID counts as a replacement. Zero or negative leaves the element
                // out.
                if (itemMaster.ReplacementItemMasterID > 0)
                {
                    xmlWriter.WriteStartElement("ReplacementItemMasterID");
                    xmlWriter.WriteString(itemMaster.ReplacementItemMasterID.ToString());
                    xmlWriter.WriteEndElement();
                }

                if (itemMaster.CostingCutoffDate != DateTime.MinValue)
                {
                    xmlWriter.WriteStartElement("CostingCutoffDate");
                    xmlWriter.WriteString(itemMaster.CostingCutoffDate.ToString());
                    xmlWriter.WriteEndElement();
                }

                // decimal.MinValue marks that no temporary cost has been set.
                if (itemMaster.CostingNoLotTemporaryCost != decimal.MinValue)
                {
                    xmlWriter.WriteStartElement("CostingNoLotTemporaryCost");
                    xmlWriter.WriteString(itemMaster.CostingNoLotTemporaryCost.ToString());
                    xmlWriter.WriteEndElement();
                }

                // Locations come before Vendors inside ItemMaster. Both helpers write into the
                // open root element, so they must run before it is closed on the next line.
                WriteItemLocationsXml(itemMaster, sublocations, xmlWriter);
                WriteVendorPartsXml(itemMaster, xmlWriter);
                xmlWriter.WriteEndElement();
                // The writer is flushed before the builder is read, so that all buffered output is
                // in the StringBuilder. The builder is read after the using block ends.
                xmlWriter.Flush();
                xmlWriter.Close();
            }
            return result.ToString();
        }

        /// <summary>
        /// Always writes a Vendors element. It is empty when the item has no vendor parts. Each
        /// vendor gets its name, part number, description and cost, in that order.
        /// </summary>
        private static void WriteVendorPartsXml(InventoryItem itemMaster, XmlWriter xmlWriter)
        {
            xmlWriter.WriteStartElement("Vendors");

            // The foreach casts each entry to VendorPart, so an entry of another type throws
            // InvalidCastException.
            foreach (VendorPart vendorPart in itemMaster.VendorParts)
            {
                xmlWriter.WriteStartElement("Vendor");
                xmlWriter.WriteStartElement("Name");
                xmlWriter.WriteString(vendorPart.VendorName);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("PartNumber");
                xmlWriter.WriteString(vendorPart.VendorPartNumber);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Description");
                xmlWriter.WriteString(vendorPart.VendorPartDescription);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Cost");
                xmlWriter.WriteString(vendorPart.Cost.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteEndElement();
            }
            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Always writes a Locations element, with one Location per item location. Each location
        /// holds its quantities, accounts and reorder settings, followed by its own sub-locations.
        /// The sub-location list is scanned once per location, so a null list throws as soon as
        /// there is at least one location.
        /// </summary>
        private static void WriteItemLocationsXml(InventoryItem itemMaster, List<SchedulerNET.SubLocationForItem> subLocations, XmlWriter xmlWriter)
        {
            xmlWriter.WriteStartElement("Locations");

            foreach (var oItemLocation in itemMaster.ItemLocations)
            {
                xmlWriter.WriteStartElement("Location");
                xmlWriter.WriteStartElement("Name");
                xmlWriter.WriteString(oItemLocation.Branch);
                xmlWriter.WriteEndElement();

                // Each quantity is written as the location holds it. Nothing is added up or
                // checked across the quantities here.
                xmlWriter.WriteStartElement("AvailableQuantity");
                xmlWriter.WriteString(oItemLocation.AvailableQuantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("OnHandQuantity");
                xmlWriter.WriteString(oItemLocation.QuantityOnHand.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("CommittedQuantity");
                xmlWriter.WriteString(oItemLocation.CommittedQuantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("WIPQuantity");
                xmlWriter.WriteString(oItemLocation.WIPQuantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("OrderedQuantity");
                xmlWriter.WriteString(oItemLocation.QuantityOnOrdered.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ScrapQuantity");
                xmlWriter.WriteString(oItemLocation.ScrapQuantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ParentBranch");
                xmlWriter.WriteString(oItemLocation.ParentBranch);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("BinLocation");
                xmlWriter.WriteString(oItemLocation.BinLocation);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("GLAcct");
                xmlWriter.WriteString(oItemLocation.GLAccountNumber);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("FixedReorderQuantity");
                xmlWriter.WriteString(oItemLocation.FixedReorderQuantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("UsagePerWeek");
                xmlWriter.WriteString(oItemLocation.UsagePerWeek.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ReorderPoint");
                xmlWriter.WriteString(oItemLocation.ReorderPoint.ToString());
                xmlWriter.WriteEndElement();

                // The element is named MinimumReorderPoint but holds MinimumReorderQuantity.
                xmlWriter.WriteStartElement("MinimumReorderPoint");
                xmlWriter.WriteString(oItemLocation.MinimumReorderQuantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("DefaultLocation");
                xmlWriter.WriteString(oItemLocation.DefaultLocation.ToString());
                xmlWriter.WriteEndElement();

                // A sub-location is placed under this location when its LocationID equals the
                // location's BranchID. For example, sub-locations with LocationID 3 appear only
                // under the location whose BranchID is 3. Sub-locations that match no branch are
                // not written at all.
                WriteSubLocationsXml(subLocations.Where(x => x.LocationID == oItemLocation.BranchID), xmlWriter);

                xmlWriter.WriteEndElement();
            }

            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Always writes a SubLocations element, which is empty when nothing matched. Deleted
        /// sub-locations are included too, with IsDeleted showing their state, so filtering them
        /// out is left to the reader.
        /// </summary>
        static void WriteSubLocationsXml(IEnumerable<SchedulerNET.SubLocationForItem> sublocations, XmlWriter xmlWriter)
        {
            xmlWriter.WriteStartElement("SubLocations");

            foreach (var subLocation in sublocations)
            {
                xmlWriter.WriteStartElement("SubLocation");
                xmlWriter.WriteStartElement("ID");
                xmlWriter.WriteString(subLocation.ID.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Name");
                xmlWriter.WriteString(subLocation.Name);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Code");
                xmlWriter.WriteString(subLocation.Code);
                xmlWriter.WriteEndElement();

                // Quantity, BackflushOrder and BackflushPriority are written with ToString under
                // the current culture, the same as the item-level numbers.
                xmlWriter.WriteStartElement("Quantity");
                xmlWriter.WriteString(subLocation.Quantity.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("BackflushOrder");
                xmlWriter.WriteString(subLocation.BackflushOrder.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("BackflushPriority");
                xmlWriter.WriteString(subLocation.BackflushPriority.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("IsDeleted");
                xmlWriter.WriteString(subLocation.IsDeleted.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteEndElement();
            }
            xmlWriter.WriteEndElement();
        }
    }
}
