/*
 * Provides sort comparisons for grid columns, chosen by the column's data type. ComparerStrategies
 * holds string-based strategies that parse both texts as that type and fall back to
 * case-insensitive ordinal text ordering. GetComparer returns one of them as a Comparison<string>,
 * and GetObjectComparer returns an IComparer. For int, float, double, DateTime and WorkOrder the
 * object comparer is a typed class: it compares native values directly when both arguments have
 * that type, and otherwise converts them to text and defers to a strategy. Other types are served
 * by ColumnSortComparer, which passes each object's ToString text to the wrapped strategy.
 */
using System;
using System.Collections;

using TormeVex.Scheduling;

namespace ZALDETIA.View.ViewGridAdapter
{
    /// <summary>
    /// Adapts a string Comparison to the non-generic IComparer so it can sort objects. Arguments
    /// are compared only through their ToString text.
    /// </summary>
    class ColumnSortComparer : IComparer
    {
        private Comparison<string> m_oCompare;
        public ColumnSortComparer(Comparison<string> comparison)
        {
            m_oCompare = comparison;
        }

        #region IComparer Members

        public int Compare(object x, object y)
        {
            return m_oCompare(x.ToString(), y.ToString());
        }

        #endregion
    }


    static class ComparerStrategies
    {
        /// <summary>
        /// This ordering rule is shared by the parse-based strategies. Two parseable values compare
        /// by value, a parseable value sorts before an unparseable one, and two unparseable values
        /// compare as case-insensitive ordinal text. For example "True" sorts after "false" because
        /// false &lt; true, and "yes" sorts after "false" because only "false" parses.
        /// </summary>
        public static int CompareBoolean(string sObj1, string sObj2)
        {
            int iCompare;

            bool nBool1;
            bool nBool2;

            if (bool.TryParse(sObj1, out nBool1))
            {
                if (bool.TryParse(sObj2, out nBool2))
                {
                    iCompare = nBool1.CompareTo(nBool2);
                }
                else
                {
                    // x less then y
                    iCompare = -1;
                }
            }
            // Can't parse sObj1, so sObj2
            //  must be greater then sOb1
            else if (bool.TryParse(sObj2, out nBool2))
            {
                iCompare = 1;
            }

            // defaul to alphabetical sorting
            else
            {
                iCompare = String.Compare(sObj1, sObj2, StringComparison.OrdinalIgnoreCase);
            }

            return iCompare;
        }
        /// <summary>
        /// Compares numerically when both texts parse, so "9" sorts before "10" where text ordering
        /// would put "10" first. CompareInt("5", "abc") returns -1 and CompareInt("abc", "5")
        /// returns 1. Null input fails to parse like any other non-number.
        /// </summary>
        public static int CompareInt(string sObj1, string sObj2)
        {
            int iCompare;

            int nInt1;
            int nInt2;

            if (int.TryParse(sObj1, out nInt1))
            {
                if (int.TryParse(sObj2, out nInt2))
                {
                    iCompare = nInt1.CompareTo(nInt2);
                }
                else
                {
                    // x less then y
                    iCompare = -1;
                }
            }
            // Can't parse sObj1, so sObj2
            //  must be greater then sOb1
            else if (int.TryParse(sObj2, out nInt2))
            {
                iCompare = 1;
            }

            // defaul to alphabetical sorting
            else
            {
                iCompare = String.Compare(sObj1, sObj2, StringComparison.OrdinalIgnoreCase);
            }

            return iCompare;
        }
        /// <summary>
        /// Splits on '-' and uses only the first two segments. Equal prefixes are ordered by their
        /// second segments as integers, so "A-9" sorts before "A-10". Different prefixes are
        /// ordered by CompareInt on the prefixes, so "12-3" follows "4-1". A value without a dash
        /// sorts before a dashed value with the same prefix, so "A" comes before "A-2".
        /// </summary>
        public static int CompareDashDelimited(string sObj1, string sObj2)
        {
            int iCompare = 0;

            if (sObj1.Contains("-"))
            {
                string[] s1 = sObj1.Split('-');
                if (sObj2.Contains("-"))
                {
                    string[] s2 = sObj2.Split('-');
                    if (String.Equals(s1[0], s2[0], StringComparison.OrdinalIgnoreCase))
                    {
                        iCompare = CompareInt(s1[1], s2[1]);
                    }
                    else
                    {
                        iCompare = CompareInt(s1[0], s2[0]);
                    }
                }
                else if (String.Equals(s1[0], sObj2, StringComparison.OrdinalIgnoreCase))
                {
                    iCompare = 1;
                }
                else
                {
                    iCompare = CompareInt(s1[0], sObj2);
                }
            }
            else if (sObj2.Contains("-"))
            {
                string[] s2 = sObj2.Split('-');
                if (String.Equals(s2[0], sObj1, StringComparison.OrdinalIgnoreCase))
                {
                    iCompare = -1;
                }
                else
                {
                    iCompare = CompareInt(sObj1, s2[0]);
                }
            }
            else
            {
                iCompare = CompareInt(sObj1, sObj2);
            }

            return iCompare;
        }
        /// <summary>
        /// Parsing uses DateTime.TryParse, so the result follows the current culture's date
        /// formats. Text that does not parse sorts after any parseable date.
        /// </summary>
        public static int CompareDateTime(string sObj1, string sObj2)
        {
            int iCompare;

            DateTime nDate1;
            DateTime nDate2;

            if (DateTime.TryParse(sObj1, out nDate1))
            {
                if (DateTime.TryParse(sObj2, out nDate2))
                {
                    iCompare = nDate1.CompareTo(nDate2);
                }
                else
                {
                    // x less then y
                    iCompare = -1;
                }
            }
            // Can't parse sObj1, so sObj2
            //  must be greater then sOb1
            else if (DateTime.TryParse(sObj2, out nDate2))
            {
                iCompare = 1;
            }

            // defaul to alphabetical sorting
            else
            {
                iCompare = String.Compare(sObj1, sObj2, StringComparison.OrdinalIgnoreCase);
            }

            return iCompare;
        }
        /// <summary>
        /// Uses the same scheme with double parsing, which accepts exponents, so "1e3" sorts above
        /// "999".
        /// </summary>
        public static int CompareDouble(string sObj1, string sObj2)
        {
            int iCompare;

            double nDouble1;
            double nDouble2;

            if (double.TryParse(sObj1, out nDouble1))
            {
                if (double.TryParse(sObj2, out nDouble2))
                {
                    iCompare = nDouble1.CompareTo(nDouble2);
                }
                else
                {
                    // x less then y
                    iCompare = -1;
                }
            }
            // Can't parse sObj1, so sObj2
            //  must be greater then sOb1
            else if (double.TryParse(sObj2, out nDouble2))
            {
                iCompare = 1;
            }

            // defaul to alphabetical sorting
            else
            {
                iCompare = String.Compare(sObj1, sObj2, StringComparison.OrdinalIgnoreCase);
            }

            return iCompare;
        }
        /// <summary>
        /// Uses the same scheme as CompareDouble but parses the texts to float.
        /// </summary>
        public static int CompareSingle(string sObj1, string sObj2)
        {
            int iCompare;

            float nSingle1;
            float nSingle2;

            if (float.TryParse(sObj1, out nSingle1))
            {
                if (float.TryParse(sObj2, out nSingle2))
                {
                    iCompare = nSingle1.CompareTo(nSingle2);
                }
                else
                {
                    // x less then y
                    iCompare = -1;
                }
            }
            // Can't parse sObj1, so sObj2
            //  must be greater then sOb1
            else if (float.TryParse(sObj2, out nSingle2))
            {
                iCompare = 1;
            }

            // defaul to alphabetical sorting
            else
            {
                iCompare = String.Compare(sObj1, sObj2, StringComparison.OrdinalIgnoreCase);
            }

            return iCompare;
        }
        /// <summary>
        /// Unlike CompareInt, numeric ordering applies only when both texts parse. If either fails,
        /// both are ordered as case-insensitive ordinal text, so "10" against "abc" compares '1'
        /// with 'a' and sorts "10" first.
        /// </summary>
        public static int CompareUnsureInt(string sObj1, string sObj2)
        {
            int iCompare;
            int nInt1;
            int nInt2;

            if (int.TryParse(sObj1, out nInt1) && int.TryParse(sObj2, out nInt2) )
            {
                iCompare = nInt1.CompareTo(nInt2);
            }

            // defaul to alphabetical sorting
            else
            {
                iCompare = String.Compare(sObj1, sObj2, StringComparison.OrdinalIgnoreCase);
            }
            return iCompare;
        }
        /// <summary>
        /// Reads a work order text as a leading master number, a space, then a count optionally
        /// followed by "of". For "1234 2 of 5" the first space is at index 4, so the master is
        /// "1234" and the text between that space and "of" trims to "2". The total after "of" is
        /// ignored. Masters compare with CompareInt, and equal masters then compare their counts. A
        /// value with no space has a null count, which sorts after a parseable count.
        /// </summary>
        public static int CompareWorkOrder(string sObj1, string sObj2)
        {
            string sObj1Master = sObj1.Trim();
            string sObj1Sub = sObj1Master; 
            string sObj1Of = null;

            // After Trim a space cannot sit at index 0 of a non-empty text, so > 0 means a space
            // exists. A value without a space is compared whole as its master.
            int tmpIndex = sObj1Master.IndexOf(" ");
            if(tmpIndex > 0)
            {
                sObj1Sub = sObj1Master.Substring(0, tmpIndex);
                sObj1Sub = sObj1Sub.Trim();                
                int of1Index = sObj1Master.IndexOf("of", tmpIndex);
                // Without an "of", the whole remainder after the space becomes the count. The
                // search starts at the space, so an "of" inside the master is not matched.
                sObj1Of = of1Index < 0 ? sObj1Master.Substring(tmpIndex) : sObj1Master.Substring(tmpIndex, of1Index - tmpIndex);
                sObj1Of = sObj1Of.Trim();
            }
            
            string sObj2Master = sObj2.Trim();
            string sObj2Sub = sObj2Master;
            string sObj2Of = null;

            tmpIndex = sObj2Master.IndexOf(" ");
            if (tmpIndex > 0)
            {
                sObj2Sub = sObj2Master.Substring(0, tmpIndex);
                sObj2Sub = sObj2Sub.Trim();
                int of2Index = sObj2Master.IndexOf("of", tmpIndex);
                sObj2Of = of2Index < 0 ? sObj2Master.Substring(tmpIndex) : sObj2Master.Substring(tmpIndex, of2Index - tmpIndex);
                sObj2Of = sObj2Of.Trim();
            }
            
            int iCompare = CompareInt(sObj1Sub, sObj2Sub);
            if(iCompare == 0)
            {
                iCompare = CompareInt(sObj1Of, sObj2Of);
            }
            return iCompare;
        }
        /// <summary>
        /// Splits at the first '-' into master and line, both trimmed, then compares masters and
        /// then lines with CompareInt, so "100-3" sorts before "100-12". A bare "100" has a null
        /// line, which fails to parse, so it sorts after "100-1".
        /// </summary>
        public static int CompareLineItemMaster(string sObj1, string sObj2)
        {
            string sObj1Master = sObj1.Trim();
            string sObj1Sub = sObj1Master;
            string sObj1Line = null;

            int tmpIndex = sObj1Master.IndexOf("-");
            if (tmpIndex > 0)
            {
                sObj1Sub = sObj1Master.Substring(0, tmpIndex);
                sObj1Sub = sObj1Sub.Trim();
                sObj1Line = sObj1Master.Substring(tmpIndex + 1);
                sObj1Line = sObj1Line.Trim();
            }

            string sObj2Master = sObj2.Trim();
            string sObj2Sub = sObj2Master;
            string sObj2Line = null;

            tmpIndex = sObj2Master.IndexOf("-");
            if (tmpIndex > 0)
            {
                sObj2Sub = sObj2Master.Substring(0, tmpIndex);
                sObj2Sub = sObj2Sub.Trim();
                sObj2Line = sObj2Master.Substring(tmpIndex + 1);
                sObj2Line = sObj2Line.Trim();
            }

            int iCompare = CompareInt(sObj1Sub, sObj2Sub);
            if (iCompare == 0)
            {
                iCompare = CompareInt(sObj1Line, sObj2Line);
            }
            return iCompare;
        }

