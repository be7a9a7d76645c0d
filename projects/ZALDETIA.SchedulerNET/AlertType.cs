/*
 * Holds alert settings and the users attached to them as plain in-memory records. AlertType
 * carries an alert's name, recurrence, start date and time, active flag, last-processed time and
 * stored procedure string, and keeps two separate AlertUser lists: one for system users and one
 * for alert-specific users. AlertUser carries one person's two identifiers, name, email and a
 * checked flag. Neither type loads or saves anything itself; the caller fills and reads the
 * properties.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class AlertType
    {
        /// <summary>
        /// Stays 0 until the caller assigns an ID, since the constructor sets nothing.
        /// </summary>
        int m_iAlertTypeID;
        string m_sAlertName = "";
        /// <summary>
        /// A new alert defaults to daily recurrence and active, with MinValue dates, so an unset
        /// start or last-processed time reads as DateTime.MinValue rather than a real moment.
        /// </summary>
        AlertRecurrenceType m_eRecurrenceType = AlertRecurrenceType.Daily;
        DateTime m_dtStartDate = DateTime.MinValue;
        DateTime m_dtStartTime = DateTime.MinValue;
        Boolean m_IsActive = true;
        DateTime m_dtLastProcessed = DateTime.MinValue;
        string m_sStoredProcedure = "";
        /// <summary>
        /// Both lists start empty so callers can Add at once. The setters store the passed
        /// reference as is, so an assigned list stays shared with the caller.
        /// </summary>
        List<AlertUser> m_alSystemUsers = new List<AlertUser>();
        List<AlertUser> m_alAlertSpecificUsers = new List<AlertUser>();

        public AlertType()
        {
        }

        public int AlertTypeID
        {
            get { return m_iAlertTypeID; }
            set { m_iAlertTypeID = value; }
        }
        
        public string AlertName
        {
            get { return m_sAlertName; }
            set { m_sAlertName = value; }
        }

        public AlertRecurrenceType RecurrenceType
        {
            get { return m_eRecurrenceType; }
            set { m_eRecurrenceType = value; }
        }

        public DateTime StartDate
        {
            get { return m_dtStartDate; }
            set { m_dtStartDate = value; }
        }
        public DateTime StartTime
        {
            get { return m_dtStartTime; }
            set { m_dtStartTime = value; }
        }

        public Boolean IsActive
        {
            get { return m_IsActive; }
            set { m_IsActive = value; }
        }

        public DateTime LastProcessed
        {
            get { return m_dtLastProcessed; }
            set { m_dtLastProcessed = value; }
        }

        public string StoredProcedure
        {
            get { return m_sStoredProcedure; }
            set { m_sStoredProcedure = value; }
        }

        public List<AlertUser> SystemUsers
        {
            get { return m_alSystemUsers; }
            set { m_alSystemUsers = value; }
        }

        public List<AlertUser> AlertSpecificUsers
        {
            get { return m_alAlertSpecificUsers; }
            set { m_alAlertSpecificUsers = value; }
        }
    } // END class AlertType

    public class AlertUser
    {
        /// <summary>
        /// UserID is an int and UniqUserID a Guid. They are set independently, and nothing here
        /// keeps them consistent.
        /// </summary>
        int m_gUserID;
        Guid m_gUniqUserID;
        string m_sFirstName = "";
        string m_sLastName = "";
        string m_sEmail = "";
        /// <summary>
        /// IsChecked starts false and the string fields start empty, not null, unless a setter
        /// assigns null.
        /// </summary>
        Boolean m_IsChecked;

        public AlertUser()
        {
        }

        public int UserID
        {
            get { return m_gUserID; }
            set { m_gUserID = value; }
        }

        public Guid UniqUserID
        {
            get { return m_gUniqUserID; }
            set { m_gUniqUserID = value; }
        }

        public string FirstName
        {
            get { return m_sFirstName; }
            set { m_sFirstName = value; }
        }

        public string LastName
        {
            get { return m_sLastName; }
            set { m_sLastName = value; }
        }
        public string Email
        {
            get { return m_sEmail; }
            set { m_sEmail = value; }
        }

        public Boolean IsChecked
        {
            get { return m_IsChecked; }
            set { m_IsChecked = value; }
        }
    } // END class AlertUser
}
