/*
 * Names a list of price books as its own type.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class clsPriceBookList : List<clsPriceBook>
    {
    }
}