        /// <summary>
        /// Maps a column type to a string strategy by exact type equality, so derived or nullable
        /// types such as int? fall through to case-insensitive ordinal text ordering. The
        /// LineItemMasterComparer type is used here as the key that selects CompareLineItemMaster.
        /// </summary>
        public static Comparison<string> GetComparer(Type CompareType)
        {
            if (CompareType.Equals(typeof(int)))
            {
                return new Comparison<string>(CompareInt);
            }
            if (CompareType.Equals(typeof(float)))
            {
                return new Comparison<string>(CompareSingle);
            }
            if (CompareType.Equals(typeof(double)))
            {
                return new Comparison<string>(CompareDouble);
            }
            if (CompareType.Equals(typeof(DateTime)))
            {
                return new Comparison<string>(CompareDateTime);
            }
            if (CompareType.Equals(typeof(bool)))
            {
                return new Comparison<string>(CompareBoolean);
            }
            if (CompareType.Equals(typeof(WorkOrder)))
            {
                return new Comparison<string>(CompareWorkOrder);
            }
            if (CompareType.Equals(typeof(TormeVex.Quotation.LineItemMasterComparer)))
            {
                return new Comparison<string>(CompareLineItemMaster);
            }

            // default to alphabetical sorting
            return new Comparison<string>(StringComparer.OrdinalIgnoreCase.Compare);
        }

