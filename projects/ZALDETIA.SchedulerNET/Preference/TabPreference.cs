/*
 * Stores settings for one tab: the tab it belongs to, six strings and three sizes, each behind a
 * plain get/set property.
 */
using System.Drawing;

namespace ZALDETIA.SchedulerNET.Preference
{
    public class TabPreference
    {
        /// <summary>
        /// The six strings start empty rather than null, so readers can use them without a null
        /// check until a caller assigns null.
        /// </summary>
        private string m_String = string.Empty;
        private string m_String1 = string.Empty;
        private string m_String2 = string.Empty;
        private string m_String3 = string.Empty;
        private string m_String4 = string.Empty;
        private string m_String5 = string.Empty;
        /// <summary>
        /// Left unset, CurrentTab holds 0, which the CurrentTab enum names tabTracking rather than
        /// any of the tabs numbered 1 to 9.
        /// </summary>
        private CurrentTab m_CurrentTab;

        /// <summary>
        /// The three sizes start as Size.Empty, with width and height 0, until they are assigned.
        /// </summary>
        private Size m_Size1;
        private Size m_Size2;
        private Size m_Size3;
        public CurrentTab CurrentTab
        {
            get { return m_CurrentTab; }
            set { m_CurrentTab = value; }
        }

        public string String
        {
            get { return m_String; }
            set { m_String = value; }
        }

        public string String1
        {
            get { return m_String1; }
            set { m_String1 = value; }
        }

        public string String2
        {
            get { return m_String2; }
            set { m_String2 = value; }
        }

        public string String3
        {
            get { return m_String3; }
            set { m_String3 = value; }
        }

        public string String4
        {
            get { return m_String4; }
            set { m_String4 = value; }
        }

        public string String5
        {
            get { return m_String5; }
            set { m_String5 = value; }
        }

        public Size Size1
        {
            get { return m_Size1; }
            set { m_Size1 = value; }
        }

        public Size Size2
        {
            get { return m_Size2; }
            set { m_Size2 = value; }
        }

        public Size Size3
        {
            get { return m_Size3; }
            set { m_Size3 = value; }
        }
    }
}
