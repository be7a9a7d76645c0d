/*
 * Signature for callbacks that receive the sender and a ContainerWithQuantity.
 */
namespace ZALDETIA.InventoryManager
{
    public delegate void ShowContainerChartHandler(object sender, ContainerWithQuantity pContainer);
}
