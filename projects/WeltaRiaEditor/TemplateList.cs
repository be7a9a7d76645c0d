/*
 * Keeps Template objects in a bindable list with sorting by any property through the BindingList
 * sort hooks, plus lookups by ID or WID, removal by ID, and filtered copies by template type. The
 * sort state lives in two fields: ApplySortCore sets them and RemoveSortCore clears them, and
 * IsSortedCore re-checks the current order against them each time it is read. GetByType builds a
 * new list of the same Template instances and can append a blank entry. It can also sort that list
 * by display name ascending through the public Sort.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace WeltaRiaEditor
{
    public class TemplateList : BindingList<Template>
    {
        /// <summary>
        /// When true, GetByType appends a blank template to the lists it returns.
        /// </summary>
        private bool m_bBlankAnswers;
        private ListSortDirection sortDirection;
        private PropertyDescriptor sortProperty;

        public bool AddBlankAnswers
        {
            get { return m_bBlankAnswers; }
            set { m_bBlankAnswers = value; }
        }

        /// <summary>
        /// Display name given to that blank template; it is empty by default.
        /// </summary>
        public string BlankAnswerDisplayName { get; set; }

        public TemplateList()
        {
            this.BlankAnswerDisplayName = String.Empty;
        }

        protected override bool SupportsSortingCore
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Reports whether the items are in order for the stored property and direction by
        /// comparing each adjacent pair. It reports true when there is no sort property or there
        /// are fewer than two items.
        /// </summary>
        protected override bool IsSortedCore
        {
            get
            {
                for (int i = 0 ; i < (this.Items.Count - 1) ; ++i)
                {
                    Template template1 = this.Items[i];
                    Template template2 = this.Items[i + 1];

                    if (this.SortPropertyCore != null)
                    {
                        object oStart = template1 == null ? null : this.SortPropertyCore.GetValue(template1);
                        object oEnd = template2 == null ? null : this.SortPropertyCore.GetValue(template2);

                        // Null handling in ascending order: a value followed by null gives 1 (out
                        // of order), and a null followed by anything gives -1 (in order).
                        int comparison = (oStart != null) ?
                            ((oEnd != null) ?
                            Comparer<object>.Default.Compare(oStart, oEnd) :
                            1)
                            : -1;

                        // Descending flips the sign, so the same check requires each value to be
                        // no smaller than the next.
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
        /// Records the property and direction, then sorts the underlying list in place. Items is
        /// cast to List&lt;Template&gt;, which is what the BindingList default constructor used
        /// here backs the list with. In ascending order nulls come first and compare equal to each
        /// other; other values go through Comparer&lt;object&gt;.Default, which uses their
        /// IComparable.
        /// </summary>
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            this.sortProperty = prop;
            this.sortDirection = direction;

            ((List<Template>)this.Items).Sort((Template lhs, Template rhs) =>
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

                // With no sort property every pair compares equal; List.Sort is not stable, so
                // items may still change their relative order.
                return 0;
            });

            // The in-place sort raises no per-item events, so one reset notification tells bound
            // controls to reload the whole list.
            this.ResetBindings();
        }

        /// <summary>
        /// Only clears the stored sort state; the items keep their current order.
        /// </summary>
        protected override void RemoveSortCore()
        {
            this.sortDirection = ListSortDirection.Ascending;
            this.sortProperty = null;
        }

        /// <summary>
        /// Adds each item through Add, so every insertion raises its own list-changed event; a null
        /// argument adds nothing.
        /// </summary>
        public void AddRange(TemplateList items)
        {
            if (items != null)
            {
                foreach (Template myTemp in items)
                {
                    this.Add(myTemp);
                }
            }
        }
        public void RemoveAllByID(int ID)
        {
            // Walks from the end so that removing an item does not shift indices still to be
            // visited; for example, IDs [5, 5, 7] with ID 5 removes index 1 and then index 0.
            for (int i = this.Items.Count - 1; i >= 0; --i)
            {
                if (this.Items[i].ID == ID)
                {
                    this.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Return all items within the TemplateList filtered by type, sorted.
        /// </summary>
        /// <param name="Type"></param>
        /// <returns></returns>
        public TemplateList GetByType(int Type)
        {
            // Casts the number to TemplateTypes; the result is sorted.
            return this.GetByType((TemplateTypes)Type);
        }

        /// <summary>
        /// Return all items within the TemplateList filtered by type and sort
        /// depending on bSort.
        /// </summary>
        /// <param name="Type"></param>
        /// <param name="bSort"></param>
        /// <returns></returns>
        public TemplateList GetByType(int Type, Boolean bSort)
        {
            return this.GetByType((TemplateTypes)Type, bSort);
        }
        /// <summary>
        /// Return all items within the TemplateList filtered by type.
        /// </summary>
        /// <param name="Type"></param>
        /// <returns></returns>
        public TemplateList GetByType(TemplateTypes Type)
        {
            // Sorting is on by default here, and inactive items are kept.
            return this.GetByType(Type, true);
        }
        /// <summary>
        /// Return all items within the TemplateList filtered by type
        /// and sort depending on bSort.
        /// </summary>
        /// <param name="Type"></param>
        /// <param name="bSort"></param>
        /// <returns></returns>
        public TemplateList GetByType(TemplateTypes Type, Boolean bSort)
        {
            // Return items with the current type
            return GetByType(Type, bSort, false);
        }
        /// <summary>
        /// Return all items within the TemplateList filtered by type 
        /// and sort depending on bSort and filter inactive items depending
        /// on bOnlyActiveItems.
        /// </summary>
        /// <param name="Type"></param>
        /// <param name="bSort"></param>
        /// <param name="bOnlyActiveItems"></param>
        /// <returns></returns>
        public TemplateList GetByType(TemplateTypes Type, Boolean bSort, Boolean bOnlyActiveItems)
        {
            // The result is a new TemplateList with AddBlankAnswers false and an empty blank
            // display name; these settings are not copied from this list. It holds the same
            // Template instances as this list.
            TemplateList oList = new TemplateList();

            // Blanket code to make old ProductType templates equal new baseproduct type templates
            if (Type == TemplateTypes.BaseProductType)
            {
                // A BaseProductType request is matched against ProductType templates, and any
                // blank entry is created with ProductType as well.
                Type = TemplateTypes.ProductType;
            }

            foreach (Template item in this)
            {
                if (item.Type == Type)
                {
                    if (bOnlyActiveItems)
                    {
                        if (item.Active)
                        {
                            oList.Add(item);
                        }
                    }
                    else
                    {
                        oList.Add(item);
                    }
                }
            }

            // Are we adding blank answers ?
            if (m_bBlankAnswers)
            {
                // Looking for answer zero in a product configuration?
                if ((Type != TemplateTypes.ProductConfiguration) || (oList.GetByID(0) == null))
                {
                    // For ProductConfiguration, the blank template is added only when no item with
                    // ID 0 passed the filter. For every other type it is added even if an item
                    // with ID 0 is already present. The blank entry is active, has ID 0 and has
                    // empty backend name, WID and WSID.
                    Template oBlankAnswer = new Template();
                    oBlankAnswer.Active = true;
                    oBlankAnswer.BackendName = String.Empty;
                    oBlankAnswer.DisplayName = this.BlankAnswerDisplayName;
                    oBlankAnswer.ID = 0;
                    oBlankAnswer.Type = Type;
                    oBlankAnswer.WID = String.Empty;
                    oBlankAnswer.WSID = String.Empty;

                    // Add the blank answer to the list
                    oList.Add(oBlankAnswer);
                }
            }

            // Sort?
            if (bSort)
            {
                // Sorts by DisplayName ascending, so the blank entry's position depends on
                // BlankAnswerDisplayName.
                oList.Sort();
            }

            return oList;
        }
        /// <summary>
        /// Return Template with matching ID and null if not found.
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        public Template GetByID(int ID)
        {
            // Linear scan that returns the first item with the ID, so later items with the same ID
            // are never returned.
            foreach (Template item in this)
            {
                if (item.ID == ID)
                {
                    return item;
                }
            }
            return null;
        }
        /// <summary>
        /// Same scan, but the type must also match, which tells apart items that share an ID under
        /// different types.
        /// </summary>
        public Template GetByID(int ID, TemplateTypes type)
        {
            foreach (Template item in this)
            {
                if (item.ID == ID && item.Type == type)
                {
                    return item;
                }
            }
            return null;
        }
        /// <summary>
        /// Return Template with matching WID and null if not found.
        /// </summary>
        /// <param name="WID"></param>
        /// <returns></returns>
        public Template GetByWID(int WID)
        {
            foreach (Template item in this)
            {
                // Compares the stored WID text with the number's decimal form, so only an exact
                // text match counts; for example, a stored WID of "007" does not match 7.
                if (item.WID.Equals(WID.ToString()))
                {
                    return item;
                }
            }
            return null;
        }

        public void Sort()
        {
            this.Sort(ListSortDirection.Ascending);
        }

        public void Sort(ListSortDirection Direction)
        {
            // Takes the DisplayName property descriptor from a throwaway Template; if no such
            // property were found, the descriptor would be null and every pair would compare
            // equal.
            this.ApplySortCore(
                System.ComponentModel.TypeDescriptor.GetProperties(new Template()).Find("DisplayName", false),
                Direction);
        }

    }

}
