/*
 * Shows a dialog by hosting the data context in a Windows Forms shell form with the given title,
 * opened modally. A Yes result maps to true, No to false, and any other result to null.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using ObbeLor;

namespace ObbeLor
{
    public class WpfUIWindowDialogService : IUIWindowDialogService
    {
        #region IUIWindowDialogService Members

        public bool? ShowDialog(string title, object datacontext)
        {
            DialogResult result;
            // The using block disposes the form once ShowDialog returns, because a form closed
            // after ShowDialog is not disposed automatically.
            using (var shell = new frmWindowDialogShell(datacontext) { Text = title })
            {
                result = shell.ShowDialog();
            }
            if (result == DialogResult.Yes)
            {
                return true;
            }

            if (result == DialogResult.No)
            {
                return false;
            }

            return null;
        }

        #endregion
    }
}
