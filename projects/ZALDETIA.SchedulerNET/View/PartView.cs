/*
 * Lists the columns a user may choose for the part grid. These are mostly item master fields, plus
 * part quantity and description, the vendor part cost, description and number, the default vendor,
 * and the item group column. Unlike the other view classes shown, it has no default-layout
 * factory, so it offers only the constructor and the available-field list.
 */
using System.Collections.Generic;

namespace ZALDETIA.View
{
    public class PartView : BaseView
    {
       public PartView()
       {
           // Only the view type is set; Fields is left as the base class initialises it.
           m_eViewType = ViewTypes.Part;
       }

        /// <summary>
        /// Offers the whole selectable set for the part grid; there is no default layout here to
        /// draw a subset from.
        /// </summary>
        public static List<ViewField> GetAvailableFields()
        {
            // Returns a new 36-entry list on each call; entries run in roughly alphabetical order
            // rather than any layout order.
            return new List<ViewField>()
            {
                TableItemMaster.AllowDecimal(),
                TableItemMaster.Category(),
                TableItemMaster.Class(),
                TableItemMaster.Code(),
                TableItemMaster.Cost(),
                TableItemMaster.CostingMethod(),
                TableItemMaster.Description(),
                TableItemMaster.ExtraField1(),
                TableItemMaster.ExtraField2(),
                TableItemMaster.HasOwner(),
                TableItemMaster.ItemType(),
                TableItemMaster.LeadTime(),
                TableItemMaster.Length(),
                TableItemMaster.OwnerName(),
                TablePart.PartQty(),
                TablePart.PartDescription(),
                TableItemMaster.Perpetual(),
                TableItemMaster.Planner(),
                TableItemMaster.Purchase(),
                TableItemMaster.PurchaseDesc1(),
                TableItemMaster.PurchaseDesc2(),
                TableItemMaster.PurchaseUOM(),
                TableItemMaster.PUOMConvFactor(),
                TableItemMaster.Resell(),
                TableItemMaster.ResellUOM(),
                TableItemMaster.RUOMConvFactor(),
                TableItemMaster.SpecialOrder(),
                TableItemMaster.UOM(),
                TableItemMaster.Volume(),
                TableItemMaster.Weight(),
                TableVendorParts.VendorCost(),
                TableVendorParts.VendorPartDesc(),
                TableVendorParts.VendorPartNum(),
                TableVendorParts.DefaultVendor(),
                TableItemMaster.ItemMasterImage(),
                TableNone.ItemGroup(),
            };
        }
    }
}
