// Stand-in for 10Tec iGrid's drop-down list items (see iGrid.cs).
using System.Collections.Generic;

namespace TenTec.Windows.iGridLib
{
    public class iGDropDownListItemCollection : List<iGDropDownListItem>
    {
        /// <summary>Adds an item showing the text for the value, and returns it.</summary>
        public iGDropDownListItem Add(object value, string text)
        {
            iGDropDownListItem item = new iGDropDownListItem(value, text);
            Add(item);
            return item;
        }
    }
}
