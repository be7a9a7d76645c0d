/*
 * Reads lock-out service entries from configuration XML and turns one of them into a future ship
 * date. LockOutServiceValues creates an entry for each child of a lockoutservicevalues element and
 * lets each LockOutServiceValue parse its own node. It then offers lookup by Name or NCPQuickCode,
 * plus enumeration. Each LockOutServiceValue holds either a day offset or a month and day combined
 * with a fixed year or a year offset. DetermineFutureLockOutServiceShipDate picks between these by
 * whether the day offset was configured.
 */
namespace ZALDETIA.ApplicationConfiguration
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;
    
    public class LockOutServiceValues : IEnumerable<LockOutServiceValue>
    {
        private List<LockOutServiceValue> m_oValues;

        /// <summary>
        /// Default constructor
        /// </summary>
        public LockOutServiceValues()
        {
            m_oValues = new List<LockOutServiceValue>();
        }

        /// <summary>
        /// Init this LockOutServiceValues class from serialized configuration
        /// </summary>
        /// <param name="LockOutServiceValues">Serialized configuration
        /// </param>
        internal LockOutServiceValues(XmlNode LockOutServiceValues) 
            : this()
        {
            // The element name is compared case-insensitively. A null node, or one with another
            // name, yields an empty collection rather than an error.
            if (LockOutServiceValues != null && LockOutServiceValues.Name.ToLower() == "lockoutservicevalues")
            {
                // Every child node adds an entry, including comment nodes. LoadSerialization
                // returns early for a node not named lockoutservicevalue, so such an entry keeps a
                // null Name and a NaN LockOutDaysToAdd.
                foreach(XmlNode childNode in LockOutServiceValues.ChildNodes)
                {
                    LockOutServiceValue oLockOutSeviceValue = new LockOutServiceValue();
                    oLockOutSeviceValue.LoadSerialization(childNode);
                    m_oValues.Add(oLockOutSeviceValue);                    
                }
            }
        }

        /// <summary>
        /// Retrieve a LockOutServiceValue by its name
        /// </summary>
        /// <param name="Name">Returns null if the LockOutServiceValue can not be found</param>
        /// <returns></returns>
        public LockOutServiceValue RetrieveByName(string Name)
        {
            LockOutServiceValue oLockOutServiceValue = null;
            // Returns the first entry whose Name equals the argument under ordinal, case-sensitive
            // string equality, or null when none does. Later entries with a duplicate name are
            // never returned here.
            foreach (LockOutServiceValue val in m_oValues)
            {
                if (val.Name == Name)
                {
                    oLockOutServiceValue = val;
                    break;
                }
            }

            return oLockOutServiceValue;
        }

        /// <summary>
        /// Retrieve a LockOutServiceValue by its NCP quick code
        /// </summary>
        /// <param name="QuickCode">Returns null if the LockOutServiceValue can not be found</param>
        /// <returns></returns>
        public LockOutServiceValue RetrieveByQuickCode(string QuickCode)
        {
            LockOutServiceValue oLockOutServiceValue = null;
            // Performs the same first-match lookup on NCPQuickCode. A null argument matches the
            // first entry that had no ncpquickcode element.
            foreach (LockOutServiceValue val in m_oValues)
            {
                if (val.NCPQuickCode == QuickCode)
                {
                    oLockOutServiceValue = val;
                    break;
                }
            }

            return oLockOutServiceValue;
        }
        
        #region IEnumerable

        IEnumerator IEnumerable.GetEnumerator()
        {
            return ((IEnumerable<LockOutServiceValue>)this.m_oValues).GetEnumerator();
        }

        public IEnumerator<LockOutServiceValue> GetEnumerator()
        {
            return ((IEnumerable<LockOutServiceValue>)this.m_oValues).GetEnumerator();
        }

        #endregion
    }

    public class LockOutServiceValue
    {
        /// <summary>
        /// These backing fields are written only by LoadSerialization. For any element the node
        /// lacks, the int fields stay 0 and the strings stay null.
        /// </summary>
        private string m_sName;
        private int m_iLockOutMonth;
        private int m_iLockOutDay; 
        private int m_iLockOutYearsToAdd;
        private int m_iLockOutYear;
        private string m_sNCPQuickCode;

        /// <summary>
        /// default constructor
        /// </summary>
        public LockOutServiceValue()
        {
            // NaN marks LockOutDaysToAdd as not configured. DetermineFutureLockOutServiceShipDate
            // tests for it with double.IsNaN, because NaN == NaN is false.
            this.LockOutDaysToAdd = double.NaN;
        }

        /// <summary>
        /// Name of this LockOutServiceValue
        /// </summary>
        public string Name 
        { 
            get { return m_sName; } 
        }

        /// <summary>
        /// Lockout month
        /// </summary>
        public int LockOutMonth 
        { 
            get { return m_iLockOutMonth; } 
        }

        /// <summary>
        /// lockout day
        /// </summary>
        public int LockOutDay 
        { 
            get { return m_iLockOutDay; } 
        }

        /// <summary>
        /// lockout years to add
        /// </summary>
        public int LockOutYearsToAdd 
        { 
            get { return m_iLockOutYearsToAdd; } 
        }

        /// <summary>
        /// lockout year
        /// </summary>
        public int LockOutYear 
        { 
            get { return m_iLockOutYear; } 
        }

        /// <summary>
        /// NCP Quick Code. Used when sending the LockOutServiceValue to NCP
        /// </summary>
        public string NCPQuickCode 
        { 
            get { return m_sNCPQuickCode; } 
        }

        /// <summary>
        /// Number of days to add to the quote ship date to determine the lockout ship date
        /// </summary>
        public double LockOutDaysToAdd
        {
            get;
            private set;
        }

        internal void LoadSerialization(XmlNode LockOutServiceValueNode)
        {
            if (LockOutServiceValueNode == null)
            {
                return;
            }            
            if (LockOutServiceValueNode.Name.ToLower() != "lockoutservicevalue")
            {
                return;
            }

            double value;
            foreach (XmlNode  n in LockOutServiceValueNode.ChildNodes)
            {
                // Element names are lowered before matching, so "LockOutMonth" and "lockoutmonth"
                // both match. Convert.ToInt32 throws FormatException on non-integer text, ending
                // the load. lockoutdaystoadd uses TryParse instead, keeps NaN when the text does
                // not parse, and reads the decimal separator from the current culture.
                switch (n.Name.ToLower())
                {
                    case "name":
                        m_sName = n.InnerText;
                        break;
                    case "lockoutmonth":
                        m_iLockOutMonth = System.Convert.ToInt32(n.InnerText);
                        break;
                    case "lockoutday":
                        m_iLockOutDay = System.Convert.ToInt32(n.InnerText);
                        break;
                    case "lockoutyearstoadd":
                        m_iLockOutYearsToAdd = System.Convert.ToInt32(n.InnerText);
                        break;
                    case "lockoutyear":
                        m_iLockOutYear = System.Convert.ToInt32(n.InnerText);
                        break;
                    case "lockoutdaystoadd":
                        if (double.TryParse(n.InnerText, out value))
                        {
                            this.LockOutDaysToAdd = value;
                        }
                        break;
                    case "ncpquickcode":
                        m_sNCPQuickCode = n.InnerText;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Method used to determine the lockout/ lockout ship date based on the 
        /// value of Quote.OrderedLocked
        /// </summary>
        /// <param name="quoteShipDate"></param>
        /// <returns></returns>
        public DateTime DetermineFutureLockOutServiceShipDate(DateTime quoteShipDate)
        {
            DateTime returnValue = quoteShipDate;

            // DateTime.MinValue is treated as no ship date, and the current local time becomes the
            // base instead.
            if (returnValue == DateTime.MinValue)
            {
                returnValue = DateTime.Now;
            }

            if (!double.IsNaN(this.LockOutDaysToAdd))
            {
                // Fractional days are kept, so 1.5 adds 36 hours and the time of day carries
                // through. A negative value moves the date back.
                returnValue = returnValue.AddDays(this.LockOutDaysToAdd);
            }
            else
            {
                // With no day offset, a positive year offset is added to the base year, and the
                // configured month and day are then used, dropping the time of day. For example,
                // base year Y, LockOutYearsToAdd 2, month 6 and day 15 give day 15 of month 6 in
                // year Y+2. The DateTime constructor throws ArgumentOutOfRangeException for a
                // month or day left at 0, or for a day the month lacks, such as day 29 of month 2
                // in a non-leap year.
                if (LockOutYearsToAdd > 0)
                {
                    returnValue = new DateTime(returnValue.Year + this.LockOutYearsToAdd, this.LockOutMonth, this.LockOutDay);
                }
                else
                {
                    // Without a positive year offset, the result is the fixed configured date,
                    // independent of the base date.
                    returnValue = new DateTime(this.LockOutYear, this.LockOutMonth, this.LockOutDay);
                }
            }

            return returnValue;
        }
    }

}
