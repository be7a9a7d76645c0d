/*
 * Groups the data access, the loaded purchase order, the application object and whether the order
 * already existed for AfterLoadPurchaseOrderFromDatabase; the constructor sets all four, yet each
 * stays settable.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    // This object will contain the parameters necessary to run the Programming Point.
    public class AfterLoadPurchaseOrderFromDatabaseParams
    {
        public AfterLoadPurchaseOrderFromDatabaseParams(BaseDataAccess bda, PurchaseOrder PO, clsApplicationObject appObject, bool isExistingPO)
        {
            oBDA = bda;
            PurchaseOrder = PO;
            AppObject = appObject;
            IsExistingPO = isExistingPO;
        }

        public PurchaseOrder PurchaseOrder { get; set; }
        public BaseDataAccess oBDA { get; set; }
        public clsApplicationObject AppObject { get; set; }
        public bool IsExistingPO { get; set; }
    }
}
