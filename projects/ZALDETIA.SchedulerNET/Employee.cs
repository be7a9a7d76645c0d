/*
 * Holds an employee's ID, badge and first and last names, and joins the two names into a display
 * name for both Name and ToString.
 */
namespace ZALDETIA.SchedulerNET
{
    public class Employee
    {
        public override string ToString()
        {
            // First and last name are joined with one space, so an employee with only a first name
            // shows a trailing space.
            return m_FirstName + " " + m_LastName;
        }
        #region Assigned Members

        private int m_EmployeeID;
        public int EmployeeID
        {
            get { return m_EmployeeID; }
            set { m_EmployeeID = value; }
        }

        public string Badge
        {
            get { return m_Badge; }
            set { m_Badge = value; }
        }

        public string FirstName
        {
            get { return m_FirstName; }
            set { m_FirstName = value; }
        }

        public string LastName
        {
            get { return m_LastName; }
            set { m_LastName = value; }
        }

        public string Name
        {
            get { return m_FirstName + " " + m_LastName; }
        }

        #endregion

        #region Private Fields
        /// <summary>
        /// The names start as empty strings, so a new Employee displays as a single space. A null
        /// set later is treated as empty by the concatenation.
        /// </summary>
        private string m_FirstName = string.Empty;
        private string m_LastName = string.Empty;
        private string m_Badge = string.Empty;
        #endregion

        #region Constructors
        public Employee()
        {

        }
        #endregion
    }
}
