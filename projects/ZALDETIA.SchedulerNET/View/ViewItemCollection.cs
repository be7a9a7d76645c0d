using System.Collections.Generic;

namespace ZALDETIA.View
{
    /// <summary>The rows of a view.</summary>
    public class ViewItemCollection : List<ViewItem>
    {
        /// <summary>The shipping schedule adds the views' items as IViewItem.</summary>
        public void Add(IViewItem Item)
        {
            base.Add((ViewItem)Item);
        }
    }
}
