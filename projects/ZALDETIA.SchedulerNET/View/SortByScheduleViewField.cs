using System;
using System.Collections;

namespace ZALDETIA.View
{
    /// <summary>
    /// The column type of a schedule's own fields (its SchedulerFieldType tells dates, numbers and text apart),
    /// and a value of such a column as the view grid adapters hand it to the grid: the text and the field,
    /// compared as the field's dates or numbers (the filter dialog treats the same types so), else as text.
    /// </summary>
    public class SortByScheduleViewField
    {
        public static readonly IComparer Comparer = new ValueComparer();

        public SortByScheduleViewField(ViewField field, string value)
        {
            Field = field;
            Value = value ?? string.Empty;
        }

        public ViewField Field { get; private set; }

        public string Value { get; private set; }

        public override string ToString()
        {
            return Value;
        }

        private static Type TypeOf(ViewField field)
        {
            switch (field == null ? SchedulerFieldType.Status : field.SchedulerFieldType)
            {
                case SchedulerFieldType.ShopDate:
                case SchedulerFieldType.LastScheduleDate:
                case SchedulerFieldType.LastScheduleShopDate:
                case SchedulerFieldType.StartDate:
                case SchedulerFieldType.LastScheduleStartDate:
                case SchedulerFieldType.LastScheduleStartDateAndTime:
                case SchedulerFieldType.LastScheduleCompletionDateAndTime:
                case SchedulerFieldType.ConstraintDateColumn:
                    return typeof(DateTime);
                case SchedulerFieldType.Priority:
                case SchedulerFieldType.SchedulingPriority:
                case SchedulerFieldType.QuantityOrdered:
                case SchedulerFieldType.QuantityComplete:
                case SchedulerFieldType.QuantityPacked:
                case SchedulerFieldType.QuantityInventoried:
                case SchedulerFieldType.EstimatedHours:
                case SchedulerFieldType.BalanceHours:
                    return typeof(double);
            }
            return typeof(string);
        }

        private class ValueComparer : IComparer
        {
            public int Compare(object x, object y)
            {
                SortByScheduleViewField a = x as SortByScheduleViewField, b = y as SortByScheduleViewField;
                ViewField field = a != null ? a.Field : b != null ? b.Field : null;
                return SortByViewColumn.CompareValues(a != null ? a.Value : Convert.ToString(x), b != null ? b.Value : Convert.ToString(y), TypeOf(field));
            }
        }
    }
}
