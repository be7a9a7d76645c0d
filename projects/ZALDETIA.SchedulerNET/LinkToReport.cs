/*
 * Holds one link record: an ID, the schedule it belongs to, and a from side and a to side, each
 * with an item ID, a name and a ScheduleLinkType. The class has no logic of its own. By default
 * both names are empty, both sides use Label and ViceVersa is off.
 */
using System;


namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Schedule Link to Label/Introdution (SetReportObj)
    /// </summary>
    public class LinkToReport
    {
        #region Member Variables
        private int m_iID;
        private int m_iFromItemID;
        private int m_iToItemID;
        private int m_iScheduleID;
        /// <summary>
        /// Both names start as String.Empty, so an unassigned link returns empty strings rather
        /// than null.
        /// </summary>
        private String msFromName = String.Empty, msToName = String.Empty;
        /// <summary>
        /// Both sides default to Label until a caller sets another type.
        /// </summary>
        private ScheduleLinkType mFromScheduleLinkType = ScheduleLinkType.Label;
        private ScheduleLinkType mToScheduleLinkType = ScheduleLinkType.Label;
        /// <summary>
        /// Stored and returned as given; nothing in this class reads it.
        /// </summary>
        private bool mbViceVersa = false;
        #endregion Member Variables
        #region Accessors
        public bool ViceVersa
        {
            get 
            {
                return mbViceVersa;
            }
            set 
            {
                mbViceVersa = value;
            }
        }

        public ScheduleLinkType FromScheduleLinkType
        {
            get 
            {
                return mFromScheduleLinkType;
            }
            set 
            {
                mFromScheduleLinkType = value;
            }
        }


        public ScheduleLinkType ToScheduleLinkType
        {
            get 
            {
                return mToScheduleLinkType;
            }
            set 
            {
                mToScheduleLinkType = value;
            }
        }

        public int FromItemID
        {
            get { return m_iFromItemID; }
            set { m_iFromItemID = value; }
        }

        public int ToItemID
        {
            get { return m_iToItemID; }
            set { m_iToItemID = value; }
        }

        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        public String FromName
        {
            get { return msFromName; }
            set { msFromName = value; }
        }

        public String ToName
        {
            get { return msToName; }
            set { msToName = value; }
        }

        public int ScheduleID
        {
            get { return m_iScheduleID; }
            set { m_iScheduleID = value; }
        }

        #endregion Accessors
    }
}
