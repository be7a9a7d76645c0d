/*
 * Builds the column sets for shipping grids. Three factories each return a fresh view marked as
 * default: a general layout of 27 columns, a dealer layout of 24, and a packing slip layout whose
 * length depends on a dealer flag. GetAvailableFields assembles the full pickable list from fixed
 * entries plus parts that depend on two configuration objects, either of which may be null. The
 * configuration decides the return column's caption, the internal shipment columns, the
 * special-order part columns for dealer systems, and one or two note columns per configured quote
 * note.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZALDETIA.SchedulerNET;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.View
{
    /// <summary>Defines a grid view for shipping callers</summary>
    public class ShippingView : BaseView
    {

        /// <summary>Create a new ShippingView</summary>
        public ShippingView()
        {
            // Only the view type is stored; the factories below set identity and columns
            // afterwards.
            m_eViewType = ViewTypes.Shipping;
        }

        /// <summary>Create a default shipping grid view.</summary>
        /// <returns>ShippingView with appropriate fields for the customer.</returns>
        public static ShippingView GenerateDefaultView()
        {
            // Each call creates a new view, so a caller may change the returned layout without
            // affecting later calls.
            ShippingView oView = new ShippingView();

            // All three factories use ID 0 and the name Default. The general and packing slip
            // layouts even share the description Default View, so only their columns distinguish
            // them.
            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            oView.Default = true;
            // Clear before adding so the resulting column list is exactly the Add calls that
            // follow, in that order.
            oView.Fields.Clear();

            // The general layout uses the integer form of the quote number, while the dealer and
            // packing slip layouts use the string form.
            oView.Fields.Add(TableQuotes.QuoteNum_Int());
            oView.Fields.Add(TableNone.WONum());
            oView.Fields.Add(TableNone.ManufacturingStatus());
            oView.Fields.Add(TableWorkOrders.PlanCompletionDate());
            oView.Fields.Add(TableWorkOrders.CompletedDate());
            oView.Fields.Add(TableWorkOrders.PlanShipDate());
            oView.Fields.Add(TableWorkOrders.ShipDate());
            oView.Fields.Add(TableWorkOrders.LoadDate());
            oView.Fields.Add(TableShipments.ShipmentNum());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingName());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingAddress1());
            oView.Fields.Add(TableWorkOrders.IsInvoiced());
            oView.Fields.Add(TableLineItems.Qty());
            oView.Fields.Add(TableLineItems.InvoicedQty());
            oView.Fields.Add(TableClients.ClientName());
            oView.Fields.Add(TableClients.BillName());
            // Credit hold appears here and in the packing slip layout but not in the dealer
            // layout.
            oView.Fields.Add(TableClients.CreditHold());
            oView.Fields.Add(TableWorkOrders.DropNum());
            oView.Fields.Add(TableLineItemMaster.Number());
            oView.Fields.Add(TableLineItems.SplitFlag());
            oView.Fields.Add(TableLineItems.ConfiguratorType());
            oView.Fields.Add(TableWorkOrders.Qty());
            oView.Fields.Add(TableWorkOrders.ShippingMethod());
            oView.Fields.Add(TableWorkOrders.ShippingZone());
            // The work order window count, the line item window count and the total window count
            // are kept as three separate columns at the end of this layout.
            oView.Fields.Add(TableWorkOrders.WindowCount());
            oView.Fields.Add(TableLineItems.WindowCount());
            oView.Fields.Add(TableNone.TotalWindowCount());

            return oView;
        }

        /// <summary>Create a default shipping grid view for a dealer.</summary>
        /// <returns>ShippingView with appropriate fields for the dealer.</returns>
        public static ShippingView GenerateDefaultDealerView()
        {
            // Same construction steps as GenerateDefaultView, with a different description and
            // column set.
            ShippingView oView = new ShippingView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default Dealer View";
            oView.Default = true;
            oView.Fields.Clear();

            // Compared with the general layout, this one leads with the string quote number, line
            // item master number and work order number. It adds the purchase order number and last
            // received date from part sequences and drops credit hold and the window counts.
            oView.Fields.Add(TableQuotes.QuoteNum_String());
            oView.Fields.Add(TableLineItemMaster.Number());
            oView.Fields.Add(TableWorkOrders.Number());
            oView.Fields.Add(TableNone.ManufacturingStatus());
            oView.Fields.Add(TablePartSeq.PONum());
            oView.Fields.Add(TablePartSeq.LastReceivedDate());
            oView.Fields.Add(TableWorkOrders.PlanShipDate());
            oView.Fields.Add(TableWorkOrders.ShipDate());
            oView.Fields.Add(TableWorkOrders.LoadDate());
            oView.Fields.Add(TableShipments.ShipmentNum());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingName());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingAddress1());
            oView.Fields.Add(TableWorkOrders.IsInvoiced());
            oView.Fields.Add(TableLineItems.Qty());
            oView.Fields.Add(TableLineItems.InvoicedQty());
            oView.Fields.Add(TableClients.ClientName());
            oView.Fields.Add(TableClients.BillName());
            oView.Fields.Add(TableWorkOrders.DropNum());
            oView.Fields.Add(TableWorkOrders.ShippingMethod());
            oView.Fields.Add(TableWorkOrders.ShippingZone());
            // Sales person, both customer prices and work order location close the dealer layout;
            // none of these four is in the general layout.
            oView.Fields.Add(TableQuoteHeaderXML.SalesPerson());
            oView.Fields.Add(TableLineItems.CustomerPrice());
            oView.Fields.Add(TableLineItems.CustomerExtendedPrice());
            oView.Fields.Add(TableWorkOrders.Location());
            
            return oView;
        }

        /// <summary>Create a default shipping grid view for packing slips.</summary>
        /// <returns>ShippingView with appropriate fields for packing slips</returns>
        public static ShippingView GenerateDefaultViewPackingSlip(bool DealerSystem)
        {
            // Every column but a seven-column dealer block is the same in both variants, and that
            // block is inserted before the final shipped-quantity column only when DealerSystem is
            // true.
            ShippingView oView = new ShippingView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            oView.Default = true;
            oView.Fields.Clear();

            // Add default columns
            oView.Fields.Add(TableQuotes.QuoteNum_String());
            // The colN notes are 1-based positions in Fields, counting the quote number as col1;
            // CustomerNum is the fourth Add, hence col4. Inserting or removing an Add above an
            // annotated line shifts every later position and leaves those notes stale.
            oView.Fields.Add(TableClients.BillName());
            oView.Fields.Add(TableNone.ManufacturingStatus());
            oView.Fields.Add(TableClients.CustomerNum()); //col4
            oView.Fields.Add(TableClients.CreditHold()); //col5
            oView.Fields.Add(TableLineItems.Number()); //col6
            oView.Fields.Add(TableLineItemMaster.Number());
            oView.Fields.Add(TableNone.WONum());
            oView.Fields.Add(TableLineItems.Series());
            oView.Fields.Add(TableWorkOrders.ShipDate());
            oView.Fields.Add(TableQuotes.RequestedDate());
            oView.Fields.Add(TableWorkOrders.CompletedDate()); //col12
            oView.Fields.Add(TableQuotes.OrderDate()); //col13
            oView.Fields.Add(TableLineItems.Qty()); //col14

            // CustomerPONum sits at position 15, which is why Warehouse on the next line is col16.
            oView.Fields.Add(TableQuoteHeaderXML.CustomerPONum());
            oView.Fields.Add(TableLineItems.Warehouse()); //col16
            oView.Fields.Add(TableWorkOrders.ContainerCode());
            oView.Fields.Add(TableQuotes.QuoteHeader()); //col 18
            oView.Fields.Add(TableQuoteHeaderXML.ShippingName()); //col19
            oView.Fields.Add(TableQuoteHeaderXML.ShippingAddress1()); //col20
            oView.Fields.Add(TableQuoteHeaderXML.ShippingAddress2()); //col21
            oView.Fields.Add(TableQuoteHeaderXML.ShippingAddress3()); //col22
            oView.Fields.Add(TableQuoteHeaderXML.ShippingCity()); //col23
            oView.Fields.Add(TableQuoteHeaderXML.ShippingState()); //col24
            oView.Fields.Add(TableQuoteHeaderXML.ShippingZip()); //col25
            oView.Fields.Add(TableQuoteHeaderXML.ShippingPhone()); //col26
            oView.Fields.Add(TableQuoteHeaderXML.ShippingFax()); //col27
            oView.Fields.Add(TableQuoteHeaderXML.ShippingDockNumber());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingDriverName());
            oView.Fields.Add(TableLineItems.Description()); //col30
            oView.Fields.Add(TableLineItems.TotalDealerDue()); //col31
            oView.Fields.Add(TableLineItems.Room());
            oView.Fields.Add(TableWorkOrders.DropNum());
            // ID stays at position 34 in both variants because the dealer-only block comes after
            // all of the fixed columns.
            oView.Fields.Add(TableLineItems.ID()); //col34
            oView.Fields.Add(TableWorkOrders.WOLoadedQty());
            oView.Fields.Add(TableLineItems.DrawingComp());
            oView.Fields.Add(TableLineItems.Drawing());
            oView.Fields.Add(TableLineItemMaster.DrawingComp());
            oView.Fields.Add(TableLineItemMaster.Drawing());
            oView.Fields.Add(TableLineItems.ExtraDataXML());
            oView.Fields.Add(TableWorkOrders.ShippingMethod());
            oView.Fields.Add(TableWorkOrders.ShippingZone());
            oView.Fields.Add(TableWorkOrders.WOGroupID());
            oView.Fields.Add(TableWorkOrders.PlanShipDate());
            oView.Fields.Add(TableLineItems.TrackingNum());
            oView.Fields.Add(TableWorkOrders.WorkOrderComment());
            // Sales person is the last fixed column, at position 47.
            oView.Fields.Add(TableQuoteHeaderXML.SalesPerson());

            // With DealerSystem true, positions 48 to 54 hold the PO vendor, PO expected date,
            // last and actual received dates, PO number and the two customer prices.
            if (DealerSystem)
            {
                oView.Fields.Add(TablePartSeq.POVendor());
                oView.Fields.Add(TablePartSeq.POExpectedDate());
                oView.Fields.Add(TablePartSeq.LastReceivedDate());
                oView.Fields.Add(TablePartSeq.ActualReceivedDate());
                oView.Fields.Add(TablePartSeq.PONum());
                oView.Fields.Add(TableLineItems.CustomerPrice());
                oView.Fields.Add(TableLineItems.CustomerExtendedPrice());
            }

            // Added after the conditional block so quantity shipped is always the last column:
            // position 48 for a non-dealer system and 55 for a dealer system.
            oView.Fields.Add(TableWorkOrders.QtyShipped());

            return oView;
        }

        /// <summary>Returns a list of the shipping view fields the given user can view.</summary>
        /// <returns>List of shipping view fields</returns>
        public static List<ViewField> GetAvailableFields(SchedulerConfiguration SchedulerConfig, clsApplicationConfiguration AppConfig)
        {
            // Built step by step rather than as one initialiser because several groups are added
            // only when configuration conditions hold.
            List<ViewField> GridFields = new List<ViewField>();

            //needs an entry for every shipping grid field here
            GridFields.Add(TableWorkOrders.ActualCompletionDate());
            GridFields.Add(TableWorkOrders.Area());
            GridFields.Add(TableBackOrder.BackOrderComment());
            GridFields.Add(TableBackOrder.BackOrderDate());
            GridFields.Add(TableBackOrder.BackOrdered());
            GridFields.Add(TableBackOrder.BackOrderReason());
            GridFields.Add(TableClients.BillName());
            GridFields.Add(TableLineItems.CategoryCode());
            GridFields.Add(TableClients.CustomerNum());
            GridFields.Add(TableClients.ClientName());
            GridFields.Add(TableClients.UsedForTesting());
            GridFields.Add(TableWorkOrders.CompletedDate());
            GridFields.Add(TableLineItems.CompletedQty());
            GridFields.Add(TableLineItems.ConfiguratorType());
            GridFields.Add(TableWorkOrders.ContainerCode());
            GridFields.Add(TableClients.CreditHold());
            GridFields.Add(TableLineItems.Category1());
            GridFields.Add(TableLineItems.Category2());
            GridFields.Add(TableLineItems.Category3());
            GridFields.Add(TableLineItems.Category4());
            GridFields.Add(TableLineItems.Category5());
            // Whatever TableQuoteHeaderXML.GetConfigurableViewFields returns is spliced in here,
            // between the five category columns and the description.
            GridFields.AddRange(TableQuoteHeaderXML.GetConfigurableViewFields());
            GridFields.Add(TableLineItems.Description());
            GridFields.Add(TableLineItems.Drawing());
            GridFields.Add(TableLineItemMaster.Drawing());
            GridFields.Add(TableLineItems.DrawingComp());
            GridFields.Add(TableLineItemMaster.DrawingComp());
            GridFields.Add(TableWorkOrders.DropNum());
            GridFields.Add(TableLineItems.ExtraDataXML());
            GridFields.Add(TableQuotes.FOB());
            GridFields.Add(TableQuotes.ShippingBranch());
            GridFields.Add(TableLineItems.ManufacturingBranch());
            GridFields.Add(TableNone.HasBOM());
            GridFields.Add(TableLineItems.IntegrationID());
            GridFields.Add(TableQuotes.IntegrationStatus());
            GridFields.Add(TableNone.InvoicedDate());
            GridFields.Add(TableLineItems.InvoicedQty());
            GridFields.Add(TableWorkOrders.IsInvoiced());
            GridFields.Add(TableNone.IsLoaded());
            GridFields.Add(TableLineItems.ID());
            // Line item ID, work order ID and the work order Index are offered as three separate
            // columns.
            GridFields.Add(TableWorkOrders.ID());
            GridFields.Add(TableWorkOrders.Index());
            GridFields.Add(TableContactXML.JobName());
            GridFields.Add(TableLineItems.LineItemSKUDescription());
            GridFields.Add(TableLineItems.LineItemSKUNumber());
            GridFields.Add(TableLineItemMaster.LineItemMasterSKUDescription());
            GridFields.Add(TableLineItemMaster.LineItemMasterSKUNumber());
            GridFields.Add(TableWorkOrders.LIQty());
            GridFields.Add(TableLineItems.LeadTime());
            GridFields.Add(TableWorkOrders.LoadDate());
            GridFields.Add(TableLineItems.LoadedQty());
            GridFields.Add(TableLineItems.Location());
            GridFields.Add(TableWorkOrders.Location());
            GridFields.Add(TableWorkOrders.SubLocation());
            GridFields.Add(TableWorkOrders.ManifestPrinted());
            GridFields.Add(TableNone.ManufacturingStatus());
            GridFields.Add(TableItemMaster.ManufacturedType());
            GridFields.Add(TableQuoteHeaderXML.MarkCarton());
            GridFields.Add(TableWorkOrders.Notes());
            GridFields.Add(TableLineItems.Number());
            GridFields.Add(TableLineItemMaster.Number());
            GridFields.Add(TableQuotes.Number());
            GridFields.Add(TableQuoteHeaderXML.OrderedBy());
            GridFields.Add(TableQuoteHeaderXML.OrderTakenBy());
            GridFields.Add(TableQuotes.OrderDate());
            GridFields.Add(TableWorkOrders.PackagingID());
            GridFields.Add(TableWorkOrders.PackagingName());
            GridFields.Add(TableWorkOrders.PackagingWeight());
            GridFields.Add(TableWorkOrders.PackingSlipPrinted());
            GridFields.Add(TableQuotes.PayTerms());
            GridFields.Add(TableLineItemMaster.PKVersion());
            GridFields.Add(TableWorkOrders.PlanCompletionDate());
            GridFields.Add(TableWorkOrders.PlanShipDate());
            GridFields.Add(TableQuoteHeaderXML.CustomerPONum());
            GridFields.Add(TableLineItems.ProductCode());
            GridFields.Add(TableQuotes.ProjectName());
            GridFields.Add(TableLineItems.PurchasingLeadTime());
            GridFields.Add(TableLineItems.PurchasingStatus());
            GridFields.Add(TableLineItems.Qty());
            GridFields.Add(TableWorkOrders.Qty());
            GridFields.Add(TableQuotes.QuoteHeader());
            GridFields.Add(TableQuotes.QuoteID());
            GridFields.Add(TableQuotes.QuoteName());
            GridFields.Add(TableQuotes.QuoteNum_Int());
            GridFields.Add(TableQuotes.RequestedDate());
            // The return column takes its caption from the scheduler configuration when one is
            // supplied, and falls back to the literal Return when SchedulerConfig is null.
            GridFields.Add(TableLineItemMaster.Return((SchedulerConfig != null)? SchedulerConfig.ReturnDisplayName : "Return"));
            GridFields.Add(TableLineItems.Room());
            GridFields.Add(TableWorkOrders.RoutingsXML());
            GridFields.Add(TableWorkOrders.RoutingsXMLComp());
            // Rush and the three rework columns come from TableNone, as do WONum and
            // ManufacturingStatus elsewhere in this list.
            GridFields.Add(TableNone.Rush());
            GridFields.Add(TableNone.Rework());
            GridFields.Add(TableNone.ReworkReasonCode());
            GridFields.Add(TableNone.ReworkComment());
            GridFields.Add(TableQuoteHeaderXML.SalesPerson());
            GridFields.Add(TableWorkOrders.ShipDate());
            GridFields.Add(TableShipments.ShipmentDockNumber());
            GridFields.Add(TableShipments.ShipmentDriverName());
            GridFields.Add(TableShipments.ShipmentName());
            GridFields.Add(TableShipments.ShipmentNum());
            GridFields.Add(TableShipments.ShpShipDate());
            GridFields.Add(TableShipments.ShpLoadDate());
            // The six internal shipment columns need both a non-null SchedulerConfig and its
            // InternalShipments flag; a null configuration just omits them.
            if (SchedulerConfig != null && SchedulerConfig.InternalShipments)
            {
                GridFields.Add(TableShipments.InternalShipmentDockNumber());
                GridFields.Add(TableShipments.InternalShipmentDriverName());
                GridFields.Add(TableShipments.InternalShipmentName());
                GridFields.Add(TableShipments.InternalShipmentNumber());
                GridFields.Add(TableShipments.InternalShipmentLoadDate());
                GridFields.Add(TableShipments.InternalShipmentShipDate());
            }
            // The shipping address columns follow the shipment columns whether or not the internal
            // shipment group was added.
            GridFields.Add(TableQuoteHeaderXML.ShippingName());
            GridFields.Add(TableQuoteHeaderXML.ShippingAddress1());
            GridFields.Add(TableQuoteHeaderXML.ShippingAddress2());
            GridFields.Add(TableQuoteHeaderXML.ShippingAddress3());
            GridFields.Add(TableQuoteHeaderXML.ShippingCity());
            GridFields.Add(TableQuoteHeaderXML.ShippingInstructions());
            GridFields.Add(TableQuoteHeaderXML.ShippingState());
            GridFields.Add(TableQuoteHeaderXML.ShippingZip());
            GridFields.Add(TableQuoteHeaderXML.ShippingPhone());
            GridFields.Add(TableQuoteHeaderXML.ShippingFax());
            GridFields.Add(TableWorkOrders.ShippingMethod());
            GridFields.Add(TableWorkOrders.ShippingMethodID());
            GridFields.Add(TableWorkOrders.ShippingZone());
            GridFields.Add(TableWorkOrders.ShippingZoneID());
            GridFields.Add(TableLineItems.SplitDate());
            GridFields.Add(TableLineItems.SplitFlag());
            GridFields.Add(TableLineItems.StartByDate());
            GridFields.Add(TableLineItems.TotalDealerDue());
            GridFields.Add(TableNone.TotalWeight());
            GridFields.Add(TableNone.TotalWindowCount());
            GridFields.Add(TableLineItems.TrackingNum());
            // Trucking method ID is offered from three sources, line item, quote and work order,
            // each as its own entry.
            GridFields.Add(TableLineItems.TruckingMethodID());
            GridFields.Add(TableQuotes.TruckingMethodID());
            GridFields.Add(TableWorkOrders.TruckingMethodID());
            GridFields.Add(TableLineItems.TruckingMethodName());
            GridFields.Add(TableLineItems.UOM());
            GridFields.Add(TableLineItems.Warehouse());
            GridFields.Add(TableLineItems.Weight());
            GridFields.Add(TableLineItems.WindowCount());
            GridFields.Add(TableWorkOrders.WindowCount());
            GridFields.Add(TableWorkOrders.WOGroupID());
            GridFields.Add(TableWorkOrders.WOLoadedQty());
            GridFields.Add(TableNone.WONum());
            GridFields.Add(TableWorkOrders.WorkOrderComment());
            GridFields.Add(TableTruckTrailer.TruckName());
            GridFields.Add(TableTruckTrailer.VinNumber());
            GridFields.Add(TableTruckTrailer.PlateNumber());
            GridFields.Add(TableTruckTrailer.TruckSize());
            GridFields.Add(TableTruckTrailer.TruckType());
            GridFields.Add(TableTruckTrailer.TruckCapacity());
            GridFields.Add(TableTruckTrailer.AreaCapacity());
            // Of the item master columns in this block, only InventoryMethod is absent from
            // PartView's list. The allow-decimal, costing method, item type, perpetual, purchase,
            // resell, special order and image columns from that list are not offered here.
            GridFields.Add(TableItemMaster.Category());
            GridFields.Add(TableItemMaster.Class());
            GridFields.Add(TableItemMaster.Code());
            GridFields.Add(TableItemMaster.Cost());
            GridFields.Add(TableItemMaster.ExtraField1());
            GridFields.Add(TableItemMaster.ExtraField2());
            GridFields.Add(TableItemMaster.HasOwner());
            GridFields.Add(TableItemMaster.Description());
            GridFields.Add(TableItemMaster.InventoryMethod());
            GridFields.Add(TableItemMaster.LeadTime());
            GridFields.Add(TableItemMaster.Length());
            GridFields.Add(TableItemMaster.OwnerName());
            GridFields.Add(TableItemMaster.Planner());
            GridFields.Add(TableItemMaster.PUOMConvFactor());
            GridFields.Add(TableItemMaster.PurchaseDesc1());
            GridFields.Add(TableItemMaster.PurchaseDesc2());
            GridFields.Add(TableItemMaster.PurchaseUOM());
            GridFields.Add(TableItemMaster.ResellUOM());
            GridFields.Add(TableItemMaster.RUOMConvFactor());
            GridFields.Add(TableItemMaster.UOM());
            GridFields.Add(TableItemMaster.Volume());
            GridFields.Add(TableItemMaster.Weight());
            GridFields.Add(TableLineItems.CustomerPrice());
            GridFields.Add(TableLineItems.CustomerExtendedPrice());
            GridFields.Add(TableLineItems.CutLength());
            GridFields.Add(TableLineItems.DealerPrice());
            GridFields.Add(TableLineItems.Series());
            GridFields.Add(TableLineItems.CustomerTaxExempt());
            GridFields.Add(TableLineItems.DealerTaxExempt());
            GridFields.Add(TableQuotes.ShippingLot());

            // For dealer systems the whole special-order part list is appended, so any change to
            // SpecialOrderPartView.GetAvailableFields also changes this list; the group is skipped
            // when SchedulerConfig is null.
            if (SchedulerConfig != null && SchedulerConfig.DealerSystem)
            {
                GridFields.AddRange(SpecialOrderPartView.GetAvailableFields());
            }

            // These six columns are added in every case, after the dealer group when that group is
            // present.
            GridFields.Add(TableQuotes.Reordered());
            GridFields.Add(TableBackOrder.PreviousShipmentNumber());
            GridFields.Add(TableBackOrder.PreviousShipmentName());
            GridFields.Add(TableBackOrder.PreviousShipmentDate());
            GridFields.Add(TableQuotes.QuoteType());
            GridFields.Add(TableWorkOrders.Confirmed());

            // Both AppConfig and its QuoteNoteConfigs must be non-null; otherwise no note columns
            // are added and the list ends with Confirmed.
            if (AppConfig != null && AppConfig.QuoteNoteConfigs  != null)
            {
                // Notes are numbered from 1 by their index in QuoteNoteConfigs, not by how many
                // columns were added. For example, with config A visible at both levels and config
                // B visible only at line item level, the loop adds quote note 1 A, line item note
                // 1 A, then line item note 2 B. An entry with neither flag adds nothing but still
                // uses up its number.
                for (int i = 0; i < AppConfig.QuoteNoteConfigs.Count; i++)
                {
                    // The quote-level and line-item-level checks are independent, so one config
                    // yields zero, one or two columns, each captioned with that config's Name.
                    if(AppConfig.QuoteNoteConfigs[i].VisibleAtQuoteLevel)
                        GridFields.Add(TableQuotes.Note(i + 1, AppConfig.QuoteNoteConfigs[i].Name));

                    if (AppConfig.QuoteNoteConfigs[i].VisibleAtLineItemLevel)
                        GridFields.Add(TableLineItems.Note(i + 1, AppConfig.QuoteNoteConfigs[i].Name));
                }
            }

            // No sorting happens here; the list order is the Add order above.
            return GridFields;
        }
    }
}
