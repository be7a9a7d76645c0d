/*
 * A confirmation popup bound to a parameters object. Initialize must succeed before the popup is
 * shown: with empty validation text it shows a message box and returns false, otherwise it binds
 * the parameters and parents the window. Yes sets DialogResult to true, and No sets it to false.
 */
namespace WeltaRiaEditor
{
    using System;

    using System.Windows;

    /// <summary>
    /// Interaction logic for WPFTextEntryToConfirmPopup.xaml
    /// </summary>
    public partial class WPFTextEntryToConfirmPopup : Window
    {
        public IntPtr CallingFormPtr { get; set; }

        public WPFTextEntryToConfirmPopup()
        {
            InitializeComponent();
        }

        public bool Initialize(WPFTextEntryToConfirmPopupParameters param, IntPtr handle)
        {
            if (string.IsNullOrEmpty(param.ValidationText))
            {
                MessageBox.Show("Unable to generate a confirmation popup.  No validation text was supplied.");
                // On failure the window is neither bound nor parented.
                return false;
            }

            this.DataContext = param;
            TormeVex.UIHelper.SetWPFWindowWithParentHandle(this as Window, handle);
            return true;
        }

        private void butYes_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
            this.Close();
        }

        private void butNo_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
