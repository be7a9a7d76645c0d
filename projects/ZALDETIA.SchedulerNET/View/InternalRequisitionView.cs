/*
 * Supplies the column layouts for the internal requisition grid. The constructor tags each
 * instance with the internal requisition view type. GenerateDefaultView builds a fifteen-column
 * built-in layout, and GetAvailableFields returns the seventeen columns a user may pick from. The
 * default layout is wholly contained in the available list, which adds only the manufacturing
 * location and item group columns.
 */
using System.Collections.Generic;

namespace ZALDETIA.View
{
   public class InternalRequisitionView : BaseView
    {
       public InternalRequisitionView()
       {
           // Stores the view type in the inherited field and adds no columns, so a bare instance
           // starts with whatever Fields the base class gives it.
           m_eViewType = ViewTypes.InternalRequisition;
       }
       public static InternalRequisitionView GenerateDefaultView()
       {
           InternalRequisitionView oView = new InternalRequisitionView();

           // Every default view in these files uses ID 0 and the name Default, so defaults are
           // told apart only by view type and description.
           oView.ID = 0;
           oView.Name = "Default";
           oView.Description = "Default View";
           oView.Default = true;
           // Clearing first makes the column set and order exactly the Add calls below, regardless
           // of what Fields held after construction.
           oView.Fields.Clear();

           // Columns land in Fields in the order added, with the requisition number at index 0 and
           // the unit of measure at index 14.
           oView.Fields.Add(TableInternalReq.IntReqNum());
           oView.Fields.Add(TableItemMaster.PartCode());
           oView.Fields.Add(TableInternalReq.Vendor());
           oView.Fields.Add(TableInternalReq.RequestedLocation());
           oView.Fields.Add(TableInternalReq.IntReqStatus());
           oView.Fields.Add(TableInternalReq.PurchaseDecision());
           oView.Fields.Add(TableInternalReq.IntReqQty());
           oView.Fields.Add(TableQuotes.Number());
           oView.Fields.Add(TableInternalReq.PONum());
           oView.Fields.Add(TableItemMaster.InventoryMethod());
           oView.Fields.Add(TableInternalReq.DateCreated());
           oView.Fields.Add(TableInternalReq.PartType());
           oView.Fields.Add(TableInternalReq.UserEntered());
           oView.Fields.Add(TableInternalReq.Comment());
           oView.Fields.Add(TableInternalReq.IntReqUOM());

           return oView;
       }


       public static List<ViewField> GetAvailableFields()
       {
           // A new list is built on every call, so a caller can add or remove entries without
           // affecting later calls.
           return new List<ViewField>()
           {
               TableInternalReq.DateCreated(),
               TableInternalReq.IntReqQty(),
               TableInternalReq.IntReqNum(),
               TableInternalReq.IntReqStatus(),
               TableItemMaster.InventoryMethod(),
               TableInternalReq.ManufacturingLocation(),
               TableQuotes.Number(),
               TableItemMaster.PartCode(),
               TableInternalReq.PartType(),
               TableInternalReq.PONum(),
               TableInternalReq.PurchaseDecision(),
               TableInternalReq.RequestedLocation(),
               TableInternalReq.UserEntered(),
               TableInternalReq.Vendor(),
               TableInternalReq.Comment(),
               TableNone.ItemGroup(),
               TableInternalReq.IntReqUOM()
           };
       }
    }
}
