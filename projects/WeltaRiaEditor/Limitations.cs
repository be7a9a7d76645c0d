using System;
using System.Collections.Generic;
using System.ComponentModel;
using WeltaRia;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Paradigm's Limitation object
    /// Contains limitation for a product to be configured properly
    /// Point of sale app, cad drawing,etc.  Backend Logic of Limitation lives in Paradigm Logic
    /// </summary>
    public class Limitation
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public Limitation()
        {
            // Defaults are ID -1, External users and visible. Values stays null rather than empty
            // until assigned, which is why the list methods below check Values for null.
            m_iID = -1;
            m_sBackendName = string.Empty;
            m_eType = LimitationTypes.None;
            m_eUserType = LimitationUserTypes.External;
            m_lValues = null;
            m_bStandard = false;
            m_bValueIsNumeric = false;
            m_bVisible = true;
        }
        private int m_iID;
        private string m_sBackendName;
        private LimitationTypes m_eType;
        private LimitationUserTypes m_eUserType;
        private LimitationValueList m_lValues;
        private bool m_bStandard;
        private bool m_bVisible;
        private bool m_bValueIsNumeric;

        /// <summary>
        /// Database Primary Key
        /// </summary>
        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        /// <summary>
        /// Backend name, used by p+
        /// </summary>
        public string BackendName
        {
            get { return m_sBackendName; }
            set { m_sBackendName = value; }
        }

        /// <summary>
        /// The type (Template, Answer, etc).
        /// </summary>
        public LimitationTypes LimitationType
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        /// <summary>
        /// Internal, External, or Both. Which group can see this limitation
        /// </summary>
        public LimitationUserTypes UserType
        {
            get { return m_eUserType; }
            set { m_eUserType = value; }
        }

        /// <summary>
        /// Values taken on per Template Instance for this limitation
        /// </summary>
        public LimitationValueList Values
        {
            get { return m_lValues; }
            set { m_lValues = value; }
        }

        /// <summary>
        /// True for P+'s predefined Standard Limitations
        /// </summary>
        public bool Standard
        {
            get { return m_bStandard; }
            set { m_bStandard = value; }
        }

        /// <summary>
        /// A limitation can be "invisible", and can't be seen in conguration results
        /// </summary>
        public bool Visible
        {
            get { return m_bVisible; }
            set { m_bVisible = value; }
        }

        /// <summary>
        /// A limitation value can be numeric or non
        /// </summary>
        public bool ValueIsNumeric
        {
            get { return m_bValueIsNumeric; }
            set { m_bValueIsNumeric = value; }
        }

        public Limitation Clone()
        {
            Limitation lmt = new Limitation();
            lmt.BackendName = this.BackendName;
            lmt.ID = this.ID;
            lmt.LimitationType = this.LimitationType;
            lmt.Standard = this.Standard;
            lmt.UserType = this.UserType;
            lmt.ValueIsNumeric = this.ValueIsNumeric;
            if (this.Values != null)
            {
                // Each copied value belongs to the new limitation. Cloning the value's own
                // Limitation instead would come back here through the values it holds.
                lmt.Values = new LimitationValueList();
                foreach (LimitationValue val in this.Values)
                {
                    lmt.Values.Add(val.Clone(lmt));
                }
            }
            lmt.Visible = this.Visible;
            return lmt;
        }

        /// <summary>
        /// Returns empty instead of null so bound controls always get display text.
        /// </summary>
        public override string ToString()
        {
            if (this.m_sBackendName != null)
                return this.m_sBackendName;
            else
                return string.Empty;
        }
    }

    public class LimitationList : BindingList<Limitation>
    {
        /// <summary>
        /// Same one-column sorting scheme as the other bindable lists in this editor.
        /// </summary>
        protected override bool SupportsSortingCore { get { return true; } }
        /// <summary>
        /// Neighbours must be strictly in order; equal neighbours or a null sort property behave as
        /// in the other lists.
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
        /// Sorts in place with null values first when ascending, then raises a Reset ListChanged
        /// event.
        /// </summary>
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            this.sortProperty = prop;
            this.sortDirection = direction;
            ((List<Limitation>)this.Items).Sort((lhs, rhs) =>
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
        protected override void RemoveSortCore()
        {
            this.sortDirection = ListSortDirection.Ascending;
            this.sortProperty = null;
        }

        /// <summary>
        /// Sorts by BackendName; a direction can be given through the overload below.
        /// </summary>
        public void Sort()
        {
            this.Sort(ListSortDirection.Ascending);
        }

        public void Sort(ListSortDirection Direction)
        {
            this.ApplySortCore(TypeDescriptor.GetProperties(new Limitation()).Find("BackendName", false), Direction);
        }

        /// <summary>
        /// Adds the same Limitation instances rather than copies. A null or empty source is a
        /// no-op, and each Add raises its own ListChanged.
        /// </summary>
        public void AddRange(LimitationList values)
        {
            if (values == null || values.Count == 0) return;
            foreach (Limitation lim in values)
            {
                this.Add(lim);
            }
        }

        /// <summary>
        /// Same behaviour as the LimitationList overload, for a plain List.
        /// </summary>
        public void AddRange(List<Limitation> values)
        {
            if (values == null || values.Count == 0) return;
            foreach (Limitation lim in values)
            {
                this.Add(lim);
            }
        }

        /// <summary>
        /// Gets the a list of limitation types that will be excluded from drawings diPlay
        /// Currently excludes None, Neutral Post and Manual Drawing
        /// </summary>
        /// <returns></returns>
        public static List<LimitationTypes> LimitationTypesExclusionList()
        {
            // Collects every LimitationTypes value except None, NeutralPost and ManualDrawing, in
            // Enum.GetValues order.
            List<LimitationTypes> lst = new List<LimitationTypes>();

            foreach (LimitationTypes lim in Enum.GetValues(typeof(LimitationTypes)))
            {
                if (lim != LimitationTypes.None && lim != LimitationTypes.NeutralPost &&
                    lim != LimitationTypes.ManualDrawing)
                    lst.Add(lim);
            }
            return lst;
        }

        /// <summary>
        /// Gets a list of limitations that Have Template Levels as their type ( std )
        /// </summary>
        /// <param name="Visible">Visible or Invisible Std Limitations</param>
        /// <returns>LimitationList that match criteria specified</returns>
        public LimitationList GetStandardLimitations(bool Visible)
        {
            // Visible must equal the argument exactly and UserType is ignored. The result is a new
            // list holding the same instances.
            LimitationList limits = new LimitationList();
            foreach (Limitation lim in this)
            {
                if (lim.Standard && lim.Visible == Visible)
                    limits.Add(lim);
            }
            return limits;
        }
        /// <summary>
        /// Gets a list of limitation that Have template levels as thier type ( std )
        /// </summary>
        /// <param name="eUserType">Internal or External</param>
        /// <param name="Visible">If they can be seen externally ( like on the video cards )</param>
        /// <returns>LimitationList that match criteria specified</returns>
        public LimitationList GetStandardLimitations(LimitationUserTypes eUserType, bool Visible)
        {
            // Standard, UserType and Visible must all match; UserType is compared by equality
            // only.
            LimitationList limits = new LimitationList();
            foreach (Limitation lim in this)
            {
                if (lim.Standard && lim.UserType == eUserType && lim.Visible == Visible)
                    limits.Add(lim);
            }
            return limits;
        }

        /// <summary>
        /// Keeps standard, hidden limitations that hold at least one value; a null Values and an
        /// empty Values are both skipped.
        /// </summary>
        public LimitationList GetNonVisibleStandardLimitationsWithValues()
        {
            LimitationList limits = new LimitationList();
            foreach (Limitation lim in this.GetStandardLimitations(false))
            {
                if (lim.Values != null && lim.Values.Count > 0)
                {
                    limits.Add(lim);
                }
            }
            return limits;
        }

        /// <summary>
        /// Gets a list of limitations that are not standard ( Have Limitation Levels as their type ).  Generally range from manual drawing to shown on quote, etc
        /// </summary>
        /// <param name="eUserType">Internal or External</param>
        /// <returns>LimitationList that match criteria specified</returns>
        public LimitationList GetNonStandardLimitations(LimitationUserTypes eUserType)
        {
            // Keeps non-standard limitations of exactly this UserType; Visible is not considered.
            LimitationList limits = new LimitationList();
            foreach (Limitation lim in this)
            {
                if (lim.Standard == false && lim.UserType == eUserType)
                    limits.Add(lim);
            }
            return limits;
        }

        /// <summary>
        /// Gets a list of LimitationValues from a LimitationList where the Template Criteria is unique for every element in the collection
        /// ( no duplicate template criteria )
        /// </summary>
        /// <returns>LimitationValueList containing LimitationValues with unique template criteria</returns>
        public LimitationValueList GetValuesWithUniqueCriteria()
        {
            // Keeps the first value seen for each five-template combination across all
            // limitations, judged by FirstMatchExact. A later value with the same combination is
            // dropped even when it belongs to a different limitation. Kept values are the original
            // instances.
            LimitationValueList limits = new LimitationValueList();
            foreach (Limitation lim in this)
            {
                if(lim.Values != null)
                {
                    foreach (LimitationValue limval in lim.Values)
                    {
                        if (limits.Count == 0)
                        {
                            limits.Add(limval);
                        }
                        else if (limits.FirstMatchExact(limval.Series,
                                                        limval.ProductType,
                                                        limval.Shape,
                                                        limval.BaseProductType,
                                                        limval.ProductConfiguration) == null)
                        {
                            limits.Add(limval);
                        }
                    }
                }
                
            }
            return limits;
        }

        /// <summary>
        /// Gets a list of limitation values matching the specified template criteria
        /// </summary>
        /// <param name="Series">Only LimitationValues with this Series</param>
        /// <param name="PType">Only LimitationValues with this Product Type</param>
        /// <param name="Shape">Only LimitationValues with this Shape</param>
        /// <param name="BasePType">Only LimitationValues with this Base Product Type</param>
        /// <param name="PConf">Only LimitationValues with this Product Configuration</param>
        /// <returns>LimitationValueList containing matching template criteria</returns>
        public LimitationValueList GetValuesMatchingCriteria(int Series, int PType, int Shape, int BasePType, int PConf)
        {
            // Compares template IDs rather than Template.Equals. Every matching value is kept, so
            // one limitation can contribute several.
            LimitationValueList limits = new LimitationValueList();
            foreach (Limitation lim in this)
            {
                if (lim.Values != null)
                {
                    foreach (LimitationValue limval in lim.Values)
                    {
                        if (limval.Series.ID == Series &&
                            limval.ProductType.ID == PType &&
                            limval.Shape.ID == Shape &&
                            limval.BaseProductType.ID == BasePType &&
                            limval.ProductConfiguration.ID == PConf)
                        {
                            limits.Add(limval);
                        }
                    }
                }
            }
            return limits;
        }

        /// <summary>
        /// Produces a new list whose items come from Limitation.Clone, so no Limitation instance is
        /// shared with the source.
        /// </summary>
        public LimitationList Clone()
        {
            LimitationList lst = new LimitationList();
            foreach (Limitation lim in this)
            {
                lst.Add(lim.Clone());
            }
            return lst;
        }

    }
}
