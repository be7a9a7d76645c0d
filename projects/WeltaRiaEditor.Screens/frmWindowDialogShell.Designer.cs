using System;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmWindowDialogShell : Form
    {
        private WPFWindowDialogViewModel _vm;

        // The primary constructor of this form.
        public frmWindowDialogShell(Object datacontext)
        {
            InitializeComponent();
            _vm = datacontext as WPFWindowDialogViewModel;
            if (_vm != null)
            {
                WPFHost.Child = new WPFWindowDialogView(_vm);
                _vm.DialogClick += DialogButtonClick;
            }
        }

        public void DialogButtonClick(Object sender, DialogButtonClickEventArgs e)
        {
            if (e.Result == null)
            {
                this.DialogResult = DialogResult.Cancel;
                return;
            }
            if ((bool)e.Result == true)
                this.DialogResult = DialogResult.Yes;
            else this.DialogResult = DialogResult.No;
        }

    }
}
