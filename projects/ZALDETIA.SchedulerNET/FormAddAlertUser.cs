/*
 * Lists the users from the Users table who are not yet on an alert, each with a check box, and on
 * OK adds the checked ones to that alert's system users. Call Initialize after construction and
 * before showing the form, because AddUser reads the alert that Initialize stores. The Format
 * handler draws each entry as last name, comma, first name, followed by the email in parentheses
 * when it is not empty.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its caller, FormAddEditAlert: lists the system users not yet on
    /// the alert, each with a check box; OK adds the checked ones to the alert's system users.
    /// </summary>
    public class FormAddAlertUser : Form
    {
        /// <summary>
        /// CheckOnClick lets a single click toggle an entry's check box.
        /// </summary>
        private readonly CheckedListBox clbUsers = new CheckedListBox { Name = "clbUsers", Dock = DockStyle.Fill, CheckOnClick = true };
        private AlertType m_oAlert;

        public FormAddAlertUser()
        {
            Text = "Add Alert User";
            StartPosition = FormStartPosition.CenterParent;
            Button ok = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            ok.Click += btnOK_Click;
            Controls.Add(clbUsers);
            Controls.Add(ok);
            AcceptButton = ok;
            clbUsers.Format += (sender, e) =>
            {
                AlertUser user = (AlertUser)e.ListItem;
                e.Value = user.LastName + ", " + user.FirstName + (user.Email.Length > 0 ? " (" + user.Email + ")" : "");
            };
        }

        /// <summary>
        /// The alert is stored before any rows are read, since each AddUser call checks against its
        /// SystemUsers. On any error the ErrorHandler dialog is shown, and the users read up to
        /// that point stay listed.
        /// </summary>
        public void Initialize(SchedulerConfiguration config, AlertType alert)
        {
            m_oAlert = alert;
            SqlConnection oCN = null;
            SqlDataReader oReader = null;
            try
            {
                oCN = new SqlConnection(config.FENMEROConnectionString);
                oCN.Open();
                SqlCommand oCmd = new SqlCommand("SELECT UserID, UserFirstName, UserLastName, Email FROM dbo.Users ORDER BY UserLastName, UserFirstName", oCN);
                oCmd.CommandTimeout = config.CommandTimeOut;
                oReader = oCmd.ExecuteReader();
                while (oReader.Read())
                {
                    AlertUser user = new AlertUser();
                    user.UniqUserID = (Guid)oReader["UserID"];
                    // A null column leaves that AlertUser property at its default.
                    if (oReader["UserFirstName"] != DBNull.Value)
                        user.FirstName = oReader["UserFirstName"].ToString();
                    if (oReader["UserLastName"] != DBNull.Value)
                        user.LastName = oReader["UserLastName"].ToString();
                    if (oReader["Email"] != DBNull.Value)
                        user.Email = oReader["Email"].ToString();
                    AddUser(user);
                }
            }
            catch (Exception ex)
            {
                ZALDETIA.Errorhandler.ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                oErr.ShowDialog();
                oErr.Dispose();
            }
            finally
            {
                // Runs whether or not reading failed, and closes the reader before its connection.
                if (oReader != null)
                    oReader.Close();
                if (oCN != null && oCN.State != ConnectionState.Closed)
                    oCN.Close();
            }
        }

        /// <summary>Lists a user unless the alert already has it.</summary>
        private void AddUser(AlertUser user)
        {
            // Matches on UniqUserID, so users already on the alert are never offered again.
            if (!m_oAlert.SystemUsers.Exists(u => u.UniqUserID == user.UniqUserID))
                clbUsers.Items.Add(user, user.IsChecked);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Runs before the OK button's DialogResult closes the form, so the alert is already
            // updated when the caller gets OK back.
            foreach (AlertUser user in clbUsers.CheckedItems)
            {
                user.IsChecked = true;
                m_oAlert.SystemUsers.Add(user);
            }
        }
    }
}
