using ERwin.Util;
using System.Security;

namespace ZALDETIA.BOMGenerator.GUI
{
    public delegate void GridCellDoubleClickedHandler(object sender, GridCellDoubleClickedEventArgs e);
}
