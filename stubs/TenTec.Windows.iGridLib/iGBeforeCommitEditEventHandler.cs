// Stand-in for 10Tec iGrid's BeforeCommitEdit handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGBeforeCommitEditEventHandler(object sender, iGBeforeCommitEditEventArgs e);
}
