/*
 * Import start results; None is 0, so an unset status reads as None.
 */
namespace ZALDETIA.InventoryManager
{
    public enum StartImportStatus
    {
        None,
        NotFound,
        NotImportable,
        Success,
        XmlError
    }
}
