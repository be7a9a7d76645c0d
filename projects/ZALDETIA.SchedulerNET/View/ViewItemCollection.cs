using System.Collections.Generic;

namespace ZALDETIA.View
{
    /// <summary>The rows of a view.</summary>
    public class ViewItemCollection : List<ViewItem>
    {
    }
}
