/*
 * Describes a window call size as height, width and radius answers, with a sortable, bindable list
 * of such sizes. The list reduces its entries to distinct heights, widths or radii keyed on each
 * answer's BackendName, optionally sorted by that name through DimensionAnswerClassList.Sort. It
 * also finds a size by the DisplayName and FloatValue of its height and width. Sorting through the
 * BindingList interface goes to ApplySortCore, which records the property and direction that
 * IsSortedCore reads and RemoveSortCore resets.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;

namespace WeltaRiaEditor
{
    public class WindowCallSizeAnswer
    {
        public WindowCallSizeAnswer()
        {
            // All three answers start as default DimensionAnswerClass objects with an empty
            // BackendName and a FloatValue of -1, so the Unique methods and Contains can read them
            // on a new object.
            Height = new DimensionAnswerClass();
            Width = new DimensionAnswerClass();
            Radius = new DimensionAnswerClass();
            UsesCallSizeGrid = false;
        }

        /// <summary>
        /// As consts, these strings are compiled into each assembly that uses them, so changing one
        /// means rebuilding those callers.
        /// </summary>
        public const string WindowCallWidthDimensionBackendName = "Call Width";
        public const string WindowCallHeightDimensionBackendName = "Call Height";
        public const string WindowsetCallWidthDimensionBackendName = "Overall Call Width";
        public const string WindowsetCallHeightDimensionBackendName = "Overall Call Height";

        // Editor used to use a CallSize, but have started using DimensionAnswerClass in the CallSizeGrid instead and what not.  No
        // reason not to use this across the editor. Big deal that used a CallSize here but this is cleaner and consistent. Can 
        // convert between them easily
        public DimensionAnswerClass Height { get; set; }
        public DimensionAnswerClass Width { get; set; }
        public DimensionAnswerClass Radius { get; set; }
        public bool UsesCallSizeGrid { get; set; }
    }

    // this is used to return unique call sized from a Window
    public class WindowCallSizeAnswerList : BindingList<WindowCallSizeAnswer>
    {
        /// <summary>
        /// Returning true lets bound controls request sorting through IBindingList.ApplySort, which
        /// reaches ApplySortCore.
        /// </summary>
        protected override bool SupportsSortingCore { get { return true; } }
        protected override bool IsSortedCore
        {
            get
            {
                // The list reports sorted only if each adjacent pair is strictly in order for the
                // current direction. Zero or one item, or no sort property, reports true, and
                // values 1, 2, 2 report false because the equal neighbours give diff 0.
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
        /// <summary>
        /// Both fields are set only by ApplySortCore and reset by RemoveSortCore; the direction
        /// defaults to Ascending, the first enum value.
        /// </summary>
        ListSortDirection sortDirection; PropertyDescriptor sortProperty;
        /// <summary>
        /// Sorts the backing List&lt;T&gt; in place, then raises a Reset ListChanged event. A
        /// null item or null property value sorts first when ascending and last when
        /// descending. Non-null values are compared through Comparer&lt;object&gt;.Default.
        /// </summary>
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            this.sortProperty = prop;
            this.sortDirection = direction;
            ((List<WindowCallSizeAnswer>)this.Items).Sort((lhs, rhs) =>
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

            // Sorting the inner List<T> directly raises no ListChanged events, so this Reset makes
            // bound views reread the whole list.
            this.OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }
        protected override void RemoveSortCore()
        {
            // Only the recorded sort settings are cleared; the items keep the order the last sort
            // left them in.
            this.sortDirection = ListSortDirection.Ascending;
            this.sortProperty = null;
        }
        public DimensionAnswerClassList GetUniqueHeights()
        {
            return GetUniqueHeights(true);
        }
        public DimensionAnswerClassList GetUniqueHeights(bool Sort)
        {
            // An empty list yields null rather than an empty DimensionAnswerClassList.
            if (this.Count == 0)
                return null;

            DimensionAnswerClassList lstHeightAnswer = new DimensionAnswerClassList();
            foreach (WindowCallSizeAnswer answer in this)
            {
                // Uniqueness is by Height.BackendName, compared case-sensitively, and the first
                // answer seen for a name is kept as that same instance. For BackendNames "B", "A",
                // "B" the result is "A", "B" when sorted and "B", "A" when Sort is false.
                if (lstHeightAnswer.Contains(answer.Height.BackendName) == false)
                    lstHeightAnswer.Add(answer.Height);
            }
            // DimensionAnswerClassList.Sort orders the distinct answers by BackendName, ascending.
            if (Sort)
                lstHeightAnswer.Sort();
            return lstHeightAnswer;
        }
        public DimensionAnswerClassList GetUniqueWidths()
        {
            return GetUniqueWidths(true);
        }
        public DimensionAnswerClassList GetUniqueWidths(bool Sort)
        {
            if (this.Count == 0)
                return null;

            DimensionAnswerClassList lstWidthAnswer = new DimensionAnswerClassList();
            foreach (WindowCallSizeAnswer answer in this)
            {
                // Works like GetUniqueHeights on Width; default answers all share an empty
                // BackendName and so collapse into one entry.
                if (lstWidthAnswer.Contains(answer.Width.BackendName) == false)
                    lstWidthAnswer.Add(answer.Width);
            }
            if(Sort)
                lstWidthAnswer.Sort();
            return lstWidthAnswer;
        }
        public DimensionAnswerClassList GetUniqueRadii()
        {
            return GetUniqueRadii(true);
        }
        public DimensionAnswerClassList GetUniqueRadii(bool Sort)
        {
            if (this.Count == 0)
                return null;

            DimensionAnswerClassList lstRadiusAnswer = new DimensionAnswerClassList();
            foreach (WindowCallSizeAnswer answer in this)
            {
                // Same rule on Radius, so all sizes whose radius was never set add a single entry
                // with an empty BackendName.
                if (lstRadiusAnswer.Contains(answer.Radius.BackendName) == false)
                    lstRadiusAnswer.Add(answer.Radius);
            }
            if(Sort)
                lstRadiusAnswer.Sort();
            return lstRadiusAnswer;
        }

        /// <summary>
        /// Compares the DisplayName and FloatValue of both height and width, not BackendName, and
        /// ignores Radius and UsesCallSizeGrid. float.Equals treats two NaN values as equal, unlike
        /// ==.
        /// </summary>
        public bool Contains(DimensionAnswerClass Height, DimensionAnswerClass Width)
        {
            foreach (WindowCallSizeAnswer wind in this)
            {
                if (wind.Height.DisplayName.Equals(Height.DisplayName))
                    if(wind.Height.FloatValue.Equals(Height.FloatValue))
                        if(wind.Width.DisplayName.Equals(Width.DisplayName))
                            if(wind.Width.FloatValue.Equals(Width.FloatValue))
                                return true;
            }
            return false;
        }

        /// <summary>
        /// Applies the same four tests as Contains and returns the first matching size, or null
        /// when none matches.
        /// </summary>
        public WindowCallSizeAnswer GetCallSizeAnswer(DimensionAnswerClass height, DimensionAnswerClass width)
        {
            foreach (WindowCallSizeAnswer wind in this)
            {
                if (wind.Height.DisplayName.Equals(height.DisplayName))
                    if (wind.Height.FloatValue.Equals(height.FloatValue))
                        if (wind.Width.DisplayName.Equals(width.DisplayName))
                            if (wind.Width.FloatValue.Equals(width.FloatValue))
                                return wind;
            }
            return null;                
        }
    }
}
