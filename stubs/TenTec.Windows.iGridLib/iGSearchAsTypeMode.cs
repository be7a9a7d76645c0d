// Stand-in for 10Tec iGrid's search-as-you-type settings of a drop-down list (see iGrid.cs): how
// the typed text finds an item. The stand-in's drop-down lists find items by their text as typed.
namespace TenTec.Windows.iGridLib
{
    public enum iGSearchAsTypeMode
    {
        None,
        Seek,
        Match
    }

    public class iGSearchAsTypeSettings
    {
        public iGSearchAsTypeMode DropDownMode { get; set; }
    }
}
