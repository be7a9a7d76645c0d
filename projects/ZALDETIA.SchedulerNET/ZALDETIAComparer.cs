using System;
using System.Globalization;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Compares two values of a list column as the column's type: numbers and dates by value, anything else as text.</summary>
    public static class ZALDETIAComparer
    {
        public static int Compare(object X, object Y, Type CompareAs)
        {
            if (CompareAs != null && CompareAs != typeof(string) && typeof(IComparable).IsAssignableFrom(CompareAs))
            {
                try
                {
                    IComparable a = (IComparable)Convert.ChangeType(X, CompareAs, CultureInfo.CurrentCulture);
                    return a.CompareTo(Convert.ChangeType(Y, CompareAs, CultureInfo.CurrentCulture));
                }
                catch (FormatException)
                {
                }
                catch (InvalidCastException)
                {
                }
            }
            return string.Compare(Convert.ToString(X), Convert.ToString(Y), StringComparison.CurrentCultureIgnoreCase);
        }
    }
}
