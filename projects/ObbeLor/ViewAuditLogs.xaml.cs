/*
 * Searches audit logs using client, discount, user and date filters typed into text boxes, and
 * shows the results in a list view. Nothing is loaded when the window opens. Search first checks
 * the optional date fields, then queries with the stored connection string.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace ObbeLor
{
    /// <summary>
    /// Interaction logic for ViewAuditLogs.xaml
    /// </summary>
    public partial class ViewAuditLogs : Window
    {
        private string m_sConnectionString;
        public ViewAuditLogs(string connectionString)
        {
            InitializeComponent();

            m_sConnectionString = connectionString;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void LoadLogs()
        {
            // Every filter is passed as raw text, including the dates, and the list binds to the
            // result's DefaultView.
            lvLogs.ItemsSource = GarbeLia.CustomRemoteDataAccess.GetAuditLogs(txtClientName.Text, txtClientNumber.Text, txtDiscount.Text,
                txtUserName.Text, txtDateStart.Text, txtDateEnd.Text, m_sConnectionString).DefaultView;
        }

        private void btnSearch_Click(object sender, RoutedEventArgs e)
        {
            // Serves only as the required out target; the parsed value is discarded.
            DateTime tmp = new DateTime();

            // An empty date field is accepted as no limit, and only non-empty text that fails to
            // parse in the current culture stops the search.
            if ((!string.IsNullOrEmpty(txtDateStart.Text)) && (!DateTime.TryParse(txtDateStart.Text, out tmp)))
            {
                MessageBox.Show("The input start date must be correct date time format.");
                return;
            }
            if ((!string.IsNullOrEmpty(txtDateEnd.Text)) && (!DateTime.TryParse(txtDateEnd.Text, out tmp)))
            {
                MessageBox.Show("The input end date must be correct date time format.");
                return;
            }

            LoadLogs();
        }
    }
}
