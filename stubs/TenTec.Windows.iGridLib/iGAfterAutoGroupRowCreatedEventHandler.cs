// Stand-in for 10Tec iGrid's AfterAutoGroupRowCreated handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGAfterAutoGroupRowCreatedEventHandler(object sender, iGAfterAutoGroupRowCreatedEventArgs e);
}
