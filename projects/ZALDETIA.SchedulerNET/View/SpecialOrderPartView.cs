/*
 * Supplies column layouts for the special-order part grid. GenerateDefaultView returns a fresh
 * 11-column default built around part and part sequence numbers. GenerateDefaultDealerView returns
 * a 10-column default led by the purchase order vendor that adds expected and received dates.
 * GetAvailableFields returns 19 columns, and ShippingView also appends that list to its own
 * available list for dealer systems.
 */
using System.Collections.Generic;

namespace ZALDETIA.View
{
    public class SpecialOrderPartView : BaseView
    {
        public SpecialOrderPartView()
        {
            // Only the view type is set; the factories supply identity and columns.
            m_eViewType = ViewTypes.SpecialOrderPart;
        }


        public static SpecialOrderPartView GenerateDefaultView()
        {
            SpecialOrderPartView oView = new SpecialOrderPartView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            oView.Default = true;
            // Clearing first makes the columns exactly the Adds below, in the same order.
            oView.Fields.Clear();

            // The non-dealer layout starts from part number and part sequence number; the dealer
            // layout drops both, along with product code, version and quantity.
            oView.Fields.Add(TablePart.PartNum());
            oView.Fields.Add(TableQuotes.QuoteNum_String());
            oView.Fields.Add(TableWorkOrders.Number());
            oView.Fields.Add(TablePartSeq.PartSeqNum());
            oView.Fields.Add(TablePartSeq.PurchaseStatus());
            oView.Fields.Add(TablePartSeq.POCreationDate());
            oView.Fields.Add(TableLineItems.ProductCode());
            oView.Fields.Add(TableLineItemMaster.PKVersion());
            oView.Fields.Add(TableWorkOrders.Qty());
            oView.Fields.Add(TablePartSeq.PONum());
            oView.Fields.Add(TableWorkOrders.WOShpMethod());
            

            return oView;
        }

        public static SpecialOrderPartView GenerateDefaultDealerView()
        {
            SpecialOrderPartView oView = new SpecialOrderPartView();

            oView.ID = 0;
            oView.Name = "Default";
            // Shares ID 0 and the name Default with GenerateDefaultView, so only the description
            // and columns distinguish the two.
            oView.Description = "Default Dealer View";
            oView.Default = true;
            oView.Fields.Clear();

            // The purchase order vendor leads, and the expected, actual and last received dates
            // follow the PO number. The work order shipping method stays last, as in
            // GenerateDefaultView.
            oView.Fields.Add(TablePartSeq.POVendor());
            oView.Fields.Add(TableQuotes.QuoteNum_String());
            oView.Fields.Add(TableWorkOrders.Number());
            oView.Fields.Add(TablePartSeq.PurchaseStatus());
            oView.Fields.Add(TablePartSeq.POCreationDate());
            oView.Fields.Add(TablePartSeq.PONum());
            oView.Fields.Add(TablePartSeq.POExpectedDate());
            oView.Fields.Add(TablePartSeq.ActualReceivedDate());
            oView.Fields.Add(TablePartSeq.LastReceivedDate());
            oView.Fields.Add(TableWorkOrders.WOShpMethod());

            return oView;
        }

        public static List<ViewField> GetAvailableFields()
        {
            // A new list on every call. Editing it also changes ShippingView.GetAvailableFields
            // whenever the scheduler configuration has DealerSystem set, since that method appends
            // this list whole.
            return new List<ViewField>()
            {
               TableLineItems.ProductCode(),
               TablePart.PartNum(),
               TablePartSeq.PartSeqNum(),
               TablePartSeq.PurchaseStatus(),
               TablePartSeq.AccountCode(),
               TablePartSeq.PONum(),
               TablePartSeq.ActualReceivedDate(),
               TablePartSeq.LastReceivedDate(),
               TablePartSeq.POExpectedDate(),
               TablePartSeq.POCreationDate(),
               TablePartSeq.RackNumber(),
               TablePartSeq.SlotNumber(),
               TablePartSeq.WarehouseLocation(),
               TablePartSeq.POVendor(),
               TablePartSeq.Location(),
               TablePartSeq.SubLocation(),
               TablePartSeq.BackflushWarehouseLocation(),
               TablePartSeq.BackflushWarehouseSubLocation(),
               TableNone.ItemGroup()
             
            };
        }
    }
}
