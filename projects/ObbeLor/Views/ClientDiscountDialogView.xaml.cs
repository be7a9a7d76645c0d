/*
 * Hosts the client discount dialog and makes its view model, built from the constructor arguments,
 * the DataContext. When the view model raises Close, the handler sets DialogResult, which closes a
 * window opened with ShowDialog. On closing, unsaved discount detail edits are cancelled through
 * the detail view model's cancel command. Two buttons open the import/export and audit log windows
 * modally, passing the connection string and permission flags.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ObbeLor.ViewModels;

namespace ObbeLor.Views
{
    /// <summary>
    /// Interaction logic for ClientDiscountDialogView.xaml
    /// </summary>
    public partial class ClientDiscountDialogView : Window
    {
        /// <summary>
        /// Assigned only by the constructor that takes arguments.
        /// </summary>
        CALRILINClientDiscountDialogViewModel m_oClientDiscountDialogViewModel;
        private string m_sConnectionString;
        /// <summary>
        /// Static, so it is shared by every instance and makes InitializeComponent calls from
        /// different threads run one at a time.
        /// </summary>
        private static object ClientDiscountDialogViewLock = new object();

        public ClientDiscountDialogView()
        {
            InitializeComponent();
        }

        public ClientDiscountDialogView(string connectionString, Guid userID, bool readOnly, bool allowDelete, bool allowClearLog)
        {
            lock(ClientDiscountDialogViewLock)
            {
            InitializeComponent();
            }

            m_oClientDiscountDialogViewModel = new ObbeLor.ViewModels.CALRILINClientDiscountDialogViewModel(connectionString, userID, readOnly, allowDelete, allowClearLog);

            m_oClientDiscountDialogViewModel.Close += CloseButton_Click;

            m_sConnectionString = connectionString;

            this.DataContext = m_oClientDiscountDialogViewModel;
        }

        private void CloseButton_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on a window opened with ShowDialog closes it and makes
            // ShowDialog return true.
            DialogResult = true;
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Edits are cancelled only when dirty, and the close itself is never cancelled, so
            // unsaved detail changes are discarded.
            if (m_oClientDiscountDialogViewModel.ClientDiscountViewModel.DiscountDetailVM.IsDirty)
            {
                m_oClientDiscountDialogViewModel.ClientDiscountViewModel.DiscountDetailVM.CancelCommand.Execute(null);
            }
        }

        private void btnExportImport_KeyDown(object sender, KeyEventArgs e)
        {
            if ((e.Key == Key.Return) || (e.Key == Key.Return))
            {
                // Raising the routed ClickEvent runs the same handlers as a mouse click, so Enter
                // behaves like pressing the button.
                btnExportImport.RaiseEvent(new RoutedEventArgs(Button.ClickEvent, btnExportImport));
            }
        }

        private void btnExportImport_Click(object sender, RoutedEventArgs e)
        {
            // Reads the view model from DataContext, which is the same object the constructor
            // stored unless DataContext was replaced.
            CALRILINClientDiscountDialogViewModel viewModel = (CALRILINClientDiscountDialogViewModel)this.DataContext;

            ImportAndExport oExportImport = new ImportAndExport(viewModel.ConnectionString, viewModel.UserID, viewModel.DiscountEditorAllowDelete, viewModel.DiscountEditorClearLog);
            oExportImport.ShowDialog();
        }

        private void btnViewLog_Click(object sender, RoutedEventArgs e)
        {
            ViewAuditLogs oViewLogs = new ViewAuditLogs(m_sConnectionString);

            oViewLogs.ShowDialog();
        }
        
    }
}
