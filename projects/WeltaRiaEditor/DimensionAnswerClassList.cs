using System;
using System.ComponentModel;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    // Some notes
    // A DimensionAnswerClass is considered unique by its BackendName-  Display name IS Value
	// There is generally a one to one match with DisplayName and FloatValue and don't know why the backendname / displayname greek
    // This is used for Options, Resting Heights, CallSizes 
    public class DimensionAnswerClass
    {
        /// <summary>
        /// Defaults are empty strings, -1 for FloatValue and Order, Guid.Empty and hidden. Because
        /// the names start empty rather than null, a new answer can be used in the list lookups,
        /// which call Equals on them.
        /// </summary>
        public DimensionAnswerClass()
        {
            m_BackendName = string.Empty;
            m_bVisible = false;
            m_DisplayName = string.Empty;
            m_fValue = -1f;
            m_gID = Guid.Empty;
            m_iOrder = -1;
        }
        private Guid m_gID;
        private string m_DisplayName;
        private string m_BackendName;
        private float m_fValue;
        private int m_iOrder;
        private bool m_bVisible;

        /// <summary>
        /// Database Identifier for a DimensionAnswerClass
        /// </summary>
        public Guid ID
        {
            get
            {
                return m_gID;
            }

            set
            {
                m_gID = value;
            }
        }

        /// <summary>
        /// Name of the dimension
        /// </summary>
        public string DisplayName
        {
            get
            {
                return m_DisplayName;
            }

            set
            {
                m_DisplayName = value;
            }
        }

        /// <summary>
        /// A dimension's value
        /// </summary>
        public float FloatValue
        {
            get
            {
                return m_fValue;
            }

            set
            {
                m_fValue = value;
            }
        }
        /// <summary>
        /// For displays sort purposes
        /// </summary>
        public int Order
        {
            get
            {
                return m_iOrder;
            }

            set
            {
                m_iOrder = value;
            }
        }
        /// <summary>
        /// Whether or not this answer is visible
        /// </summary>
        public bool Visible
        {
            get
            {
                return m_bVisible;
            }

            set
            {
                m_bVisible = value;
            }
        }
        /// <summary>
        /// backend's global name for this
        /// </summary>
        public string BackendName
        {
            get
            {
                return m_BackendName;
            }

            set
            {
                m_BackendName = value;
            }
        }
    }
    /// <summary>
    /// Bindable list of dimension answers. The lookups below treat BackendName as the identity of
    /// an answer, and string Equals here is ordinal and case-sensitive.
    /// </summary>
    public class DimensionAnswerClassList : BindingList<DimensionAnswerClass>
    {
        protected override bool SupportsSortingCore { get { return true; } }
        /// <summary>
        /// Strictly-in-order check on neighbours: equal neighbours report false, and no sort
        /// property means true.
        /// </summary>
        protected override bool IsSortedCore
        {
            get
            {
                for (int i = 0; i < this.Items.Count - 1; i++)
                {
                    var lhs = this.Items[i];
                    var rhs = this.Items[i + 1];

                    var prop = this.SortPropertyCore;
                    if (prop != null)
                    {
                        var lhsValue = (lhs == null) ? (null) : (prop.GetValue(lhs));
                        var rhsValue = (rhs == null) ? (null) : (prop.GetValue(rhs));
                        int diff;
                        if (lhsValue == null)
                            diff = -1;
                        else if (rhsValue == null)
                            diff = 1;
                        else
                            diff = Comparer<object>.Default.Compare(lhsValue, rhsValue);

                        if (this.SortDirectionCore == ListSortDirection.Descending)
                            diff = -diff;

                        if (diff >= 0)
                            return false;
                    }
                }

                return true;
            }
        }
        protected override ListSortDirection SortDirectionCore { get { return this.sortDirection; } }
        protected override PropertyDescriptor SortPropertyCore { get { return this.sortProperty; } }
        ListSortDirection sortDirection; PropertyDescriptor sortProperty;
        /// <summary>
        /// Sorts the backing list in place, then raises a Reset ListChanged. Null items or null
        /// values go first when ascending and last when descending.
        /// </summary>
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            this.sortProperty = prop;
            this.sortDirection = direction;
            ((List<DimensionAnswerClass>)this.Items).Sort((lhs, rhs) =>
            {
                var sortProp = this.sortProperty;
                if (sortProp != null)
                {
                    var lhsValue = (lhs == null) ? (null) : (sortProp.GetValue(lhs));
                    var rhsValue = (rhs == null) ? (null) : (sortProp.GetValue(rhs));
                    int diff;
                    if (lhsValue == null && rhsValue == null)
                        diff = 0;
                    else if (lhsValue == null)
                        diff = -1;
                    else if (rhsValue == null)
                        diff = 1;
                    else
                        diff = Comparer<object>.Default.Compare(lhsValue, rhsValue);

                    if (this.sortDirection == ListSortDirection.Descending)
                        diff = -diff;
                    return diff;
                }
                return 0;
            });

            this.OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }
        /// <summary>
        /// Clears the sort settings but leaves the items in their current order.
        /// </summary>
        protected override void RemoveSortCore()
        {
            this.sortDirection = ListSortDirection.Ascending;
            this.sortProperty = null;
        }

        /// <summary>
        /// Returns true if this instance contains a DimensionAnswerClass with the specified BackendName
        /// </summary>
        /// <param name="BackendName">BackendName to look for</param>
        /// <returns>True if this instance contains a DimensionAnswerClass with the specified BackendName, false otherwise</returns>
        public bool Contains(string BackendName)
        {
            foreach (DimensionAnswerClass answer in this)
            {
                if (answer.BackendName.Equals(BackendName))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Returns true if this instances contains a DimensionAnswerClass with the specified BackendName and FloatValue
        /// </summary>
        /// <param name="BackendName">DimensionAnswerClass BackendName</param>
        /// <param name="FloatValue">DimensionAnswerClass FloatValue</param>
        /// <returns>True if this instances contains a DimensionAnswerClass with the specified BackendName and FloatValue, false otherwise</returns>
        public bool Contains(string BackendName, float FloatValue)
        {
            foreach (DimensionAnswerClass answer in this)
            {
                if (answer.BackendName.Equals(BackendName))
                    if (answer.FloatValue.Equals(FloatValue))
                        return true;
            }
            return false;
        }
        /// <summary>
        /// Returns the first match in this instance for the specific DimensionAnswerClass BackendName
        /// </summary>
        /// <param name="sBackendName">Backend Name to look for</param>
        /// <returns>Returns DimensionAnswerClass with specified BackendName, null otherwise</returns>
        public DimensionAnswerClass GetByBackendName(string sBackendName)
        {
            foreach (DimensionAnswerClass answer in this)
            {
                if (answer.BackendName.Equals(sBackendName))
                    return answer;
            }
            return null;
        }
        /// <summary>
        /// Returns the first match in this instance for the specific DimensionAnswerClass DisplayName
        /// </summary>
        /// <param name="sDisplayName">Display Name to look for</param>
        /// <returns>DimensionAnswerClass with specified DisplayName, null otherwise</returns>
        public DimensionAnswerClass GetByDisplayName(string sDisplayName)
        {
            foreach (DimensionAnswerClass answer in this)
            {
                if (answer.DisplayName.Equals(sDisplayName))
                    return answer;
            }
            return null;
        }
        /// <summary>
        /// Searches in two passes. The first needs an exact DisplayName plus an equal FloatValue.
        /// The optional second pass tolerates case and trailing whitespace only. For example, "Low
        /// E " matches "low e" in the second pass, but " Low E" does not.
        /// </summary>
        public DimensionAnswerClass GetByDisplayNameAndFloatValue(string DisplayName, float Value, bool ignoreCaseAndTrailingWS)
        {
            foreach (DimensionAnswerClass insulStyle in this)
            {
                if (insulStyle != null)
                {
                    if (insulStyle.DisplayName.Equals(DisplayName))
                    {
                        if (Value.Equals(insulStyle.FloatValue))
                        {
                            return insulStyle;
                        }
                    }
                }
            }

            // The fallback runs only when the exact pass found nothing, so an exact match always
            // wins over a looser one.
            if (ignoreCaseAndTrailingWS)
            {
                DisplayName = DisplayName.TrimEnd();

                foreach (DimensionAnswerClass insulStyle in this)
                {
                    if (insulStyle != null)
                    {
                        if (insulStyle.DisplayName.TrimEnd().Equals(DisplayName, StringComparison.CurrentCultureIgnoreCase))
                        {
                            if (Value.Equals(insulStyle.FloatValue))
                            {
                                return insulStyle;
                            }
                        }
                    }
                }
            }

            return null;

        }

        // Sorts alphabetically
        public void Sort()
        {
            // Compares BackendName as text rather than FloatValue, so "10" sorts before "9".
            Sort(ListSortDirection.Ascending, "BackendName");
        }

        // BackendName
        public void Sort(ListSortDirection Direction)
        {
            Sort(Direction, "BackendName");
        }

        /// <summary>
        /// PropertyName is matched case-sensitively. A name that finds no property leaves the sort
        /// property null, and then every pair compares equal.
        /// </summary>
        public void Sort(ListSortDirection Direction, string PropertyName)
        {
            this.ApplySortCore(TypeDescriptor.GetProperties(new DimensionAnswerClass()).Find(PropertyName, false), Direction);
        }

    }
}
