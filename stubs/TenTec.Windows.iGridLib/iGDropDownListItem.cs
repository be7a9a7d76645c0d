// Stand-in for 10Tec iGrid's drop-down list item (see iGrid.cs): a value shown as a text.
namespace TenTec.Windows.iGridLib
{
    public class iGDropDownListItem
    {
        public iGDropDownListItem()
        {
            ImageIndex = -1;
        }

        public iGDropDownListItem(object value, string text)
            : this()
        {
            Value = value;
            Text = text;
        }

        public object Value { get; set; }

        public string Text { get; set; }

        public int ImageIndex { get; set; }
    }
}
