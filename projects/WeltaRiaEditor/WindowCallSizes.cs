/*
 * Holds call-size data for the editor. A WindowCallSizeGroup names a group and carries its lists
 * of cases and answers plus several flags. Each WindowCallSizeCase ties together five Template
 * selections: series, product type, base product type, shape and product configuration. The group
 * and case lists are BindingLists that implement the sort hooks themselves: they store the sort
 * property and direction, sort the underlying list in place, and then raise one reset event.
 * Groups always sort by Name and cases by ShortDescription, which is rebuilt from the templates'
 * backend names on every read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.ComponentModel;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Structure for holding  information about an answer set for a speciffic call size
    /// </summary>
    public class WindowCallSizeGroup
    {
        #region Properties
        public int ID { get; set; }
        public string Name { get; set; }
        public bool AssignedEntryDoor { get; set; }
        public bool AssignedEntryDoorSidelite { get; set; }
        public WindowCallSizeCaseList Cases { get; set; }
        public WindowCallSizeAnswerList CallSizeAnswers { get; set; }
        public bool IsWindowLevel { get; set; }
        public bool UsesShortSide { get; set; }
        public bool UsesRadius { get; set; }
        #endregion

        #region Constructors
        /// <summary>
        /// Starts with ID 0, an empty name, new empty case and answer lists, and IsWindowLevel
        /// true; the remaining flags keep the bool default of false.
        /// </summary>
        public WindowCallSizeGroup()
        {
            this.ID = 0;
            this.Name = String.Empty;
            this.CallSizeAnswers = new WindowCallSizeAnswerList();
            this.Cases = new WindowCallSizeCaseList();
            this.IsWindowLevel = true;    // By default, we are dealing with Window Level call sizes.
        }   // WindowCallSizeGroup.WindowCallSizeGroup()
        #endregion
    } // public class WindowCallSizeGroup

    /// <summary>
    /// Bindable list of groups with sort support and lookup by ID.
    /// </summary>
    public class WindowCallSizeGroupList : BindingList<WindowCallSizeGroup>
    {
        #region Sort Stuff

        private ListSortDirection sortDirection;
        private PropertyDescriptor sortProperty;

        protected override bool SupportsSortingCore
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Checks each adjacent pair against the stored property and direction. It reports true
        /// with no sort property or fewer than two items. In ascending order a null on the left
        /// counts as in order, and a value followed by null counts as out of order.
        /// </summary>
        protected override bool IsSortedCore
        {
            get
            {
                for (int i = 0 ; i < (this.Items.Count - 1) ; ++i)
                {
                    WindowCallSizeGroup currentItem = this.Items[i];
                    WindowCallSizeGroup nextItem = this.Items[i + 1];

                    if (this.SortPropertyCore != null)
                    {
                        object oStart = currentItem == null ? null : this.SortPropertyCore.GetValue(currentItem);
                        object oEnd = nextItem == null ? null : this.SortPropertyCore.GetValue(nextItem);

                        int comparison = (oStart != null) ?
                            ((oEnd != null) ?
                            Comparer<object>.Default.Compare(oStart, oEnd) :
                            1)
                            : -1;

                        if (this.SortDirectionCore == ListSortDirection.Descending)
                        {
                            comparison *= -1;
                        }

                        if (comparison > 0)
                        {
                            return false;
                        }
                    }
                }

                return true;
            }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get
            {
                return this.sortDirection;
            }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get
            {
                return this.sortProperty;
            }
        }

        /// <summary>
        /// Sorts like the other lists: in ascending order nulls come first and equal each other,
        /// other values go through Comparer&lt;object&gt;.Default, and descending flips the sign.
        /// List.Sort is not stable, so groups with equal names may swap places.
        /// </summary>
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            this.sortProperty = prop;
            this.sortDirection = direction;

            ((List<WindowCallSizeGroup>)this.Items).Sort((WindowCallSizeGroup lhs, WindowCallSizeGroup rhs) =>
            {
                if (this.sortProperty != null)
                {
                    object oStart = lhs == null ? null : this.sortProperty.GetValue(lhs);
                    object oEnd = rhs == null ? null : this.sortProperty.GetValue(rhs);

                    int comparison = (oStart != null) ?
                        ((oEnd != null) ?
                        Comparer<object>.Default.Compare(oStart, oEnd) :
                        1)
                        : ((oEnd != null) ? -1 : 0);

                    if (this.sortDirection == ListSortDirection.Descending)
                    {
                        comparison *= -1;
                    }

                    return comparison;
                }

                return 0;
            });

            // A reset with index -1 tells listeners the whole list changed rather than a single
            // item.
            this.OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        /// <summary>
        /// Only clears the stored sort state; the groups keep their current order.
        /// </summary>
        protected override void RemoveSortCore()
        {
            this.sortDirection = ListSortDirection.Ascending;
            this.sortProperty = null;
        }

        public void Sort()
        {
            this.Sort(ListSortDirection.Ascending);
        }

        /// <summary>
        /// Takes the Name descriptor from a fresh group; Name is a string, so ordering follows the
        /// string's own culture-aware comparison.
        /// </summary>
        public void Sort(ListSortDirection Direction)
        {
            // No matter what level is being sorted, it's always done by name
            this.ApplySortCore(
                System.ComponentModel.TypeDescriptor.GetProperties(new WindowCallSizeGroup()).Find("Name", false),
                Direction);
        }
        #endregion

        /// <summary>
        /// Returns the first group whose ID matches, or null if none does; the loop stops at the
        /// first hit.
        /// </summary>
        public WindowCallSizeGroup GetItem(int groupID)
        {
            WindowCallSizeGroup WCSG = null;
            // Look through each of the items for the specified group
            foreach (WindowCallSizeGroup group in this)
            {
                // Does the group ID match?
                if (group.ID == groupID)
                {
                    WCSG = group;
                    break;
                }
            }   // foreach (WindowCallSizeGroup group in this)

            return WCSG;

        }

    }   // public class WindowCallSizeGroupList : BindingList<WindowCallSizeGroup>

    /// <summary>
    /// One case a group applies to, identified by five Template selections.
    /// </summary>
    public class WindowCallSizeCase
    {
        #region Properties

        /// <summary>
        /// Returns a short text description of the case.
        /// </summary>
        public string ShortDescription
        {
            // Rebuilt on every read, so the description always reflects the templates currently
            // assigned; sorting by this property rebuilds it on each comparison.
            get
            {
                BuildShortDescription();
                return m_sShortDesc;
            }
        }   // string ShortDescription

        /// <summary>
        /// Series for this case.
        /// </summary>
        public Template Series
        {
            get { return m_oSeries; }
            set { m_oSeries = value; }
        }   // public Template Series

        /// <summary>
        /// Product type for this case.
        /// </summary>
        public Template ProductType
        {
            get { return m_oPT; }
            set { m_oPT = value; }
        }   // public Template ProductType

        /// <summary>
        /// Product shape for this case.
        /// </summary>
        public Template Shape
        {
            get { return m_oShape; }
            set { m_oShape = value; }
        }   // public Template Shape

        /// <summary>
        /// Base product type for this case.
        /// </summary>
        public Template BaseProductType
        {
            get { return m_oBPT; }
            set { m_oBPT = value; }
        }   // public Template BaseProductType

        /// <summary>
        /// Product configuration for this case.
        /// </summary>
        public Template ProductConfig
        {
            get { return m_oPC; }
            set { m_oPC = value; }
        }   // public Template ProductConfig
        #endregion

        #region Fields

        /// <summary>
        /// Cache written only by BuildShortDescription; callers read it through ShortDescription,
        /// which refreshes it first.
        /// </summary>
        private string m_sShortDesc;

        private Template m_oSeries;

        private Template m_oPT;

        private Template m_oShape;

        private Template m_oBPT;

        private Template m_oPC;
        #endregion

        #region Constructors
        /// <summary>
        /// Default constructor.
        /// </summary>
        public WindowCallSizeCase()
        {
            // Each slot starts as a new Template with an empty backend name and ID 0, so a fresh
            // case's short description is empty after trimming.
            m_sShortDesc = string.Empty;
            m_oBPT = new Template();
            m_oPC = new Template();
            m_oPT = new Template();
            m_oSeries = new Template();
            m_oShape = new Template();
        }   // public WindowCallSizeCase()
        #endregion

        #region Methods
        /// <summary>
        /// Joins the backend names with single spaces in this order: series, product type, base
        /// product type, shape, product configuration, and then trims the result. The base product
        /// type is left out when its backend name equals the product type's, and the configuration
        /// appears only when its ID is above 0. Example: series S1, product type DH, base product
        /// type DH, shape Rect and configuration ID 0 give "S1 DH Rect"; configuration ID 3 named
        /// Cfg gives "S1 DH Rect Cfg".
        /// </summary>
        private void BuildShortDescription()
        {
            m_sShortDesc = String.Empty;

            // A null series leaves the text empty; the leading space added by the next step is
            // removed by the final Trim.
            if (m_oSeries != null)
            {
                m_sShortDesc = m_oSeries.BackendName;
            }

            if (m_oPT != null)
            {
                m_sShortDesc = m_sShortDesc + " " + m_oPT.BackendName;
            }

            if ((m_oBPT != null) && (!m_oPT.BackendName.Equals(m_oBPT.BackendName)))
            {
                m_sShortDesc = m_sShortDesc + " " + m_oBPT.BackendName;
            }

            if (m_oShape != null)
            {
                m_sShortDesc = m_sShortDesc + " " + m_oShape.BackendName;
            }

            // ID 0 is the value used by ProductConfigStandard and by GetByType's blank entries,
            // and such a configuration is left out of the description.
            if ((m_oPC != null) && (m_oPC.ID > 0))
            {
                m_sShortDesc = m_sShortDesc + " " + m_oPC.BackendName;
            }

            // Trim any leading or trailing blanks.
            m_sShortDesc = m_sShortDesc.Trim();
        }   // private void BuildShortDescription()
        #endregion
    }   // public class WindowCallSizeCase

    /// <summary>
    /// Bindable list of cases with sort support and lookup by short description.
    /// </summary>
    public class WindowCallSizeCaseList : BindingList<WindowCallSizeCase>
    {
        #region Sorter

        private ListSortDirection sortDirection;
        private PropertyDescriptor sortProperty;

        protected override bool SupportsSortingCore
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Same adjacent-pair check as the group list. Because the sort property is
        /// ShortDescription, each read rebuilds both cases' text.
        /// </summary>
        protected override bool IsSortedCore
        {
            get
            {
                for (int i = 0 ; i < (this.Items.Count - 1) ; ++i)
                {
                    WindowCallSizeCase currentItem = this.Items[i];
                    WindowCallSizeCase nextItem = this.Items[i + 1];

                    if (this.SortPropertyCore != null)
                    {
                        object oStart = currentItem == null ? null : this.SortPropertyCore.GetValue(currentItem);
                        object oEnd = nextItem == null ? null : this.SortPropertyCore.GetValue(nextItem);

                        int comparison = (oStart != null) ?
                            ((oEnd != null) ?
                            Comparer<object>.Default.Compare(oStart, oEnd) :
                            1)
                            : -1;

                        if (this.SortDirectionCore == ListSortDirection.Descending)
                        {
                            comparison *= -1;
                        }

                        if (comparison > 0)
                        {
                            return false;
                        }
                    }
                }

                return true;
            }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get
            {
                return this.sortDirection;
            }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get
            {
                return this.sortProperty;
            }
        }

        /// <summary>
        /// Sorts in place with nulls first in ascending order and a sign flip for descending, then
        /// raises one reset so bound controls reload.
        /// </summary>
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            this.sortProperty = prop;
            this.sortDirection = direction;

            ((List<WindowCallSizeCase>)this.Items).Sort((WindowCallSizeCase lhs, WindowCallSizeCase rhs) =>
            {
                if (this.sortProperty != null)
                {
                    object oStart = lhs == null ? null : this.sortProperty.GetValue(lhs);
                    object oEnd = rhs == null ? null : this.sortProperty.GetValue(rhs);

                    int comparison = (oStart != null) ?
                        ((oEnd != null) ?
                        Comparer<object>.Default.Compare(oStart, oEnd) :
                        1)
                        : ((oEnd != null) ? -1 : 0);

                    if (this.sortDirection == ListSortDirection.Descending)
                    {
                        comparison *= -1;
                    }

                    return comparison;
                }

                return 0;
            });

            this.OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            this.sortDirection = ListSortDirection.Ascending;
            // Only the sort state is cleared; the cases stay where they are.
            this.sortProperty = null;
        }

        public void Sort()
        {
            this.Sort(ListSortDirection.Ascending);
        }

        /// <summary>
        /// Takes the ShortDescription descriptor from a fresh case; each comparison reads that
        /// property and rebuilds the text of both cases.
        /// </summary>
        public void Sort(ListSortDirection Direction)
        {
            // Cases are always sorted by their short description
            this.ApplySortCore(
                System.ComponentModel.TypeDescriptor.GetProperties(new WindowCallSizeCase()).Find("ShortDescription", false),
                Direction);
        }
        #endregion

        /// <summary>
        /// Overload that takes a description string rather than a case. It compares with
        /// string.Equals, which is ordinal and case-sensitive, and returns true at the first match;
        /// each read of ShortDescription rebuilds that case's text.
        /// </summary>
        public bool Contains(string Description)
        {
            foreach (WindowCallSizeCase oCase in this)
            {
                if (oCase.ShortDescription.Equals(Description))
                {
                    return true;
                }
            }
            return false;
        }
    }   // public class WindowCallSizeCaseList : BindingList<WindowCallSizeCase>
}   // namespace WeltaRiaEditor
