/*
 * Holds one performance-data record: an identifier, a type, start and end times, a size and an XML
 * info string. It is a plain holder with no checks or derived values, and callers fill it through
 * the properties. Only the type can be given at construction.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
    /// Object which holds the performance data
    /// </summary>
    public class PerformanceData
    {
        #region Private AttributesMembers



        private string m_sIdentifier;
        /// <summary>
        /// StartDate and EndDate are never compared, so an end that falls before the start is
        /// accepted.
        /// </summary>
        private DateTime m_dtStartDate;
        private DateTime m_dtEndDate;
        private PerformanceDataType m_oType;
        private int m_iSize;
        /// <summary>
        /// InfoXml is kept as text and is not parsed here.
        /// </summary>
        private string m_sInfoXml;

        #endregion

        #region Constructor and Destructor

        /// <summary>
        /// Leaves every field at its default. Type is then the enum's zero value, the strings are
        /// null and the dates are DateTime.MinValue.
        /// </summary>
        public PerformanceData()
        {
        }

        /// <summary>
        /// Sets only the type. Identifier and InfoXml stay null, both dates stay DateTime.MinValue
        /// and Size stays 0.
        /// </summary>
        public PerformanceData(PerformanceDataType pdt)
        {
            m_oType = pdt;
        }

        #endregion

        #region Public Properties


        public PerformanceDataType Type
        {
            get
            {
                return m_oType;
            }

            set
            {
                m_oType = value;
            }
        }


        public string Identifier
        {
            get
            {
                return m_sIdentifier;
            }

            set
            {
                m_sIdentifier = value;
            }
        }


        public DateTime StartDate
        {
            get
            {
                return m_dtStartDate;
            }

            set
            {
                m_dtStartDate = value;
            }
        }


        public DateTime EndDate
        {
            get
            {
                return m_dtEndDate;
            }

            set
            {
                m_dtEndDate = value;
            }
        }


        public int Size
        {
            get
            {
                return m_iSize;
            }

            set
            {
                m_iSize = value;
            }
        }

        public string InfoXml
        {
            get
            {
                return m_sInfoXml;
            }

            set
            {
                m_sInfoXml = value;
            }
        }

        #endregion
    }
}
