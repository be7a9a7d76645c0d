// Stand-in for 10Tec iGrid's drop-down control of a cell (see iGrid.cs): finds its items by value
// or text and tells an item's value and image.
namespace TenTec.Windows.iGridLib
{
    public interface IiGDropDownControl
    {
        object GetItemByValue(object value, bool firstByOrder);

        object GetItemByText(string text);

        object GetItemValue(object item);

        int GetItemImageIndex(object item);

        object SelectedItem { get; set; }
    }
}
