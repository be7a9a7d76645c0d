/*
 * Models price books as an ID and a name, and keeps them in a bindable list that the UI can sort
 * by any property. ApplySortCore records the chosen property and direction, sorts the underlying
 * items in place and raises a Reset so bound controls redraw. IsSortedCore and SortDirectionCore
 * read that same stored state back. The list also offers linear lookups by name and ID, each
 * returning the first match in list order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Represents a price book
    /// </summary>
    public class PriceBook
    {
        public int ID { get; set; }

        /// <summary>
        /// String form of ID for binding or display; it has no setter and always follows ID.
        /// </summary>
        public string sID { get { return ID.ToString(); } }

        public string Name { get; set; }

        /// <summary>
        /// The name may be 50 characters long.
        /// </summary>
        public const int NameMaxLength = 50;

        public PriceBook(int id, string name)
        {
            ID = id;
            Name = name;
        }

        public override string ToString()
        {
            return Name;
        }

        /// <summary>
        /// If the name changed, a message about that will be returned.
        /// </summary>
        /// <param name="originalPriceBook">The original instance that may have differences.</param>
        /// <returns></returns>
        public string GetPriceBookDifferences(PriceBook originalPriceBook)
        {
            var pPriceBookDifferences = string.Empty;

            // Ordinal, case-sensitive comparison, so a change of case alone counts as a rename; a
            // null originalPriceBook throws.
            if (Name != originalPriceBook.Name)
            {
                pPriceBookDifferences = string.Format(Strings.PriceBookRenamed, Name);
            }

            // An empty string means no difference, so callers test for empty rather than null.
            return pPriceBookDifferences;
        }
    }

    /// <summary>
    /// Collection of price books to be shared with the UI.
    /// </summary>
    public class PriceBookList : BindingList<PriceBook>
    {
        public PriceBookList()
        { 
        }

        /// <summary>
        /// Returning true lets bound controls such as grids offer column-header sorting, which
        /// reaches ApplySortCore.
        /// </summary>
        protected override bool SupportsSortingCore
        {
            get { return true; }
        }

        protected override bool IsSortedCore
        {
            get
            {
                // Check each pair to be sure they're in the right order.
                for (var i = 0; i < Items.Count - 1; i++)
                {
                    var lhs = Items[i];
                    var rhs = Items[i + 1];

                    // With no sort property set, the pair check is skipped and the list reports
                    // sorted. An empty or one-item list also reports sorted because the loop does
                    // not run.
                    var pd = SortPropertyCore;
                    if (pd != null)
                    {
                        var lhsVal = lhs == null ? null : pd.GetValue(lhs);
                        var rhsVal = rhs == null ? null : pd.GetValue(rhs);

                        int comparison;

                        // A null left value counts as smaller even when the right value is also
                        // null.
                        if (lhsVal == null)
                        {
                            comparison = -1;
                        }
                        else if (rhsVal == null)
                        {
                            comparison = 1;
                        }
                        else
                        {
                            comparison = Comparer<object>.Default.Compare(lhsVal, rhsVal);
                        }

                        // Negating flips the test for descending order: ascending names "A","B"
                        // compare as -1, which becomes 1, so the list reports unsorted.
                        if (SortDirectionCore == ListSortDirection.Descending)
                            comparison = -comparison;

                        if (comparison >= 0)
                        {
                            return false;
                        }
                    }
                }

                return true;
            }
        }

        private ListSortDirection m_esortDirection;
        protected override ListSortDirection SortDirectionCore
        {
            get { return m_esortDirection; }
        }

        private PropertyDescriptor m_osortProperty;
        protected override PropertyDescriptor SortPropertyCore
        {
            get { return m_osortProperty; }
        }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            // The property and direction are stored before sorting because the comparison below
            // reads these fields, and IsSortedCore and SortDirectionCore report them afterwards.
            m_osortProperty = prop;
            m_esortDirection = direction;

            (Items as List<PriceBook>).Sort((lhs, rhs) =>
            {
                if (m_osortProperty != null)
                {
                    var lhsVal = lhs == null ? null : m_osortProperty.GetValue(lhs);
                    var rhsVal = rhs == null ? null : m_osortProperty.GetValue(rhs);

                    int val;

                    // Null values sort before any value in ascending order and after them in
                    // descending order, since the negation below applies to these cases too.
                    if (lhsVal == null && rhsVal == null)
                    {
                        val = 0;
                    }
                    else if (lhsVal == null)
                    {
                        val = -1;
                    }
                    else if (rhsVal == null)
                    {
                        val = 1;
                    }
                    else
                    {
                        // Comparer<object>.Default relies on the values' IComparable, so the
                        // property type must implement it. List.Sort is not stable, so books with
                        // equal values may change their relative order.
                        val = Comparer<object>.Default.Compare(lhsVal, rhsVal);
                    }

                    if (m_esortDirection == ListSortDirection.Descending)
                        val = -val;

                    return val;
                }

                return 0;
            });

            // A Reset with index -1 tells bound controls to reload the whole list, since items
            // moved without any per-item change events.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            // Clears only the stored sort; the items stay in their current sorted order.
            m_esortDirection = ListSortDirection.Ascending;
            m_osortProperty = null;
        }

        /// <summary>
        /// Gets the ID for the price book with the specified name
        /// return value will be -1 if the price book does not exist.
        /// </summary>
        public int GetPriceBookID(string Name)
        {
            foreach (var pTemp in this)
            {
                // Ordinal, case-sensitive match; if names repeat, the first book with the name
                // wins.
                if (pTemp.Name == Name)
                {
                    return pTemp.ID;
                }
            }
            return -1;
        }

        public PriceBook FindByID(int priceBookID)
        {
            foreach (var pTemp in this)
            {
                if (pTemp.ID == priceBookID)
                {
                    return pTemp;
                }
            }
            // null when no book has this ID.
            return null;
        }

        public PriceBook FindByName(string priceBookName)
        {
            PriceBook pPriceBook = null;

            foreach (var pTemp in this)
            {
                // Same first-match, case-sensitive rule as GetPriceBookID, but returns the book
                // itself, or null.
                if (pTemp.Name == priceBookName)
                {
                    pPriceBook = pTemp;
                    break;
                }
            }
            return pPriceBook;
        }
    }
}
