/*
 * A WPF dialog that hosts a door model view model and asks before discarding unsaved edits. The
 * constructor hands the view model two callbacks, one to close after a save and one to show
 * validation errors. A flag set by a save or a confirmed cancel stops the Closing handler from
 * prompting a second time.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace WeltaRiaEditor.DoorModels
{
    public partial class DoorModelDialogView : Window
    {
        bool _skipPromptOnClose;
        private DoorModelViewModel ViewModel { get; set; }

        public DoorModelDialogView(DoorModelViewModel viewModel)
        {
            InitializeComponent();
            viewModel.CloseAfterSave = CloseAfterSave;
            viewModel.ShowValidationErrors = ShowValidationErrors;
            ViewModel = viewModel;
            DataContext = ViewModel;
            doorModelView.DataContext = ViewModel;
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (_skipPromptOnClose) return;
            // Cancelling the Closing event keeps the window open when the user answers No to
            // discarding changes.
            if (!ContinueCancel())
                e.Cancel = true;
        }

        bool ContinueCancel()
        {
            return !ViewModel.IsDirty ||
                   MessageBoxResult.Yes == MessageBox.Show(this, Strings.ExitWithoutSaving, Title, MessageBoxButton.YesNo);
        }

        /// <summary>
        /// Setting DialogResult closes the dialog, which raises Closing, so the flag must be set
        /// first.
        /// </summary>
        void CloseAfterSave()
        {
            _skipPromptOnClose = true;
            DialogResult = true;
        }

        private void ShowValidationErrors()
        {
            // Only the first error is shown, and a model with no errors gives a null message.
            var message = ViewModel.EnumerateErrors().FirstOrDefault();
            MessageBox.Show(this, message, Title);
        }
        
        void buttonCancel_Click(object sender, RoutedEventArgs e)
        {
            if (ContinueCancel())
            {
                _skipPromptOnClose = true;
                DialogResult = false;
            }
        }
    }
}
