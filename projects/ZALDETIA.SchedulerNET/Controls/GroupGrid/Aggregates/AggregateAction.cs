// Written from its callers (ZALDETIA.SchedulerNET's view grid adapters, which map a view field's summary to it).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace ZALDETIA.Controls.GroupGrid.Aggregates
{
    /// <summary>What a group row shows in a column for the rows of its group.</summary>
    public enum AggregateAction
    {
        None,
        Average,
        Count,
        Max,
        Min,
        Sum,
        FirstValue,
        LastValue
    }

    /// <summary>Works out a column's total over the values of a group's rows (empty cells left out).</summary>
    internal static class Aggregate
    {
        /// <summary>Count: the values there are; Sum and Average: of those that are numbers (none: no total);
        /// Max and Min: by the column's comparer; FirstValue and LastValue: in the rows' order.</summary>
        public static object Of(AggregateAction action, IEnumerable<object> values, IComparer<object> comparer)
        {
            List<object> present = values.Where(value => value != null).ToList();
            switch (action)
            {
                case AggregateAction.Count:
                    return present.Count;
                case AggregateAction.FirstValue:
                    return present.FirstOrDefault();
                case AggregateAction.LastValue:
                    return present.LastOrDefault();
                case AggregateAction.Max:
                case AggregateAction.Min:
                    int sign = action == AggregateAction.Max ? 1 : -1;
                    return present.Count == 0 ? null : present.Aggregate((best, value) => sign * comparer.Compare(value, best) > 0 ? value : best);
                case AggregateAction.Sum:
                case AggregateAction.Average:
                    List<double> numbers = present.Select(Number).Where(n => n.HasValue).Select(n => n.Value).ToList();
                    if (numbers.Count == 0)
                        return null;
                    return action == AggregateAction.Sum ? numbers.Sum() : numbers.Average();
            }
            return null;
        }

        private static double? Number(object value)
        {
            double number;
            if (value is DateTime || value is bool)
                return null;
            return double.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, out number) ? number : (double?)null;
        }
    }
}
