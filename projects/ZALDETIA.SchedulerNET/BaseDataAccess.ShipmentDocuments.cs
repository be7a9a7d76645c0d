using System.Data;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Where a shipment's photo is kept (ZALDETIA.SchedulerNET.ShippingRevised's photo and signed document viewer): a file
    /// path on this network, else a blob name in the configured storage container.</summary>
    public enum ShipmentAttachmentAzureStorageEnum
    {
        Local = 0,
        Azure = 1,
    }

    /// <summary>The scheduler data access's calls of ZALDETIA.SchedulerNET.ShippingRevised's photo and signed document viewer.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The shipment's photos: "File Path", "StorageType" and the columns shown.</summary>
        public virtual DataSet GetShipmentAttachments(int ShipmentID)
        {
            return QuerySet("GetShipmentAttachments", "@ShipmentID", ShipmentID);
        }

        /// <summary>The shipment's signed documents: "Time Stamp" and the zipped "Document".</summary>
        public virtual DataSet GetShipmentSignedDocuments(int ShipmentID)
        {
            return QuerySet("GetShipmentSignedDocuments", "@ShipmentID", ShipmentID);
        }
    }
}
