/*
 * Hosts the bid sheet wizard in a window for one client. The constructor builds the wizard view
 * model, sets it as the DataContext, and routes the view model's RequestClose to setting
 * DialogResult. Setting DialogResult closes the window, so a close requested by the view model
 * still goes through the closing check. That check cancels the close when the view model's cancel
 * command cannot run, or when the user answers No to the confirmation prompt.
 */
using ValmeVo.ViewModels;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace ValmeVo
{
    /// <summary>
    /// Interaction logic for BidSheetDialog.xaml
    /// </summary>
    public partial class BidSheetDialog : Window
    {
        private readonly BidSheetWizardViewModel m_bidSheetWizardViewModel;

        private const string CLOSE_CONFIRMATION_MESSAGE = "Are you sure you want to close out of the bid sheet?";

        public BidSheetDialog(ZALDETIA.ApplicationObject.clsApplicationObject appObject, Guid clientID)
        {
            InitializeComponent();
            
            this.m_bidSheetWizardViewModel = new BidSheetWizardViewModel(appObject, clientID);
            // This handler sets DialogResult, which closes the modal window and raises Closing.
            this.m_bidSheetWizardViewModel.RequestClose += CloseButton_Click;

            // Set the window icon as designated in the Application configuration
            if (!String.IsNullOrEmpty(appObject.AppConfig.ApplicationIcon) && System.IO.File.Exists(appObject.AppConfig.ApplicationIcon))
            {
                // GetFullPath turns a relative configured path into an absolute one, because the
                // Uri constructor used here rejects relative paths.
                this.Icon = BitmapFrame.Create(new Uri(System.IO.Path.GetFullPath(appObject.AppConfig.ApplicationIcon))) as ImageSource;
            }

            this.DataContext = this.m_bidSheetWizardViewModel;
        }

        private void CloseButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = true;
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Short-circuit order matters: if CancelCommand cannot execute, the close is blocked
            // without showing the prompt; otherwise the prompt decides.
            if (!this.m_bidSheetWizardViewModel.CancelCommand.CanExecute(new object()) || MessageBox.Show(CLOSE_CONFIRMATION_MESSAGE, "Close?",
                MessageBoxButton.YesNo) == MessageBoxResult.No)
            {
                e.Cancel = true;
            }
        }
    }
}