        /// <summary>
        /// Uses the same type mapping as GetComparer but returns IComparer instances. Bool,
        /// LineItemMasterComparer and unmatched types get a ColumnSortComparer over the same
        /// strategy GetComparer would pick.
        /// </summary>
        public static IComparer GetObjectComparer(Type compareType)
        {
            if (compareType.Equals(typeof(int)))
            {
                return new IntComparer();
            }
            if (compareType.Equals(typeof(float)))
            {
                return new SingleComparer();
            }
            if (compareType.Equals(typeof(double)))
            {
                return new DoubleComparer();
            }
            if (compareType.Equals(typeof(DateTime)))
            {
                return new DateTimeComparer();
            }
            if (compareType.Equals(typeof(bool)))
            {
                return new ColumnSortComparer(new Comparison<string>(CompareBoolean));
            }
            if (compareType.Equals(typeof(WorkOrder)))
            {
                return new WorkOrderComparer();
            }
            if (compareType.Equals(typeof(TormeVex.Quotation.LineItemMasterComparer)))
            {
                return new ColumnSortComparer(new Comparison<string>(CompareLineItemMaster));
            }
            // default to alphabetical sorting
            return new ColumnSortComparer(new Comparison<string>(StringComparer.OrdinalIgnoreCase.Compare));
        }
    }

