/*
 * Declares shipping enums for the stages of a truck run and where shipment attachments are stored.
 */
namespace ZALDETIA.SchedulerNET
{
    // Shipping
    public enum TruckRunStatus : int
    {
        OnSite = 0,
        Scheduled = 1,
        Depart = 2,
        Unload = 3,
        Return = 4
    }

    public enum ShipmentAttachmentStorageType : int
    {
        FileSystem,
        AzureBlob
    }
}
