using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmSizeRecAwardSetupShell : Form
    {
        // The primary constructor of this form.
        public frmSizeRecAwardSetupShell(EditorAppObject appObject)
        {
            if (appObject != null && appObject.AppIcon != null)
            {
                Icon = appObject.AppIcon;
            }

            InitializeComponent();
            WPFhost.Child = display = new WPFSizeRecAwardSetupView(appObject);
        }

        private void FormClosingDisplay(object sender, FormClosingEventArgs e)
        {
            // Ensure we properly close the WPF form or cancel the close process.
            if (display.CloseForm()) return;
            e.Cancel = true;
        }
    }
}