    /// <summary>
    /// Nulls sort first and the same reference counts as equal. Two WorkOrder instances are
    /// compared with WorkOrder's own CompareTo, and any other mix is compared through
    /// CompareWorkOrder on their text.
    /// </summary>
    public class WorkOrderComparer : IComparer
    {

        #region IComparer Members

        public int Compare(object x, object y)
        {
            if (x == y)
                return 0;
            if (x == null)
                return -1;
            if (y == null)
                return 1;

            WorkOrder v1 = x as WorkOrder;
            WorkOrder v2 = y as WorkOrder;
            if (v1 != null && v2 != null)
                return v1.CompareTo(v2);
            else
                return ComparerStrategies.CompareWorkOrder(x.ToString(), y.ToString());
        }
        #endregion
    }

    public class IntComparer : IComparer
    {

        #region IComparer Members

        public int Compare(object x, object y)
        {
            // This is reference equality on object. Two separate boxes of the same number are not
            // equal here, so equal numbers still reach the typed comparison below.
            if (x == y)
                return 0;
            if (x == null)
                return -1;
            if (y == null)
                return 1;

            // Two boxed ints compare directly. If either is another type, such as a string or a
            // long, both become text and are ordered by CompareInt, so 5 against "abc" gives -1.
            if (x is int && y is int)
                return ((int)x).CompareTo((int)y);
            else
                return ComparerStrategies.CompareInt(x.ToString(), y.ToString());
        }

        #endregion
    }

    public class DoubleComparer : IComparer
    {

        #region IComparer Members

        public int Compare(object x, object y)
        {
            if (x == y)
                return 0;
            if (x == null)
                return -1;
            if (y == null)
                return 1;

            // Only two boxed doubles compare directly. A boxed float or int paired with a double
            // falls back to CompareDouble on their text.
            if (x is double && y is double)
                return ((double)x).CompareTo((double)y);
            else
                return ComparerStrategies.CompareDouble(x.ToString(), y.ToString());
        }

        #endregion
    }

    public class SingleComparer : IComparer
    {

        #region IComparer Members

        public int Compare(object x, object y)
        {
            if (x == y)
                return 0;
            if (x == null)
                return -1;
            if (y == null)
                return 1;

            // The text fallback uses CompareDouble, so both values are parsed as double rather
            // than float.
            if (x is float && y is float)
                return ((float)x).CompareTo((float)y);
            else
                return ComparerStrategies.CompareDouble(x.ToString(), y.ToString());
        }

        #endregion
    }

    public class DateTimeComparer : IComparer
    {

        #region IComparer Members

        public int Compare(object x, object y)
        {
            if (x == y)
                return 0;
            if (x == null)
                return -1;
            if (y == null)
                return 1;

            // The text fallback uses CompareDateTime, so strings compare as dates only when they
            // parse under the current culture.
            if (x is DateTime && y is DateTime)
                return ((DateTime)x).CompareTo((DateTime)y);
            else
                return ComparerStrategies.CompareDateTime(x.ToString(), y.ToString());
        }

        #endregion
    }
}
