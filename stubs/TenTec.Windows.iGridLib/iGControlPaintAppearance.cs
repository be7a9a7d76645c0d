// Stand-in for 10Tec iGrid's paint appearance (see iGrid.cs); the stand-in keeps the grid's look.
namespace TenTec.Windows.iGridLib
{
    public enum iGControlPaintAppearance
    {
        Default,
        Office2010,
        StyleFlat
    }
}
