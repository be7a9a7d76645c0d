/*
 * Stores window preferences: a size, a location, a maximized flag and a list of per-tab settings.
 * The constructor creates the tab list empty. Size and Location start as zero-valued structs, and
 * Maximized starts false.
 */
using System.Collections.Generic;
using System.Drawing;

namespace ZALDETIA.SchedulerNET.Preference
{
    public class CalnovioPreference
    {
        #region Data Members

        private Size m_Size;
        private Point m_Location;
        private List<TabPreference> m_Tabs;

        #endregion

        #region Properties

        public List<TabPreference> Tabs
        {
            get { return m_Tabs; }
            set { m_Tabs = value; }
        }

        public Point Location
        {
            get { return m_Location; }
            set { m_Location = value; }
        }

        public Size Size
        {
            get { return m_Size; }
            set { m_Size = value; }
        }

        public bool Maximized { get; set; }

        #endregion

        #region Constructor

        public CalnovioPreference()
        {
            this.m_Tabs = new List<TabPreference>();
        }
        #endregion
    }
}
