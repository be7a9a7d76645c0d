// Stand-in for 10Tec iGrid's cell style as the forms designer writes it (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public class iGCellStyleDesign : iGCellStyle
    {
        public iGCellStyleDesign()
            : base(false)
        {
        }
    }
}
