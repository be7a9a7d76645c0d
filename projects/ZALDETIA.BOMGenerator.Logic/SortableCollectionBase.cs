using System;
using System.Collections;

namespace ZALDETIA.BOMGenerator.Logic
{
    /// <summary>
    /// The base of the BOM lists: a collection of one object type that sorts itself by the public
    /// property of that type named in SortColumn, through GenericComparer.
    /// </summary>
    public abstract class SortableCollectionBase : CollectionBase
    {
        protected Type SortObjectType { get; set; }

        public string SortColumn { get; set; } = "Name";

        public void Sort()
        {
            InnerList.Sort(new GenericComparer { ObjectType = SortObjectType, SortColumn = SortColumn });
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
