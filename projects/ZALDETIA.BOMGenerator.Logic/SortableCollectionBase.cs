using System;
using System.Collections;

namespace ZALDETIA.BOMGenerator.Logic
{
    /// <summary>
    /// The base of the BOM lists: a collection of one object type that sorts itself by a public
    /// property of that type (Order where the type has one, else Name), through GenericComparer.
    /// </summary>
    public abstract class SortableCollectionBase : CollectionBase
    {
        protected Type SortObjectType { get; set; }

        public void Sort()
        {
            Sort(SortObjectType.GetProperty("Order") != null ? "Order" : "Name", GenericComparer.SortOrder.Ascending);
        }

        public void Sort(string sortColumn, GenericComparer.SortOrder sortOrder)
        {
            GenericComparer comparer = new GenericComparer { ObjectType = SortObjectType, SortColumn = sortColumn, SortingOrder = (int)sortOrder };
            InnerList.Sort(comparer);
        }
    }

    /// <summary>The comparer the lists sort with: the property to compare and the direction.</summary>
    public interface IGenericComparer
    {
        Type ObjectType { get; set; }
        string SortColumn { get; set; }
        int SortingOrder { get; set; }
    }
}
