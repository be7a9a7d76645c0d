using System;
using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    // The inventory data access's lists: each holds the items of its name.
    public class FreeOnBoardList : List<FreeOnBoard> { }
    public class POShipMethodList : List<POShipMethod> { }
    public class ContainerList : List<Container> { }
    public class ContainerTypeList : List<ContainerType> { }
    public class PurchaseOrderList : List<PurchaseOrder> { }
    public class VendorList : List<TormeVex.Inventory.Vendor> { }
    public class VendorSearchViewList : List<VendorSearchView> { }
    public class VendorTermsList : List<VendorTerms> { }
    public class VendorPartList : List<VendorPart> { }
    /// <summary>The parent branches (each a branch with its children).</summary>
    public class ParentList : List<Branch> { }

    /// <summary>A kind of container (cart, rack, trailer...).</summary>
    public class ContainerType
    {
        public string ContainerTypeID { get; set; }
        public string Name { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>An item's quantity on hand and use in one week.</summary>
    public class WeeklyUsage
    {
        public DateTime WeekStartDate { get; set; }
        public double OnHandQuantity { get; set; }
        public double UsedQuantity { get; set; }
    }
}
