// Stand-in for 10Tec iGrid's AfterCommitEdit handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGAfterCommitEditEventHandler(object sender, iGAfterCommitEditEventArgs e);
}
