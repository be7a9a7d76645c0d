/*
 * Models named entry door groups and a bindable list of them that can be searched and sorted
 * through the BindingList sort hooks. A data-bound grid calls ApplySortCore with a column's
 * property. The list then sorts its items in place, stores the property and direction in two
 * fields, and raises a Reset change so bound controls reload. IsSortedCore and SortPropertyCore
 * read those same fields, and RemoveSortCore clears them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace WeltaRiaEditor
{
    public class EntryDoorGroup
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public EntryDoorGroupSizeType SizeType { get; set; }

        /// <summary>
        /// A new group has ID 0, an empty name and the CallSize size type.
        /// </summary>
        public EntryDoorGroup() : this(0, string.Empty)
        {
        }
        public EntryDoorGroup(int id, string name) : this(id, name, EntryDoorGroupSizeType.CallSize)
        {
        }
        public EntryDoorGroup(int id, string name, EntryDoorGroupSizeType sizeType)
        {
            this.ID = id;
            this.Name = name;
            this.SizeType = sizeType;
        }
        /// <summary>
        /// Copies the three values into a new group, so editing the clone leaves this group
        /// unchanged.
        /// </summary>
        public EntryDoorGroup Clone()
        {
            return new EntryDoorGroup(this.ID, this.Name, this.SizeType);
        }
    }

    public class EntryDoorGroupList : BindingList<EntryDoorGroup>
    {
        #region Constructors

        public EntryDoorGroupList(IList<EntryDoorGroup> groups) : base(groups)
        {
        }
		public EntryDoorGroupList() : base()
		{
		}

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns -1 when no group has the name. When several groups share a name, FindByName
        /// returns the first in list order, and so does FindByID for a shared ID.
        /// </summary>
        public int GetEntryDoorGroupID(string Name)
        {
            EntryDoorGroup oGroup = FindByName(Name);
            if (oGroup == null)
                return -1;

            return oGroup.ID;
        }

        public EntryDoorGroup FindByID(int entryDoorGroupID)
        {
            return this.Where(edsGroup => edsGroup.ID == entryDoorGroupID).FirstOrDefault();
        }
        public EntryDoorGroup FindByName(string groupName)
        {
            return this.Where(edsGroup => edsGroup.Name == groupName).FirstOrDefault();
        }
        #endregion

        #region Binding / Sorting

        private ListSortDirection m_esortDirection;
        private PropertyDescriptor m_osortProperty;

        protected override bool SupportsSortingCore
        {
            get { return true; }
        }

        protected override bool IsSortedCore
        {
            get
            {
                // Checks each adjacent pair and reports sorted only when every pair is strictly in
                // order for the current direction. Empty or one-item lists, and a list with no
                // sort property, count as sorted. Example: ascending values 1, 1 compare as 0, so
                // the list is reported unsorted.
                for (int i = 0; i < Items.Count - 1; i++)
                {
                    EntryDoorGroup x = this.Items[i];
                    EntryDoorGroup y = this.Items[i + 1];
                    PropertyDescriptor prop = SortPropertyCore;
                    if (prop != null)
                    {
                        object xValue = x == null ? null : prop.GetValue(x);
                        object yValue = y == null ? null : prop.GetValue(y);

                        int result;
                        // A null value on the left is treated as smaller even if the right is null
                        // too.
                        if (xValue == null)
                            result = -1;
                        else if (yValue == null)
                            result = 1;
                        else
                            result = Comparer<object>.Default.Compare(xValue, yValue);
                        if (this.SortDirectionCore == ListSortDirection.Descending)
                            result = -result;
                        if (result >= 0)
                            return false;
                    }
                }

                return true;
            }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get { return m_esortDirection; }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get { return m_osortProperty; }
        }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            // The property and direction are stored before sorting because the comparison delegate
            // reads these fields, not the parameters. Nulls compare below any value and two nulls
            // compare as equal. Comparer<object>.Default needs values that implement IComparable;
            // otherwise sorting throws.
            m_osortProperty = prop;
            m_esortDirection = direction;
            (this.Items as List<EntryDoorGroup>).Sort(delegate(EntryDoorGroup lhs, EntryDoorGroup rhs)
            {
                if (m_osortProperty != null)
                {
                    object xValue = lhs == null ? null : m_osortProperty.GetValue(lhs);
                    object yValue = rhs == null ? null : m_osortProperty.GetValue(rhs);

                    int result;
                    if (xValue == null && yValue == null)
                        result = 0;
                    else if (xValue == null)
                        result = -1;
                    else if (yValue == null)
                        result = 1;
                    else
                        result = Comparer<object>.Default.Compare(xValue, yValue);
                    // Descending simply negates the ascending result, so nulls end up last.
                    if (m_esortDirection == ListSortDirection.Descending)
                        result = -result;
                    return result;
                }

                else
                    return 0;
            });
            // Reset with index -1 tells bound controls the whole list changed, since any item may
            // have moved.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            // Returns to the field defaults: ascending with no property, so IsSortedCore reports
            // true from then on.
            m_esortDirection = ListSortDirection.Ascending;
            m_osortProperty = null;
        }
        #endregion
    }
}
