/*
 * Hosts a WPF dialog view inside a WinForms form and turns the view model's button click into this
 * form's DialogResult.
 */
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using ObbeLor.ViewModels;

namespace ObbeLor
{
    public partial class frmWindowDialogShell : Form
    {
        private WPFWindowDialogViewModel _vm;
        public frmWindowDialogShell(object datacontext)
        {
            InitializeComponent();
            _vm = datacontext as WPFWindowDialogViewModel;
            if (_vm != null)
            {
                WPFHost.Child = new WPFWindowDialogView(_vm);
            }
            _vm.DialogClick += DialogButtonClick;
        }
        public void DialogButtonClick(object sender, DialogButtonClickEventArgs e)
        {
            // A null result gives Cancel, true gives Yes and false gives No; setting DialogResult
            // closes a form shown with ShowDialog.
            if (e.Result == null)
            {
                DialogResult = System.Windows.Forms.DialogResult.Cancel;
            }
            else if ((bool)e.Result)
            {
                DialogResult = System.Windows.Forms.DialogResult.Yes;
            }
            else
            {
                DialogResult = System.Windows.Forms.DialogResult.No;
            }
        }
    }
}
