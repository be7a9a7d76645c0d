/*
 * Compares two objects by reading one named property from each through reflection and ordering the
 * values with the framework's default comparer. The order is reversed for descending sorts.
 * ObjectType and SortColumn must name a public property before Compare is called.
 */
using System;
using System.Collections;

namespace ZALDETIA.BOMGenerator.Logic
{
	public sealed class GenericComparer : IGenericComparer, IComparer
	{
        public enum SortOrder
        {
            Ascending,
            Descending
        }

        private Type objectType;
        public Type ObjectType
        {
            get { return objectType; }
            set { objectType = value; }
        }

        /// <summary>
        /// Stored as an int; only the value of SortOrder.Ascending sorts ascending, and any other
        /// number sorts descending.
        /// </summary>
        private int sortingOrder = (int)SortOrder.Ascending;

        private string sortcolumn = "";
        public string SortColumn
        {
            get { return sortcolumn; }
            set { sortcolumn = value; }
        }

        public int SortingOrder
        {
            get { return sortingOrder; }
            set { sortingOrder = value; }
        }

        public int Compare(object x, object y)
        {
            // Get the objects for the sort column
            System.Reflection.PropertyInfo CompareObject = ObjectType.GetProperty(sortcolumn);
            // The property is looked up again on every call. Both values must implement
            // IComparable or be null, and Comparer.Default places null before any other value.
            System.IComparable ObjectA = (System.IComparable)CompareObject.GetValue(x, null);
            System.IComparable ObjectB = (System.IComparable)CompareObject.GetValue(y, null);

            // Return the result based which direction we are sorting
            if (sortingOrder == (int)SortOrder.Ascending)
            {
                return Comparer.Default.Compare(ObjectA, ObjectB);
            }
            else
            {
                return Comparer.Default.Compare(ObjectB, ObjectA);
            }
        }
    }
}
