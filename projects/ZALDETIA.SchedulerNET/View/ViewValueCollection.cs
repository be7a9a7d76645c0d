using System.Collections.Generic;

namespace ZALDETIA.View
{
    /// <summary>The values of a view row, one per column in the view's column order.</summary>
    public class ViewValueCollection : List<IViewValue>
    {
    }
}
