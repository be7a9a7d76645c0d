/*
 * Holds one sub-assembly: a name, its work-center steps, BOM items, MBOM items and four free
 * report text fields. The constructor creates each collection empty, so callers can add to them at
 * once without null checks. Apart from that there is no logic; every value is read and replaced
 * through its property.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Object which stores a SubAssembly
    /// </summary>
    public class SubAssembly
    {
        #region Private MemberVariables

        private string m_sAssemblyName;
        /// <summary>
        /// The setters store the given list instance, or null, as is. Code still holding the old
        /// list will not see the new one.
        /// </summary>
        private WorkstationList m_oWorkCenterSteps;
        private BOMItemList m_oBOMs;
        /// <summary>
        /// Unlike the two list types above, this one is a generic List of MBOMItem.
        /// </summary>
        private List<MBOMItem> m_oMBOMs;

        //these are use for the docking station report
        private string m_sReportField1;
        /// <summary>
        /// Like ReportField1, these three fields are not set by the constructor and stay null until
        /// assigned.
        /// </summary>
        private string m_sReportField2;
        private string m_sReportField3;
        private string m_sReportField4;
        
        #endregion




        #region Constructor/Destructor


        /// <summary>
        /// Constructor which fully sets the private values for the object
        /// </summary>
        public SubAssembly()
        {
            // The name starts empty, but the report fields are left null.
            m_sAssemblyName = "";
            m_oWorkCenterSteps = new WorkstationList();
            m_oBOMs = new BOMItemList();
            m_oMBOMs = new List<MBOMItem>();
        }
        #endregion





        #region Public Properties


        /// <summary>
        /// Retrieves/sets the assembly name
        /// </summary>
        public string Name
        {
            get
            {
                return m_sAssemblyName;
            }

            set
            {
                m_sAssemblyName = value;
            }
        }

        /// <summary>
        /// Retrieves/sets the collection of WorkCenterSteps
        /// </summary>
        public WorkstationList WorkCenterSteps
        {
            get
            {
                return m_oWorkCenterSteps;
            }

            set
            {
                // Passing null here replaces the empty list created by the constructor, and
                // readers then get null.
                m_oWorkCenterSteps = value;
            }
        }

        /// <summary>
        /// Retrieves/sets the collection of BOM Items
        /// </summary>
        public BOMItemList BOM
        {
            get
            {
                return m_oBOMs;
            }

            set
            {
                m_oBOMs = value;
            }
        }

        /// <summary>
        /// Retrieves/sets the collection of MBOM Items
        /// </summary>
        public List<MBOMItem> MBOM
        {
            get
            {
                return m_oMBOMs;
            }

            set
            {
                m_oMBOMs = value;
            }
        }

        public string ReportField1
        {
            get
            {
                return m_sReportField1;
            }

            set
            {
                m_sReportField1 = value;
            }
        }

        public string ReportField2
        {
            get
            {
                return m_sReportField2;
            }

            set
            {
                m_sReportField2 = value;
            }
        }

        public string ReportField3
        {
            get
            {
                return m_sReportField3;
            }

            set
            {
                m_sReportField3 = value;
            }
        }

        public string ReportField4
        {
            get
            {
                return m_sReportField4;
            }

            set
            {
                m_sReportField4 = value;
            }
        }

        #endregion
    }
}
